' Loads monster templates from the TBL_Monster table, drop tables from per-monster text files and
' spawn rows from TBL_Mongen, then places monsters on maps and runs their behaviour each tick.
' Live monsters are kept by id in the global ObjectList and MonsterList, and each map's ObjectList
' maps a "x/y/slot" key to an id, with up to ten slots (0 to 9) per tile. Process is the per-tick
' entry: it checks the current target, then AttackTarget either hits an adjacent target or moves
' toward it through GotoTarget, which falls back to Stuck when blocked; with no target it calls
' SearchView and then Wonder. Every AI step reads its template from MonsterStatsList by name, so
' LoadMonsterStats must run before LoadSpawnTable, which skips rows whose name has no template.
' Timing compares DateTime.Now.Ticks (100 ns units) with speeds multiplied by 10000, so the speeds
' are in milliseconds.
Imports System.IO
Imports System.Math
Imports Game_Server.modOutGoing
Imports Game_Server.modGame
Imports Game_Server.modExtraFunctions
Imports Game_Server.modGameMaster
Imports Game_Server.modMap

Module modMonster

#Region "Declarations"
    Public Enum MonAttackType
        Physical = 0

        Magical = 1
        MagicalPhsyical = 2
    End Enum

    ''' <summary>
    ''' Only None is tested in this module: SearchView returns at once for a template whose
    ''' AttackStyle is None, so such monsters never pick a target there.
    ''' </summary>
    Public Enum MonAttackStyle
        None = 0

        Attack = 1
        TwoStepsAttack = 2
        ThreeStepsAttack = 3
        MassAttack = 4
        Poison = 5
        MassPoison = 6
        RangeShoot = 7
        SpawnMobs = 8
        SpawnOnHit = 9
    End Enum

    Public Enum MonAttackImage
        None = 0
    End Enum
#End Region

    ''' <summary>
    ''' Template shared by every monster of the same name through MonsterStatsList, filled column by
    ''' column in LoadMonsterStats. The AI reads it again on every step rather than copying it into
    ''' each monster.
    ''' </summary>
    Public Class clsMobStats
        Public Name As String
        Public AttackType As MonAttackType
        Public AttackStyle As MonAttackStyle
        Public AttackStyle2 As MonAttackStyle
        Public AttackImg As MonAttackImage
        Public MobImg As Integer
        Public Level As Short
        Public Tamable As Boolean
        Public Undead As Boolean
        Public Visibility As Short
        Public Exp As Long
        ''' <summary>
        ''' Filled from the HP column; LoadSpawnTable copies it into each new monster's HP, and
        ''' MaxMP into MP the same way.
        ''' </summary>
        Public MaxHP As Short
        Public MaxMP As Short
        Public AC As Short
        Public AMC As Short
        Public DC As Short
        Public MaxDC As Short
        Public MC As Short
        Public MaxMC As Short
        Public SC As Short
        Public MaxSC As Short
        Public Agility As Short
        Public Accuracy As Short
        ''' <summary>
        ''' Milliseconds between steps, used by Wonder and GotoTarget: 800 becomes 8,000,000 ticks,
        ''' i.e. 0.8 s after LastWalk.
        ''' </summary>
        Public WalkSpeed As Short
        Public WalkSteps As Byte
        Public WalkWait As Integer
        ''' <summary>
        ''' Milliseconds between swings in AttackTarget: 1000 becomes 10,000,000 ticks, one second
        ''' after LastHit.
        ''' </summary>
        Public AttackSpeed As Integer
        ''' <summary>
        ''' Passed as both the width and the height of the area searched by GetLocalPlayers and
        ''' GetLocalPets.
        ''' </summary>
        Public ViewRange As Short
    End Class

    ''' <summary>
    ''' One live monster, stored in ObjectList under MobId and placed on its map under a "x/y/slot"
    ''' key. Its template is found by Name.
    ''' </summary>
    Public Class clsMonster
#Region "Monster"
        ''' <summary>
        ''' -1 marks a monster without an id; SpawnMonster assigns one and keeps an id already set.
        ''' </summary>
        Public MobId As Long = -1
        Public Name As String
        Public Dir As Byte
        ''' <summary>
        ''' Key into Maps; set only when SpawnMonster finds a free slot on the spawn tile.
        ''' </summary>
        Public Map As String
        Public X As Short
        Public Y As Short
        ''' <summary>
        ''' Tile held before the last move; GetNewDir derives the facing from it and the current X
        ''' and Y.
        ''' </summary>
        Public LastX As Short
        Public LastY As Short
        Public Light As Byte

        Public NameColour As NameColours
        Public HP As Short
        Public MP As Short
        ''' <summary>
        ''' Created in the constructor so LoadSpawnTable can fill its fields directly.
        ''' </summary>
        Public SpawnInfo As clsSpawnInfo
        Public Exp As Long

        Public Reved As Boolean
        Public Poison As Integer
        Public IsDead As Boolean
        Public IsPet As Boolean
        Public PetOwner As String

        Public WalkWait As Integer
        ''' <summary>
        ''' Both hold DateTime.Now.Ticks of the last step and the last swing; they start at 0, so
        ''' the first step or swing is never delayed.
        ''' </summary>
        Public LastWalk As Long
        Public LastHit As Long

        ''' <summary>
        ''' Untyped id into ObjectList. Target tells whether it refers to a clsPlayer (Races.Player)
        ''' or a monster (Races.Monster); with Target at Races.None the id is -1 or 0.
        ''' </summary>
        Public TargetId
        Public Target As Races
        Public AttackerId
        Public Attacker As Races
#End Region

        ''' <summary>
        ''' Keeps a target only while its id is still among the values of the map's ObjectList and
        ''' it is within ViewRange in the list for its race; otherwise the target is cleared.
        ''' Because AttackTarget can also clear a dead or missing target, the two checks below can
        ''' then search for and wander toward a new one in the same call.
        ''' </summary>
        Sub Process()
            If Not IsDead Then
                If Target <> Races.None Then
                    Dim tMap As Map = Maps(Map)

                    ' Values of the map's ObjectList are object ids, so a monster whose map entry
                    ' Died removed fails here and is dropped as a target.
                    If Not tMap.ObjectList.ContainsValue(TargetId) Then
                        Target = Races.None
                        TargetId = -1
                    Else
                        Dim tMobStats As clsMobStats = MonsterStatsList(Name)
                        Dim PlayerList As Hashtable = GetLocalPlayers(X, Y, Map, tMobStats.ViewRange, tMobStats.ViewRange)
                        Dim PetList As Hashtable = GetLocalPets(X, Y, Map, tMobStats.ViewRange, tMobStats.ViewRange)
                        Select Case Target
                            Case Races.Player
                                If PlayerList.ContainsValue(TargetId) Then
                                    AttackTarget()
                                Else
                                    Target = Races.None
                                    TargetId = -1
                                End If
                            ' Monster targets are looked up in the pet list, so only pets stay
                            ' valid as monster targets.
                            Case Races.Monster
                                If PetList.ContainsValue(TargetId) Then
                                    AttackTarget()
                                Else
                                    Target = Races.None
                                    TargetId = -1
                                End If
                        End Select
                    End If
                End If
                If Target = Races.None Then SearchView()
                If Target = Races.None Then Wonder()
            End If
        End Sub

#Region "Monster AI"

        ''' <summary>
        ''' Picks the nearest living player and the nearest living pet by Manhattan distance within
        ''' ViewRange, then takes the closer of the two and breaks a tie with Rand(0, 1). Both
        ''' distances start at 50, so a kind with no candidate loses to the other: a pet at distance
        ''' 5 and no players gives PlayerDist 50 &gt; PetDist 5, so the pet is chosen.
        ''' </summary>
        Private Sub SearchView()
            If Target = Races.None Then
                Dim tMobStats As clsMobStats = MonsterStatsList(Name)
                If tMobStats.AttackStyle = MonAttackStyle.None Then Exit Sub

                Dim PlayerList As Hashtable = GetLocalPlayers(X, Y, Map, tMobStats.ViewRange, tMobStats.ViewRange)
                Dim PetList As Hashtable = GetLocalPets(X, Y, Map, tMobStats.ViewRange, tMobStats.ViewRange)

                If PlayerList.Count = 0 And PetList.Count = 0 Then Exit Sub

                Dim PlayerDist As Integer = 50
                Dim NearestPlayer As Integer = -1

                Dim PetDist As Integer = 50
                Dim NearestPet As Long = -1


                ' The list is read by integer keys 0 to Count - 1; tHash skips an id that has
                ' already been handled, dead players included.
                If PlayerList.Count <> 0 Then
                    Dim tHash As New Hashtable
                    For tCount As Integer = 0 To PlayerList.Count - 1
                        Dim tId As Integer = PlayerList(tCount)
                        If tHash.ContainsKey(tId) Then Continue For
                        Dim tPlayer As clsPlayer = ObjectList(tId)
                        If tPlayer.IsDead Then
                            tHash.Add(tId, "")
                            Continue For
                        End If
                        ' Manhattan distance: a player at (12,7) seen from (10,10) gives 2 + 3 =
                        ' 5. A candidate on the monster's own tile (distance 0) is never chosen.
                        Dim Distance As Short = CShort(Abs(tPlayer.X - X)) + CShort(Abs(tPlayer.Y - Y))
                        If Distance < PlayerDist AndAlso Distance <> 0 Then PlayerDist = Distance : NearestPlayer = tId
                        ' 1 is the smallest distance accepted, so the scan stops early there; a
                        ' diagonal neighbour counts as 2 and does not end the scan.
                        If PlayerDist = 1 Then Exit For
                        tHash.Add(tId, "")
                    Next
                End If

                If PetList.Count <> 0 Then
                    Dim tHash As New Hashtable

                    For tCount As Long = 0 To PetList.Count - 1
                        Dim tId As Long = PetList(tCount)
                        If tHash.ContainsKey(tId) Then Continue For
                        Dim tMonster As clsMonster = ObjectList(tId)
                        If tMonster.IsDead Then
                            tHash.Add(tId, "")
                            Continue For
                        End If
                        Dim Distance As Short = CShort(Abs(tMonster.X - X)) + CShort(Abs(tMonster.Y - Y))
                        If Distance < PetDist AndAlso Distance <> 0 Then PetDist = Distance : NearestPet = tId
                        If PetDist = 1 Then Exit For
                        tHash.Add(tId, "")
                    Next
                End If

                ' A player at 3 and a pet at 5 give PetDist 5 > PlayerDist 3, so the player
                ' becomes the target.
                If PetDist > PlayerDist Then
                    TargetId = NearestPlayer
                    Target = Races.Player
                ElseIf PlayerDist > PetDist Then
                    TargetId = NearestPet
                    Target = Races.Monster
                Else
                    If Rand(0, 1) = 0 Then
                        TargetId = NearestPlayer
                        Target = Races.Player
                    Else
                        TargetId = NearestPet
                        Target = Races.Monster
                    End If
                End If
                ' A new target is attacked, or approached, in the same call that chose it.
                If Target <> Races.None Then AttackTarget()
            End If
        End Sub

        ''' <summary>
        ''' Idle wandering. Once WalkSpeed milliseconds have passed since LastWalk, and only when
        ''' Rand(0, 20) returns 0, the monster either turns (when Rand(0, 4) returns 0) or walks one
        ''' tile. Each action is also announced through GMCommands.GMShout from "Server". Only a
        ''' walk resets LastWalk, so a turn leaves the monster free to act again on the next call.
        ''' </summary>
        Private Sub Wonder()
            Dim tMobStats As clsMobStats = MonsterStatsList(Name)
            If (LastWalk + (tMobStats.WalkSpeed * 10000)) < Now.Ticks Then
                If Rand(0, 20) = 0 Then
                    If Rand(0, 4) = 0 Then
                        GMCommands.GMShout("Server", "Monster Turned")
                        Turn()
                    Else
                        GMCommands.GMShout("Server", "Monster Walked")
                        Walk()
                        LastWalk = Now.Ticks
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Resolves the target from ObjectList and clears it when missing or dead. If the target is
        ''' on one of the eight tiles around the monster and AttackSpeed has passed since LastHit,
        ''' the monster faces it, rolls damage between DC and MaxDC, hits when Accuracy beats
        ''' Rand(0, target Agility), subtracts GetAC and applies the rest. Players within 15 tiles
        ''' are told of the result. A target that is not adjacent is approached through GotoTarget
        ''' instead.
        ''' </summary>
        Private Sub AttackTarget()
            If Target <> Races.None Then

                Select Case Target
                    Case Races.Player
                        Dim tPlayer As clsPlayer = ObjectList(TargetId)
                        If tPlayer Is Nothing Then
                            TargetId = 0
                            Target = Races.None
                            Exit Sub
                        ElseIf tPlayer.IsDead Then
                            TargetId = 0
                            Target = Races.None
                            Exit Sub
                        End If
                        If IsNextTo(tPlayer.X, tPlayer.Y) Then
                            Dim tMobStats As clsMobStats = MonsterStatsList(Name)
                            If (LastHit + (tMobStats.AttackSpeed * 10000)) < Now.Ticks Then
                                Dir = FaceTarget(New Point(tPlayer.X, tPlayer.Y), New Point(X, Y))
                                Dim tHit As Boolean = False
                                Dim tDamage As Short = GetDamage(tMobStats.DC, tMobStats.MaxDC, 0)
                                ' With Accuracy 15 against Agility 20 the hit lands only when the
                                ' roll is below 15.
                                If tMobStats.Accuracy > Rand(0, tPlayer.Agility) Then tHit = True
                                If tPlayer.IsDead = True OrElse tPlayer.HP <= 0 Then tDamage = 0 : tHit = False
                                If tHit = False Then tDamage = 0
                                If tDamage = 0 Then tHit = False
                                ' With damage 12 and an AC of 5, the player loses 7 HP; an AC of
                                ' 12 or more brings the damage to 0, and that counts as a miss.
                                If tDamage > 0 Then tDamage = Max(0, CShort(tDamage - GetAC(TargetId)))
                                If tDamage > 0 Then
                                    ' HP is clamped at 0; 5 HP taking 7 damage becomes 0, and Died
                                    ' is called.
                                    tPlayer.HP = Max((tPlayer.HP - tDamage), 0)
                                    If tPlayer.HP <= 0 Then tPlayer.Died()
                                End If

                                ' Viewers are gathered around the monster's own tile.
                                Dim PlayerList As Hashtable = GetLocalPlayers(X, Y, Map, 15, 15)
                                If tHit And tDamage > 0 Then
                                    For tCount As Integer = 0 To PlayerList.Count - 1
                                        If Not PlayerList(tCount) Is Nothing Then
                                            Dim tSPlayer As clsPlayer = ObjectList(PlayerList(tCount))

                                            If tPlayer.IsDead Then
                                                ' Viewers get a death notice when the blow killed
                                                ' the player, and a struck update with the player's
                                                ' short buffer otherwise.
                                                Packets.SendDied(tSPlayer.StateId, tPlayer.StateId, Target)
                                                GMCommands.GMShout(Name, "Killed " & tPlayer.Name)
                                            Else
                                                GMCommands.GMShout(Name, "Hit " & tPlayer.Name)
                                                Packets.SendStruck(tSPlayer.StateId, Target, GetSmallPlayerBuffer(tPlayer))
                                            End If
                                        End If
                                    Next
                                End If

                                ' The swing animation is sent to every nearby player whether or
                                ' not the blow landed.
                                For tCount As Integer = 0 To PlayerList.Count - 1
                                    Dim tSPlayer As Integer = PlayerList(tCount)
                                    Packets.SendHit(tSPlayer, MobId, Races.Monster, Dir)
                                Next
                                ' LastHit moves only when a swing took place, so an out-of-range
                                ' or early call does not delay the next swing.
                                LastHit = Now.Ticks
                            End If
                        Else
                            GotoTarget()
                        End If
                    Case Races.Monster
                        Dim tMonster As clsMonster = ObjectList(TargetId)
                        If tMonster Is Nothing Then
                            TargetId = 0
                            Target = Races.None
                            Exit Sub
                        ElseIf tMonster.IsDead Then
                            TargetId = 0
                            Target = Races.None
                            Exit Sub
                        End If

                        ' tMobStats is the defender's template, used below only for its Agility;
                        ' mobStats is the attacker's own.
                        Dim tMobStats As clsMobStats = MonsterStatsList(tMonster.Name)

                        If IsNextTo(tMonster.X, tMonster.Y) Then
                            Dim mobStats As clsMobStats = MonsterStatsList(Name)
                            If (LastHit + (mobStats.AttackSpeed * 10000)) < Now.Ticks Then
                                Dir = FaceTarget(New Point(tMonster.X, tMonster.Y), New Point(X, Y))
                                Dim tHit As Boolean = False
                                Dim tDamage As Short = GetDamage(mobStats.DC, mobStats.MaxDC, 0)
                                ' The accuracy roll against the defending monster's Agility works
                                ' the same way as against a player.
                                If mobStats.Accuracy > Rand(0, tMobStats.Agility) Then tHit = True
                                If tMonster.HP <= 0 Then tDamage = 0 : tHit = False
                                If tHit = False Then tDamage = 0
                                If tDamage = 0 Then tHit = False
                                ' The same GetAC call is used here, with the monster's id.
                                If tDamage > 0 Then tDamage = Max(0, CShort(tDamage - GetAC(TargetId)))
                                If tDamage > 0 Then
                                    ' HP is clamped at 0; at 0 Died removes the monster's map
                                    ' entry and marks it dead.
                                    tMonster.HP = Max(CShort(tMonster.HP - tDamage), 0)
                                    If tMonster.HP <= 0 Then tMonster.Died()
                                End If

                                ' Unlike the player case, viewers are gathered around the
                                ' defending monster's tile and map.
                                Dim PlayerList As Hashtable = GetLocalPlayers(tMonster.X, tMonster.Y, tMonster.Map, 15, 15)

                                If tHit And tDamage > 0 Then
                                    For tCount As Integer = 0 To PlayerList.Count - 1
                                        If Not PlayerList(tCount) Is Nothing Then
                                            Dim tSPlayer As clsPlayer = ObjectList(PlayerList(tCount))

                                            If tMonster.IsDead Then
                                                Packets.SendDied(tSPlayer.StateId, TargetId, Target)
                                                ' The dead monster is taken out of the global
                                                ' ObjectList. Hashtable.Remove does nothing for a
                                                ' key that is already gone, so later passes through
                                                ' this loop have no further effect.
                                                ObjectList.Remove(tMonster.MobId)
                                            Else
                                                Packets.SendStruck(tSPlayer.StateId, Target, GetSmallMonsterBuffer(tMonster))
                                            End If
                                        End If
                                    Next
                                End If

                                For tCount As Integer = 0 To PlayerList.Count - 1
                                    Dim tSPlayer As Integer = PlayerList(tCount)
                                    Packets.SendHit(tSPlayer, MobId, Races.Monster, Dir)
                                Next

                                LastHit = Now.Ticks
                            End If
                        Else
                            GotoTarget()
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Steps one tile toward the target once WalkSpeed has passed since LastWalk, moving on
        ''' both axes at once when needed. For example, from (10,10) toward (13,9) the step goes to
        ''' (11,9). If that tile cannot be walked, the position is restored and Stuck looks for a
        ''' way around. LastWalk is set before the attempt, so a blocked step still waits a full
        ''' WalkSpeed.
        ''' </summary>
        Private Sub GotoTarget()
            If Target <> Races.None Then
                Dim tMobStats As clsMobStats = MonsterStatsList(Name)
                If (LastWalk + (tMobStats.WalkSpeed * 10000)) < Now.Ticks Then
                    LastWalk = Now.Ticks

                    Dim tOldX As Integer = X
                    Dim tOldY As Integer = Y

                    Dim tX As Integer
                    Dim tY As Integer

                    Select Case Target
                        Case Races.Player
                            Dim tPlayer As clsPlayer = ObjectList(TargetId)
                            If tPlayer Is Nothing Then
                                TargetId = 0
                                Target = Races.None
                                Exit Sub
                            End If
                            tX = tPlayer.X
                            tY = tPlayer.Y
                        Case Races.Monster
                            Dim tMonster As clsMonster = ObjectList(TargetId)
                            If tMonster Is Nothing Then
                                TargetId = 0
                                Target = Races.None
                                Exit Sub
                            End If
                            tX = tMonster.X
                            tY = tMonster.Y
                    End Select
                    ' Standing on the target's tile, the monster steps off in its current
                    ' direction through Walk.
                    If tX = X And tY = Y Then Walk() : Exit Sub
                    Select Case X
                        Case Is > tX
                            X -= 1
                        Case tX
                        Case Is < tX
                            X += 1
                    End Select
                    Select Case Y
                        Case Is > tY
                            Y -= 1
                        Case tY
                        Case Is < tY
                            Y += 1
                    End Select
                    If Not CanWalk(New Point(X, Y), Map) Then X = tOldX : Y = tOldY : Stuck() : Exit Sub

                    LastX = tOldX
                    LastY = tOldY

                    ' Facing follows the step just taken, derived from LastX and LastY.
                    Dir = GetNewDir()

                    ' Moves the map entry to the first free slot of the new tile: the old key is
                    ' found by value and removed, then the id is added under "x/y/slot". If all
                    ' ten slots are taken, the old key is left in place.
                    Dim tPosFound As Boolean = False
                    Dim tMap As Map = Maps(Map)
                    For tCount As Integer = 0 To 9
                        If Not tMap.ObjectList.Contains(X & "/" & Y & "/" & tCount) Then
                            Dim tMobIdKey As String = GetKeyFromValue(tMap.ObjectList, MobId)
                            tMap.ObjectList.Remove(tMobIdKey)
                            tMap.ObjectList.Add(X & "/" & Y & "/" & tCount, MobId)
                            tPosFound = True
                        End If
                        If tPosFound = True Then Exit For
                    Next

                    Dim PlayerList As Hashtable = GetLocalPlayers(X, Y, Map, 15, 15)
                    ' tList makes sure each nearby player gets the move packet once.
                    Dim tList As New Hashtable
                    For tCount As Integer = 0 To PlayerList.Count - 1
                        Dim Index As Integer = PlayerList(tCount)
                        If tList.ContainsKey(Index) Then Continue For
                        Dim tPlayer As clsPlayer = ObjectList(Index)
                        Packets.SendMove(tPlayer.StateId, MobId, Races.Monster, X, Y, Dir, 1)
                        tList.Add(Index, "")
                    Next
                End If
            End If
        End Sub


        ''' <summary>
        ''' Steps one tile in direction Dir. 0 is Y - 1, and the numbers run clockwise, with 2 being
        ''' X + 1, 4 being Y + 1 and 6 being X - 1; odd numbers are the diagonals between them. A
        ''' blocked tile restores the position and picks a random new direction through Turn.
        ''' </summary>
        Private Sub Walk()
            Dim tX As Short = X
            Dim tY As Short = Y
            Select Case Dir
                Case 0
                    Y -= 1
                Case 1
                    X += 1
                    Y -= 1
                Case 2
                    X += 1
                Case 3
                    X += 1
                    Y += 1
                Case 4
                    Y += 1
                Case 5
                    X -= 1
                    Y += 1
                Case 6
                    X -= 1
                Case 7
                    X -= 1
                    Y -= 1
            End Select
            If CanWalk(New Point(X, Y), Map) = False Then X = tX : Y = tY : Turn() : Exit Sub

            ' Here LastX and LastY take the new tile, while GotoTarget and Stuck store the old one
            ' for GetNewDir; Walk keeps Dir as it was.
            LastX = X
            LastY = Y

            Dim tPosFound As Boolean = False
            Dim tMap As Map = Maps(Map)
            ' Same slot search as in GotoTarget: the first free slot 0 to 9 on the new tile takes
            ' the monster's id.
            For tCount As Integer = 0 To 9
                If Not tMap.ObjectList.Contains(X & "/" & Y & "/" & tCount) Then
                    Dim tMobIdKey As String = GetKeyFromValue(tMap.ObjectList, MobId)
                    tMap.ObjectList.Remove(tMobIdKey)
                    tMap.ObjectList.Add(X & "/" & Y & "/" & tCount, MobId)
                    tPosFound = True
                End If
                If tPosFound = True Then Exit For
            Next

            Dim PlayerList As Hashtable = GetLocalPlayers(X, Y, Map, 15, 15)
            Dim tList As New Hashtable
            For tCount As Integer = 0 To PlayerList.Count - 1
                Dim Index As Integer = PlayerList(tCount)
                If tList.ContainsKey(Index) Then Continue For
                Dim tPlayer As clsPlayer = ObjectList(Index)
                Packets.SendMove(tPlayer.StateId, MobId, Races.Monster, X, Y, Dir, 1)
                tList.Add(Index, "")
            Next
        End Sub

        ''' <summary>
        ''' Picks a random direction with Rand(0, 7) and sends the turn to each player within 15
        ''' tiles once; the position and LastWalk are left unchanged.
        ''' </summary>
        Private Sub Turn()
            Dir = Rand(0, 7)
            Dim PlayerList As Hashtable = GetLocalPlayers(X, Y, Map, 15, 15)
            Dim tList As New Hashtable
            For tCount As Integer = 0 To PlayerList.Count - 1
                Dim Index As Integer = PlayerList(tCount)
                If tList.ContainsKey(Index) Then Continue For
                Dim tPlayer As clsPlayer = ObjectList(Index)
                Packets.SendTurn(tPlayer.StateId, MobId, Races.Monster, Dir)
                tList.Add(Index, "")
            Next
        End Sub

        ''' <summary>
        ''' Called when a step toward the target is blocked. It tries up to five walkable tiles
        ''' around the original position in a fixed order, chosen by which side of the target the
        ''' monster is on, and takes the first one CanWalk allows. When X is greater than the
        ''' target's X the order of offsets is (+1,-1), (+1,+1), (0,-1), (0,+1), (-1,0); when X is
        ''' less it is (-1,+1), (-1,-1), (0,+1), (0,-1), (+1,0).
        ''' </summary>
        Private Sub Stuck()
            If Target <> Races.None Then
                Dim TX As Integer
                Dim TY As Integer


                Select Case Target
                    Case Races.Player
                        Dim tPlayer As clsPlayer = ObjectList(TargetId)
                        TX = tPlayer.X
                        TY = tPlayer.Y
                    Case Races.Monster
                        Dim tMonster As clsMonster = ObjectList(TargetId)
                        TX = tMonster.X
                        TY = tMonster.Y
                End Select

                Dim OldX As Integer = X
                Dim OldY As Integer = Y

                Dim Avoiding As Boolean = False
                Dim AvoidDir As Boolean = False

                ' The X-side candidates come first; when they are all blocked, AvoidDir is set and
                ' the Y-side set is still tried in the same pass.
                While Avoiding = False AndAlso AvoidDir = False
                    Select Case X
                        Case Is > TX
                            X += 1
                            Y -= 1
                            If CanWalk(New Point(X, Y), Map) = False Then
                                X = OldX
                                Y = OldY
                                X += 1
                                Y += 1
                            Else
                                Avoiding = True
                                Exit While
                            End If
                            If CanWalk(New Point(X, Y), Map) = False Then
                                X = OldX
                                Y = OldY
                                Y -= 1
                            Else
                                Avoiding = True
                                Exit While
                            End If
                            If CanWalk(New Point(X, Y), Map) = False Then
                                X = OldX
                                Y = OldY
                                Y += 1
                            Else
                                Avoiding = True
                                Exit While
                            End If
                            If CanWalk(New Point(X, Y), Map) = False Then
                                X = OldX
                                Y = OldY
                                X -= 1
                            Else
                                Avoiding = True : Exit While
                            End If
                            If CanWalk(New Point(X, Y), Map) = False Then AvoidDir = True Else Avoiding = True : Exit While
                        Case TX
                        Case Is < TX
                            X -= 1
                            Y += 1
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X -= 1 : Y -= 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : Y += 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : Y -= 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X += 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then AvoidDir = True Else Avoiding = True : Exit While
                    End Select

                    Select Case Y
                        ' Target above: (-1,+1), (+1,+1), (-1,0), (+1,0), then (0,-1) are tried.
                        Case Is > TY
                            Y += 1
                            X -= 1
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X += 1 : Y += 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X -= 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X += 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : Y -= 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then AvoidDir = True Else Avoiding = True : Exit While
                        Case TY
                        ' Target below: (+1,-1), (-1,-1), (+1,0), (-1,0), then (0,+1) are tried.
                        Case Is < TY
                            Y -= 1
                            X += 1
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X -= 1 : Y -= 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X += 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : X -= 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then X = OldX : Y = OldY : Y += 1 Else Avoiding = True : Exit While
                            If CanWalk(New Point(X, Y), Map) = False Then AvoidDir = True Else Avoiding = True : Exit While
                    End Select
                End While
                ' No candidate was walkable: the monster stays put for this step.
                If Not Avoiding Then X = OldX : Y = OldY : Exit Sub

                LastX = OldX
                LastY = OldY

                Dir = GetNewDir()

                ' The map entry moves to the first free slot of the chosen tile; no entry is added
                ' when all ten slots are full.
                Dim tPosFound As Boolean = False
                Dim tMap As Map = Maps(Map)
                For tCount As Integer = 0 To 9
                    If tMap.ObjectList.Contains(X & "/" & Y & "/" & tCount) = True Then Continue For
                    Dim tMapKey As String = GetKeyFromValue(tMap.ObjectList, MobId)
                    tMap.ObjectList.Remove(tMapKey)
                    tMap.ObjectList.Add(X & "/" & Y & "/" & tCount, MobId)
                    tPosFound = True
                    Exit For
                Next

                Dim PlayerList As Hashtable = GetLocalPlayers(X, Y, Map, 15, 15)
                Dim tList As New Hashtable
                For tCount As Integer = 0 To PlayerList.Count - 1
                    Dim tIndex As Integer = PlayerList(tCount)
                    If tList.ContainsKey(tIndex) Then Continue For
                    Dim tPlayer As clsPlayer = ObjectList(tIndex)
                    Packets.SendMove(tPlayer.StateId, MobId, Races.Monster, X, Y, Dir, 1)
                    tList.Add(tIndex, "")
                Next
            End If
        End Sub
#End Region

#Region "Monster Funtions"

        ''' <summary>
        ''' True only for the eight tiles touching the monster: from (10,10), a target at (11,9) is
        ''' next to it, while one at (10,10) or (12,10) is not.
        ''' </summary>
        Private Function IsNextTo(ByVal tX As Integer, ByVal tY As Integer) As Boolean
            Select Case True
                Case tY = Y - 1 And tX = X - 1
                    Return True
                Case tY = Y And tX = X - 1
                    Return True
                Case tY = Y + 1 And tX = X - 1
                    Return True
                Case tY = Y + 1 And tX = X
                    Return True
                Case tY = Y + 1 And tX = X + 1
                    Return True
                Case tY = Y And tX = X + 1
                    Return True
                Case tY = Y - 1 And tX = X + 1
                    Return True
                Case tY = Y - 1 And tX = X
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Direction from aTwo to an adjacent aOne, numbered as in Walk. With aOne (11,9) and aTwo
        ''' (10,10), Y is one less and X one more, so the result is 1. Anything not adjacent returns
        ''' 0.
        ''' </summary>
        Public Function FaceTarget(ByVal aOne As Point, ByVal aTwo As Point) As Byte
            Select Case True
                Case aOne.Y = aTwo.Y - 1 And aOne.X = aTwo.X - 1
                    Return 7
                Case aOne.Y = aTwo.Y And aOne.X = aTwo.X - 1
                    Return 6
                Case aOne.Y = aTwo.Y + 1 And aOne.X = aTwo.X - 1
                    Return 5
                Case aOne.Y = aTwo.Y + 1 And aOne.X = aTwo.X
                    Return 4
                Case aOne.Y = aTwo.Y + 1 And aOne.X = aTwo.X + 1
                    Return 3
                Case aOne.Y = aTwo.Y And aOne.X = aTwo.X + 1
                    Return 2
                Case aOne.Y = aTwo.Y - 1 And aOne.X = aTwo.X + 1
                    Return 1
                Case aOne.Y = aTwo.Y - 1 And aOne.X = aTwo.X
                    Return 0
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Same numbering, taken from the move LastX,LastY to X,Y; a move of two tiles, or no move
        ''' at all, gives 0.
        ''' </summary>
        Private Function GetNewDir() As Byte
            Select Case True
                Case Y = LastY - 1 And X = LastX - 1
                    Return 7
                Case Y = LastY And X = LastX - 1
                    Return 6
                Case Y = LastY + 1 And X = LastX - 1
                    Return 5
                Case Y = LastY + 1 And X = LastX
                    Return 4
                Case Y = LastY + 1 And X = LastX + 1
                    Return 3
                Case Y = LastY And X = LastX + 1
                    Return 2
                Case Y = LastY - 1 And X = LastX + 1
                    Return 1
                Case Y = LastY - 1 And X = LastX
                    Return 0
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' For each entry in the monster's drop table, builds a floor item with a random durability
        ''' from Rand(1000, DuraMax). The item drops only when Rand(Chance1, Chance2) returns
        ''' Chance1; for an entry of 1/50, the roll over 1 to 50 must come out as 1. A dropped item
        ''' gets a new ItemID, is placed at the monster's tile and is registered in PlayerItemList.
        ''' </summary>
        Public Sub DoDrops()
            Dim tMonsterDrops As clsMonsterDrops = MonsterDropItemList(Name)
            If Not tMonsterDrops Is Nothing Then
                For tCount As Integer = 0 To tMonsterDrops.DropItemCount - 1
                    ' Entries stay Nothing for blank lines or unknown item names in the drop file.
                    If tMonsterDrops.DropItems(tCount) Is Nothing Then Continue For
                    Dim tItem As clsItem = ItemStatList(tMonsterDrops.DropItems(tCount).ItemIndex)
                    If tItem Is Nothing Then Continue For
                    Dim tPItem As New clsPlayerItem
                    tPItem.Type = EquipType.Floor
                    tPItem.ItemIndex = tItem.Index
                    tPItem.Dura = Rand(1000, tItem.DuraMax)
                    tPItem.MaxDura = tItem.DuraMax

                    Dim Chance1 As Integer = tMonsterDrops.DropItems(tCount).Chance1
                    Dim Chance2 As Integer = tMonsterDrops.DropItems(tCount).Chance2
                    If Rand(Chance1, Chance2) = Chance1 Then
                        Select Case tItem.Type
                            Case ItemType.Book
                            Case ItemType.SetItem
                                If Rand(0, 10) = 0 Then
                                End If
                        End Select
                        tPItem.ItemID = GenerateItemID()
                        DoDropItem(tPItem, X, Y, Map)
                        PlayerItemList.Add(tPItem.ItemID, tPItem)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Removes the monster's key from the ten slots of its tile and marks it dead. It stays in
        ''' the global ObjectList, but attackers drop it in Process because the map's ObjectList no
        ''' longer holds its id.
        ''' </summary>
        Public Sub Died()
            Dim tMap As Map = Maps(Map)

            For tCount As Integer = 0 To 9
                If tMap.ObjectList.Item(X & "/" & Y & "/" & tCount) = MobId Then
                    tMap.ObjectList.Remove(X & "/" & Y & "/" & tCount)
                Else : Continue For
                End If
                Exit For
            Next
            IsDead = True
        End Sub


        Public Sub New()
            SpawnInfo = New clsSpawnInfo
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Spawn row for one monster. Range is the full width of the spawn square: RandomSpot spreads
    ''' Range \ 2 tiles on each side of X and Y.
    ''' </summary>
    Public Class clsSpawnInfo
        Public MapFilename As String
        Public X As Short
        Public Y As Short
        Public Range As Short
        Public RespawnTime As Short
    End Class

    ''' <summary>
    ''' DropItems is sized to DropItemCount; an entry stays Nothing when its line was blank or its
    ''' item was not found.
    ''' </summary>
    Public Class clsMonsterDrops
        Public DropItems() As clsDropItems
        Public DropItemCount As Integer
    End Class

    ''' <summary>
    ''' Chance1 and Chance2 come from the "a/b" field before the tab in a drop-file line, and
    ''' ItemName from the field after it; ItemIndex stays -1 until the item is found.
    ''' </summary>
    Public Class clsDropItems
        Public ItemName As String
        Public ItemIndex As Integer = -1
        Public Chance1 As Integer
        Public Chance2 As Integer
    End Class

    ''' <summary>
    ''' Reads every row of TBL_Monster into a clsMobStats, using implicit conversions from the
    ''' column values, and loads each monster's drop file. An exception stops the loop and shows a
    ''' message box; templates added before it stay in the list.
    ''' </summary>
    Public Sub LoadMonsterStats()
        Dim tMySQLReader As SqlClient.SqlDataReader = Nothing
        Try
            Dim tSQL As String = "Select * From TBL_Monster"

            Dim tMySQLComm As New SqlClient.SqlCommand(tSQL, SqlConnDB)

            tMySQLReader = tMySQLComm.ExecuteReader()

            While tMySQLReader.Read
                Dim tStats As New clsMobStats

                tStats.Name = tMySQLReader("Name")
                tStats.AttackType = tMySQLReader("AttackType")
                tStats.AttackStyle = tMySQLReader("AttackStyle")
                tStats.AttackStyle2 = tMySQLReader("AttackStyle2")
                tStats.AttackImg = tMySQLReader("AttackImg")
                tStats.MobImg = tMySQLReader("MobImg")
                tStats.Level = tMySQLReader("Level")
                ' The trimmed text is converted to Boolean, so the column must hold text such as
                ' True or False, or a number.
                tStats.Tamable = Trim(tMySQLReader("Tamable"))
                tStats.Undead = Trim(tMySQLReader("Undead"))
                tStats.Visibility = tMySQLReader("Visibility")
                tStats.Exp = tMySQLReader("Exp")
                tStats.MaxHP = tMySQLReader("HP")
                tStats.MaxMP = tMySQLReader("MP")
                tStats.AC = tMySQLReader("AC")
                tStats.AMC = tMySQLReader("AMC")
                tStats.DC = tMySQLReader("DC")
                tStats.MaxDC = tMySQLReader("MaxDC")
                tStats.MC = tMySQLReader("MC")
                tStats.MaxMC = tMySQLReader("MaxMC")
                tStats.SC = tMySQLReader("SC")
                tStats.MaxSC = tMySQLReader("MaxSC")
                tStats.Agility = tMySQLReader("Agility")
                tStats.Accuracy = tMySQLReader("Accuracy")
                tStats.WalkSpeed = tMySQLReader("WalkSpeed")
                tStats.WalkSteps = tMySQLReader("WalkSteps")
                tStats.WalkWait = tMySQLReader("WalkWait")
                tStats.AttackSpeed = tMySQLReader("AttackSpeed")
                tStats.ViewRange = tMySQLReader("ViewRange")

                ' For a name that appears twice, the first row's template is kept.
                If Not MonsterStatsList.Contains(tStats.Name) Then MonsterStatsList.Add(tStats.Name, tStats)

                ' Called for every row; a repeated name makes MonsterDropItemList.Add throw inside
                ' LoadDropItems, whose empty Catch leaves the first table in place.
                LoadDropItems(tStats.Name)
            End While
            tMySQLReader.Close()
            tMySQLComm.Dispose()

            tMySQLReader = Nothing
            tMySQLComm = Nothing
        Catch ex As Exception
            If tMySQLReader IsNot Nothing Then tMySQLReader.Close()
            MessageBox.Show("Reading Monsters stats failed." & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each TBL_Mongen row whose Name has a template, creates Amount monsters with the
    ''' template's HP, MP and Exp, a random direction and a white name, and spawns each at its own
    ''' random spot near the row's X and Y. Errors close the reader and show a message box.
    ''' </summary>
    Public Sub LoadSpawnTable()
        Dim tMySQLReader As SqlClient.SqlDataReader = Nothing
        Try
            Dim tSQL As String = "Select * From TBL_Mongen"

            Dim tMySQLComm As New SqlClient.SqlCommand(tSQL, SqlConnDB)

            tMySQLReader = tMySQLComm.ExecuteReader()

            While tMySQLReader.Read
                If MonsterStatsList.Contains(tMySQLReader("Name")) Then
                    Dim tMobStats As clsMobStats = MonsterStatsList(tMySQLReader("Name"))

                    ' An Amount of 0 or less creates no monsters.
                    For tCount As Integer = 1 To tMySQLReader("Amount")
                        Dim tMonster As New clsMonster

                        tMonster.Name = tMySQLReader("Name")
                        tMonster.SpawnInfo.MapFilename = tMySQLReader("Map")
                        tMonster.SpawnInfo.Range = tMySQLReader("Range")
                        tMonster.SpawnInfo.X = tMySQLReader("X")
                        tMonster.SpawnInfo.Y = tMySQLReader("Y")
                        tMonster.SpawnInfo.RespawnTime = tMySQLReader("Respawn")

                        tMonster.Exp = tMobStats.Exp
                        tMonster.HP = tMobStats.MaxHP
                        tMonster.MP = tMobStats.MaxMP
                        tMonster.Dir = Rand(0, 7)
                        tMonster.Light = 0
                        tMonster.NameColour = NameColours.White
                        tMonster.IsDead = False

                        ' RandomSpot returns (0,0) when it finds no walkable tile, and
                        ' SpawnMonster then registers the monster as dead.
                        Dim tPoint As Point = RandomSpot(tMonster.SpawnInfo.MapFilename, New Point(tMonster.SpawnInfo.X, tMonster.SpawnInfo.Y), tMonster.SpawnInfo.Range)
                        SpawnMonster(tMonster, tPoint.X, tPoint.Y, tMonster.SpawnInfo.MapFilename)
                    Next
                End If
            End While
            tMySQLReader.Close()
            tMySQLComm.Dispose()

            tMySQLReader = Nothing
            tMySQLComm = Nothing
        Catch ex As Exception
            If tMySQLReader IsNot Nothing Then tMySQLReader.Close()
            MessageBox.Show("reading mobspawn failed." & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads &lt;MonsterName&gt;.txt from Config.DropItemsFolder in two passes. The second reader
    ''' counts the lines whose field after the first "/" is not "failure". The first reader then
    ''' reads that many lines, in order, into entries: a line such as "1/50&lt;TAB&gt;name" gives
    ''' Chance1 1, Chance2 50 and that item name.
    ''' </summary>
    Public Sub LoadDropItems(ByVal MonsterName As String)
        Try
            If Not File.Exists(Config.DropItemsFolder & MonsterName & ".txt") Then
                ' A missing file is logged only once, checked against the log list's text, and no
                ' table is stored; DoDrops then finds Nothing and drops nothing.
                If Not FrmMain.lstLog.Items.Contains("[LoadDropItems] " & MonsterName & ".txt not found.") Then AddLog("LoadDropItems", MonsterName & ".txt not found.") Else Exit Sub
                Exit Sub
            End If
            Dim tReader As TextReader = File.OpenText(Config.DropItemsFolder & MonsterName & ".txt")
            Dim tReader2 As TextReader = File.OpenText(Config.DropItemsFolder & MonsterName & ".txt")
            Dim aStr As String = tReader.ReadLine()
            Dim aStr2 As String = tReader2.ReadLine()

            Dim tMonsterDrops As New clsMonsterDrops

            While Not aStr2 Is Nothing
                aStr2 = GetTok(aStr2, 1, "/")
                With tMonsterDrops
                    If aStr2 <> "failure" Then .DropItemCount += 1
                End With
                aStr2 = tReader2.ReadLine()
            End While
            tReader2.Close()

            ' A count of 0 gives an empty array (upper bound -1), and the fill loop below does not
            ' run.
            tMonsterDrops.DropItems = New clsDropItems(tMonsterDrops.DropItemCount - 1) {}

            For tCount As Integer = 0 To tMonsterDrops.DropItemCount - 1
                Dim tDrops As New clsDropItems
                ' Blank lines leave their entry as Nothing but still use up one of the counted
                ' positions.
                If Not (aStr = "" & vbNewLine Or aStr = "") Then
                    tDrops.Chance1 = GetTok(aStr, 0, "/")
                    Dim tChance1 As String = GetTok(aStr, 0, vbTab)
                    tDrops.Chance2 = GetTok(tChance1, 1, "/")
                    tDrops.ItemName = GetTok(aStr, 1, vbTab)

                    ' The item name is looked up in lower case.
                    Dim tItem As clsItem = ItemStatList(GetItemIndex(tDrops.ItemName.ToLower))
                    If Not tItem Is Nothing Then
                        tDrops.ItemIndex = tItem.Index
                        If Not tDrops.ItemIndex = -1 Then tMonsterDrops.DropItems(tCount) = tDrops
                    End If
                End If
                aStr = tReader.ReadLine()
            Next
            tReader.Close()

            ' Reached only when the whole file was read; any exception above goes to the empty
            ' Catch, and this monster is left without a drop table.
            MonsterDropItemList.Add(MonsterName, tMonsterDrops)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Tries up to 50 random tiles in the square of half-width Range \ 2 around P. It takes the
    ''' first tile that lies on the map and has MapFlags set. With P (100,100) and Range 10, each
    ''' axis is drawn by Rand(95, 105); with Range 1 the half-width is 0, so only P itself is tried.
    ''' (0,0) is returned when nothing is found or the map is unknown.
    ''' </summary>
    Public Function RandomSpot(ByVal Map As String, ByVal P As Point, ByVal Range As Short) As Point
        If Maps.Contains(Map) Then
            Dim tMap As Map = Maps(Map)

            Dim tX As Short
            Dim tY As Short
            Dim Found As Boolean = False

            Dim Count As Integer


            While Count < 50 And Found = False
                tX = Rand(P.X - (Range \ 2), P.X + (Range \ 2))
                tY = Rand(P.Y - (Range \ 2), P.Y + (Range \ 2))
                ' The bounds check keeps MapFlags from being indexed outside the map.
                If tX >= 0 And tY >= 0 And tMap.MapSize.Width > tX And tMap.MapSize.Height > tY Then
                    If tMap.MapFlags(tX, tY) = True Then Found = True
                End If
                Count += 1
            End While

            If Not Found Then Return New Point(0, 0)
            Return New Point(tX, tY)
        Else
            Return New Point(0, 0)
        End If
    End Function

    Public Sub SpawnMonster(ByVal tMonster As clsMonster, ByVal tX As Short, ByVal tY As Short, ByVal tMap As String)
        Dim Found As Boolean = False

        ' New ids are 40000 + MonsterList.Count, so they run 40000, 40001 and so on while nothing
        ' is removed from MonsterList, clear of the players' socket slots and the NPCs' 9000 up
        ' in ObjectList. A monster that already has an id keeps it and is not added again.
        If tMonster.MobId = -1 Then tMonster.MobId = 40000 + MonsterList.Count
        If Not ObjectList.Contains(tMonster.MobId) Then
            ObjectList.Add(tMonster.MobId, tMonster)
            MonsterList.Add(tMonster.MobId, tMonster.Name)
        End If

        ' (0,0) is the "no spot" value from RandomSpot: the monster is kept in the lists but
        ' marked dead with 0 HP.
        If tX = 0 And tY = 0 Then
            tMonster.HP = 0
            tMonster.X = 0
            tMonster.Y = 0
            tMonster.IsDead = True
        Else


            Dim tTmap As Map = Maps(tMap)

            ' Takes the first free slot 0 to 9 on the tile; Map, X and Y are set only here.
            For count As Integer = 0 To 9
                If tTmap.ObjectList.Contains(tX & "/" & tY & "/" & count) Then Continue For
                tTmap.ObjectList.Add(tX & "/" & tY & "/" & count, tMonster.MobId)
                tMonster.Map = tMap
                tMonster.X = tX
                tMonster.Y = tY
                tMonster.IsDead = False
                Found = True
                Exit For
            Next

            ' All ten slots taken: the monster is marked dead at (0,0) and returns without
            ' notifying anyone, while the (0,0) case above goes on to the notification step.
            If Found = False Then
                tMonster.X = 0
                tMonster.Y = 0
                tMonster.HP = 0
                tMonster.IsDead = True
                Exit Sub
            End If
        End If

        ' Objects within 15 tiles are told about the new monster; every id returned is read as a
        ' clsPlayer.
        Dim LO As Hashtable = GetLocalObjects(tMonster.X, tMonster.Y, tMap, 15, 15, -1)

        If LO.Count = 0 Then Exit Sub

        Dim tList As New Hashtable
        Dim tPlayer As New clsPlayer

        For i As Integer = 0 To LO.Count - 1
            If Not LO(i) Is Nothing Then
                Dim tId As Integer = LO(i)
                ' tList keeps an id that appears twice from getting the monster twice.
                If Not tList.ContainsKey(tId) Then
                    tPlayer = ObjectList(tId)
                    AddLocalObject(tPlayer.LocalObjects, tMonster.MobId)
                    ' The monster is added to each viewer's local objects before the appear
                    ' packet, kind 3, carries its full buffer.
                    Packets.SendAppears(tId, tMonster.MobId, 3, GetMonsterBuffer(tMonster))
                    tList.Add(tId, "")
                End If
            End If
        Next
    End Sub
End Module
