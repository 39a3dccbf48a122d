''' <summary>
''' Shared game-server helpers that work on global tables such as Maps, ObjectList, ItemStatList,
''' MonsterStatsList and PlayerItemList. The serializers turn players, NPCs, monsters and items into
''' slash-separated strings for Packets. The local-area queries scan a map's ObjectList or Drops
''' table and return Hashtables of ids keyed by counters from 0. Chat and GM-command handlers use
''' those queries to pick recipients. An item-ID counter is kept in LastID: LoadItemID reads it from
''' GameData.dat, GenerateItemID advances it and SaveItemID writes it back. DoDropItem finds a free
''' tile and layer with CanItemDrop, records the drop with AddDropItem, then notifies nearby players
''' found by GetLocalPlayers.
''' </summary>
Module modGame
    ''' <summary>
    ''' Last item ID handed out. GenerateItemID increments it before returning, so after loading 500
    ''' the next new item gets 501. LoadItemID and SaveItemID persist it between runs.
    ''' </summary>
    Public LastID As Long

    ''' <summary>
    ''' Fills MaxExpList indices 0 to 50 with rising experience thresholds. The literals from index
    ''' 47 on are larger than an Integer can hold, so MaxExpList's element type must be wide enough
    ''' for values up to 4500000000.
    ''' </summary>
    Public Sub LoadExp()
        MaxExpList(0) = 100
        MaxExpList(1) = 200
        MaxExpList(2) = 300
        MaxExpList(3) = 400
        MaxExpList(4) = 600
        MaxExpList(5) = 900
        MaxExpList(6) = 1200
        MaxExpList(7) = 1700
        MaxExpList(8) = 2500
        MaxExpList(9) = 6000
        MaxExpList(10) = 8000
        MaxExpList(11) = 10000
        MaxExpList(12) = 15000
        MaxExpList(13) = 30000
        MaxExpList(14) = 40000
        MaxExpList(15) = 50000
        MaxExpList(16) = 70000
        MaxExpList(17) = 100000
        MaxExpList(18) = 120000
        MaxExpList(19) = 140000
        MaxExpList(20) = 250000
        MaxExpList(21) = 300000
        MaxExpList(22) = 350000
        MaxExpList(23) = 400000
        MaxExpList(24) = 500000
        MaxExpList(25) = 700000
        MaxExpList(26) = 1000000
        MaxExpList(27) = 1400000
        MaxExpList(28) = 1800000
        MaxExpList(29) = 2000000
        MaxExpList(30) = 2400000
        MaxExpList(31) = 2800000
        MaxExpList(32) = 3200000
        MaxExpList(33) = 3600000
        MaxExpList(34) = 4000000
        MaxExpList(35) = 4800000
        MaxExpList(36) = 5600000
        MaxExpList(37) = 8200000
        MaxExpList(38) = 9000000
        MaxExpList(39) = 12000000
        MaxExpList(40) = 16000000
        MaxExpList(41) = 30000000
        MaxExpList(42) = 50000000
        MaxExpList(43) = 80000000
        MaxExpList(44) = 120000000
        MaxExpList(45) = 480000000
        MaxExpList(46) = 1000000000
        MaxExpList(47) = 3000000000
        MaxExpList(48) = 3500000000
        MaxExpList(49) = 4000000000
        MaxExpList(50) = 4500000000
    End Sub

    ''' <summary>
    ''' A player's items enter PlayerItemList as its LoadBagItems and LoadEquipmentItems read them,
    ''' the same objects as in BagItems and Equipment; at start no player is in and nothing lies on
    ''' the floor, so the list starts empty.
    ''' </summary>
    Public Sub LoadPlayerItems()
        PlayerItemList.Clear()
    End Sub

    ''' <summary>
    ''' Reads the whole of Notice.txt from the working directory into Notice. When the file is
    ''' missing, it only logs, and Notice keeps whatever value it already had.
    ''' </summary>
    Public Sub LoadNotice()
        If IO.File.Exists("Notice.txt") = False Then
            AddLog("Server", "Notice.txt not found.")
        Else
            Dim bFile As IO.TextReader = IO.File.OpenText("Notice.txt")
            Notice = bFile.ReadToEnd
            ' Closing releases the file handle so the notice file can be edited or reread while
            ' the server runs.
            bFile.Close()
        End If
    End Sub

    ''' <summary>
    ''' Joins 32 player values with "/" in the order of the comment below, with no slash after the
    ''' last value (Level). Anything reading this string by position relies on that order, so a new
    ''' field has to be inserted at the same position wherever the string is split.
    ''' </summary>
    Public Function GetPlayerStats(ByVal Player As clsPlayer) As String
        '[AC/MaxAC/AMC/MaxAMC/DC/MaxDC/MC/MaxMC/SC/MaxSC/HP/MaxHP/MP/MaxMP/Exp/MaxExp/Accuracy/Agility/MagicEvasion/PoisonEvasion/HandWeight/MaxHandWeight/WearWeight/MaxWearWeight/Weight/MaxWeight/ASpeed/Holy/PoisonRecovery/MPRecov/HPRecov/Level]
        GetPlayerStats = CStr(Player.AC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxAC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.AMC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxAMC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.DC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxDC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxMC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.SC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxSC) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.HP) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxHP) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MP) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxMP) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.Exp) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxExp) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.Accuracy) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.Agility) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MagicEvasion) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.PoisonEvasion) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.HandWeight) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxHandWeight) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.WearWeight) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxWearWeight) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.Weight) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MaxWeight) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.ASpeed) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.Holy) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.PoisonRecov) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.MPRecov) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.HPRecov) & "/"
        GetPlayerStats = GetPlayerStats & CStr(Player.Level)
    End Function

    ''' <summary>
    ''' Builds the full appearance and state string for one player, with 19 fields. Going by the
    ''' code rather than the header comment, field 7 carries MagicShield, field 8 Hair and field 11
    ''' Looks. The Booleans MagicShield, Reved and IsDead go through ToByte rather than being
    ''' written with CStr directly.
    ''' </summary>
    Public Function GetPlayerBuffer(ByVal Player As clsPlayer) As String
        '[Name/NameColour/GuildName/X/Y/Dir/Shield/Helm/Weapon/Gender/Armour/HP/MP/MaxHP/MaxMP/Reved/Light/DeadState/Poison]
        GetPlayerBuffer = Player.Name & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.NameColour) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Guild) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.X) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Y) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Dir) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(ToByte(Player.MagicShield)) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Hair) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Weapon) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Gender) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Looks) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.HP) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.MP) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.MaxHP) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.MaxMP) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(ToByte(Player.Reved)) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Light) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(ToByte(Player.IsDead)) & "/"
        GetPlayerBuffer = GetPlayerBuffer & CStr(Player.Poison)
    End Function

    ''' <summary>
    ''' Sends the seven values that change often, led by StateId so the receiver can tell which
    ''' already-known player to update; name, guild, position and looks are left out.
    ''' </summary>
    Public Function GetSmallPlayerBuffer(ByVal Player As clsPlayer) As String
        'Used to update all the info in player buffer without clientside saying huge amount of data coming through.
        '[StateId, Dir,HP,MP,MaxHp,MaxMP, Poison]
        GetSmallPlayerBuffer = CStr(Player.StateId) & "/"
        GetSmallPlayerBuffer = GetSmallPlayerBuffer & CStr(Player.Dir) & "/"
        GetSmallPlayerBuffer = GetSmallPlayerBuffer & CStr(Player.HP) & "/"
        GetSmallPlayerBuffer = GetSmallPlayerBuffer & CStr(Player.MP) & "/"
        GetSmallPlayerBuffer = GetSmallPlayerBuffer & CStr(Player.MaxHP) & "/"
        GetSmallPlayerBuffer = GetSmallPlayerBuffer & CStr(Player.MaxMP) & "/"
        GetSmallPlayerBuffer = GetSmallPlayerBuffer & CStr(Player.Poison)
    End Function

    ''' <summary>
    ''' Six fields: NpcId, Name, Dir, X, Y and NpcLook. The mix of + and &amp; gives the same result
    ''' here, because every operand is already a String and + between two Strings concatenates.
    ''' </summary>
    Public Function GetNpcBuffer(ByVal Npc As clsNpc) As String
        '[NpcId, Name, Dir,  X,Y, Looks]
        GetNpcBuffer = CStr(Npc.NpcId) & "/" & Npc.Name + "/"
        GetNpcBuffer += CStr(Npc.Dir) + "/"
        GetNpcBuffer += CStr(Npc.X) & "/"
        GetNpcBuffer += CStr(Npc.Y) & "/"
        GetNpcBuffer += CStr(Npc.NpcLook)
    End Function

    ''' <summary>
    ''' Combines the live monster with its shared template: HP, position, poison and flags come from
    ''' the instance, while MaxHP and MobImg come from MonsterStatsList looked up by the monster's
    ''' Name. That name must therefore exist in MonsterStatsList.
    ''' </summary>
    Public Function GetMonsterBuffer(ByVal tMonster As clsMonster) As String
        '[MobId, Name, NameColour, Light, Dir, X, Y,HP,MaxHP,MobImg,Poison, IsDead,IsPet, PetOwner, Reved]
        Dim tMobStats As clsMobStats
        tMobStats = MonsterStatsList(tMonster.Name)

        GetMonsterBuffer = CStr(tMonster.MobId) & "/"
        GetMonsterBuffer += tMonster.Name & "/"
        ' NameColour is converted with CInt so its number, not its name, is written.
        GetMonsterBuffer += CStr(CInt(tMonster.NameColour)) & "/"
        GetMonsterBuffer += CStr(tMonster.Light) & "/"
        GetMonsterBuffer += CStr(tMonster.Dir) & "/"
        GetMonsterBuffer += CStr(tMonster.X) & "/"
        GetMonsterBuffer += CStr(tMonster.Y) & "/"
        GetMonsterBuffer += CStr(tMonster.HP) & "/"
        GetMonsterBuffer += CStr(tMobStats.MaxHP) & "/"
        GetMonsterBuffer += CStr(tMobStats.MobImg) & "/"
        GetMonsterBuffer += CStr(tMonster.Poison) & "/"
        GetMonsterBuffer += CStr(ToByte(tMonster.IsDead)) & "/"
        GetMonsterBuffer += CStr(ToByte(tMonster.IsPet)) & "/"
        GetMonsterBuffer += CStr(tMonster.PetOwner) & "/"
        GetMonsterBuffer += CStr(ToByte(tMonster.Reved))

    End Function

    ''' <summary>
    ''' Five fields keyed by MobId. MaxHP is again read from the template by Name, so the same
    ''' lookup rule applies.
    ''' </summary>
    Public Function GetSmallMonsterBuffer(ByVal tMonster As clsMonster) As String
        'Used to update all the info in player buffer without clientside saying huge amount of data coming through.
        '[MobId, Dir,HP,MaxHp,Poison]
        Dim tMobStats As clsMobStats
        tMobStats = MonsterStatsList(tMonster.Name)

        GetSmallMonsterBuffer = CStr(tMonster.MobId) & "/"
        GetSmallMonsterBuffer += CStr(tMonster.Dir) & "/"
        GetSmallMonsterBuffer += CStr(tMonster.HP) & "/"
        GetSmallMonsterBuffer += CStr(tMobStats.MaxHP) & "/"
        GetSmallMonsterBuffer += CStr(tMonster.Poison)
    End Function

    ''' <summary>
    ''' Merges an item's template, looked up in ItemStatList by ItemIndex, with the per-item Plus
    ''' bonuses. Only the maximum of each range gets the bonus; the minimum is sent as in the
    ''' template. With template DC 2, MaxDC 5 and PlusDC 3, the fields read "2" then "8". The first
    ''' Type is the template's item type; the final Type is the item's own placement value, such as
    ''' EquipType.Floor.
    ''' </summary>
    Public Function GetItemBuffer(ByVal Item As clsPlayerItem) As String
        Dim tItem As clsItem
        tItem = ItemStatList(Item.ItemIndex)
        GetItemBuffer = tItem.Name & "/"
        GetItemBuffer += CStr(tItem.Type) & "/"
        GetItemBuffer += CStr(tItem.Weight) & "/"
        GetItemBuffer += CStr(tItem.Holy + Item.PlusHoly) & "/"
        GetItemBuffer += CStr(tItem.Inten + Item.PlusInten) & "/"
        GetItemBuffer += CStr(tItem.Luck + Item.PlusLuck) & "/"
        GetItemBuffer += CStr(tItem.Looks) & "/"
        GetItemBuffer += CStr(tItem.OnLooks) & "/"
        GetItemBuffer += CStr(tItem.Accuracy + Item.PlusAccuracy) & "/"
        GetItemBuffer += CStr(tItem.Agility + Item.PlusAgility) & "/"
        GetItemBuffer += CStr(tItem.AC) & "/"
        GetItemBuffer += CStr(tItem.MaxAC + Item.PlusAC) & "/"
        GetItemBuffer += CStr(tItem.AMC) & "/"
        GetItemBuffer += CStr(tItem.MaxAMC + Item.PlusAMC) & "/"
        GetItemBuffer += CStr(tItem.DC) & "/"
        GetItemBuffer += CStr(tItem.MaxDC + Item.PlusDC) & "/"
        GetItemBuffer += CStr(tItem.MC) & "/"
        GetItemBuffer += CStr(tItem.MaxMC + Item.PlusMC) & "/"
        GetItemBuffer += CStr(tItem.SC) & "/"
        GetItemBuffer += CStr(tItem.MaxSC + Item.PlusSC) & "/"
        GetItemBuffer += CStr(tItem.HP) & "/"
        GetItemBuffer += CStr(tItem.MaxHP + Item.PlusMaxHP) & "/"
        GetItemBuffer += CStr(tItem.MP) & "/"
        GetItemBuffer += CStr(tItem.MaxMP + Item.PlusMaxMP) & "/"
        GetItemBuffer += CStr(tItem.HPRecovery + Item.PlusHPRecov) & "/"
        GetItemBuffer += CStr(tItem.MPRecovery + Item.PlusMPRecov) & "/"
        GetItemBuffer += CStr(tItem.PoisonRecovery + Item.PlusPoisonRecov) & "/"
        GetItemBuffer += CStr(tItem.PoisonEvasion + Item.PlusPoisonEvasion) & "/"
        GetItemBuffer += CStr(tItem.MagicEvasion + Item.PlusMagicEvasion) & "/"
        GetItemBuffer += CStr(tItem.ASpeed + Item.PlusASpeed) & "/"
        GetItemBuffer += CStr(tItem.HPLeech + Item.PlusHPLeech) & "/"
        GetItemBuffer += CStr(tItem.MPLeech + Item.PlusMPLeech) & "/"
        GetItemBuffer += CStr(tItem.BWeight + Item.PlusBWeight) & "/"
        GetItemBuffer += CStr(tItem.HWeight + Item.PlusHWeight) & "/"
        GetItemBuffer += CStr(tItem.NeedType) & "/"
        GetItemBuffer += CStr(tItem.NeedAmount) & "/"
        GetItemBuffer += CStr(tItem.Price) & "/"
        ' Durability is sent divided by 1000 and rounded by CInt, which rounds halves to even:
        ' 15500 gives 16, and 14500 gives 14.
        GetItemBuffer += CStr(CInt(Item.Dura / 1000)) & "/"
        ' Maximum durability is the item's own MaxDura plus the template's DuraMax, e.g. 5000 +
        ' 10000 = 15000, which is sent as 15.
        GetItemBuffer += CStr(CInt((Item.MaxDura + tItem.DuraMax) / 1000)) & "/"
        GetItemBuffer += CStr(Item.ItemID) & "/"
        GetItemBuffer += CStr(Item.Type)

    End Function

    ''' <summary>
    ''' Four fields: the weapon's OnLooks, the shield's OnLooks, Hair, and Reved through ToByte. An
    ''' empty weapon or shield slot sends 0. For example, no weapon, a shield with OnLooks 12 and
    ''' hair 3 give "0/12/3/" followed by the Reved value.
    ''' </summary>
    Public Function GetPlayerLooks(ByVal Player As clsPlayer) As String
        Dim EquipItem1 As clsItem
        Dim EquipItem2 As clsItem
        If Player.Equipment(EquipType.Weapon) IsNot Nothing Then EquipItem1 = ItemStatList(Player.Equipment(EquipType.Weapon).ItemIndex)
        If Player.Equipment(EquipType.Shield) IsNot Nothing Then EquipItem2 = ItemStatList(Player.Equipment(EquipType.Shield).ItemIndex)
        If EquipItem1 IsNot Nothing Then
            ' The function's return variable starts as Nothing, and += on Nothing treats it as an
            ' empty string, so the first append starts the result.
            GetPlayerLooks += CStr(EquipItem1.OnLooks)
        Else
            GetPlayerLooks += "0"
        End If
        GetPlayerLooks += "/"
        If EquipItem2 IsNot Nothing Then
            GetPlayerLooks += CStr(EquipItem2.OnLooks)
        Else
            GetPlayerLooks += "0"
        End If
        GetPlayerLooks += "/"
        GetPlayerLooks += CStr(Player.Hair)
        GetPlayerLooks += "/"
        GetPlayerLooks += CStr(ToByte(Player.Reved))
    End Function

    Public Function CheckTablesMatch(ByVal Table1 As Hashtable, ByVal Table2 As Hashtable) As Boolean
        'Make sure the number of values in both tables are the same
        If Table1.Count <> Table2.Count Then
            Return False
        End If
        'If both have 0 values then they are the same
        If Table1.Count = 0 And Table2.Count = 0 Then
            Return True
        End If
        'Check all values in table1 are in table2
        Dim Table1Enum As IDictionaryEnumerator = Table1.GetEnumerator
        ' Keys are ignored; only values are compared. With equal counts, every value of Table1
        ' must appear somewhere in Table2. Duplicates are not counted, so values {a, a} against
        ' {a, b} still match. Each ContainsValue call scans all of Table2.
        While Table1Enum.MoveNext
            If Not Table2.ContainsValue(Table1Enum.Value) Then
                Return False
            End If
        End While
        'All Values were the same, success!
        Return True
    End Function

    ''' <summary>
    ''' Reverse lookup that returns the first key, in enumeration order, whose value has the same
    ''' runtime type as Value and compares equal to it. The type test keeps an Integer 5 from
    ''' matching a Long 5, which matters because the local-object tables tell kinds apart by type.
    ''' An empty table gives -1, and no match leaves the result as Nothing.
    ''' </summary>
    Public Function GetKeyFromValue(ByVal Table As Hashtable, ByVal Value As Object) As Object
        If Table.Count = 0 Then GetKeyFromValue = -1 : Exit Function
        Dim ITable As IDictionaryEnumerator = Table.GetEnumerator
        While ITable.MoveNext
            If ITable.Value.GetType Is Value.GetType Then
                If ITable.Value = Value Then
                    Return ITable.Key
                End If
            End If
        End While
    End Function

    Public Function CanWalk(ByVal P As Point, ByVal Map As String) As Boolean
        'Also will return true if the tile has an object which you can walk on like a teleport or key move
        If Maps.Contains(Map) = False Then Return False
        ' The position is used to index MapFlags without a bounds check, so P must already lie
        ' inside the map.
        Dim tMap As Map = Maps(Map)
        If tMap.MapFlags(P.X, P.Y) = False Then Return False
        ' Each tile can hold objects under ten keys, "X/Y/0" to "X/Y/9". Any one of them makes the
        ' tile unwalkable.
        Dim I As Byte = 0
        Do
            If tMap.ObjectList.Contains(P.X & "/" & P.Y & "/" & I) Then
                Return False
            End If
            I += 1
        Loop While I <= 9
        Return True
    End Function

    ''' <summary>
    ''' Returns P moved one tile in direction 0 to 7, going clockwise from up, with Y growing
    ''' downward. For example, Dir 3 from (10,10) gives (11,11). Point is a structure passed ByVal,
    ''' so the caller's value is not changed. A Dir outside 0 to 7 matches no case and returns the
    ''' default Point (0,0).
    ''' </summary>
    Public Function IsNextWalkDir(ByVal Dir As Byte, ByVal P As Point) As Point
        Select Case Dir
            Case 0
                '   Up
                P.Y -= 1
                Return P
            Case 1
                '   UpRight
                P.X += 1
                P.Y -= 1
                Return P
            Case 2
                '   Right
                P.X += 1
                Return P
            Case 3
                '   DownRight
                P.X += 1
                P.Y += 1
                Return P
            Case 4
                '   Down
                P.Y += 1
                Return P
            Case 5
                '   DownLeft
                P.X -= 1
                P.Y += 1
                Return P
            Case 6
                '   Left
                P.X -= 1
                Return P
            Case 7
                '   UpLeft
                P.X -= 1
                P.Y -= 1
                Return P
        End Select
    End Function

    ''' <summary>
    ''' Sends a system chat line to one player, passing TargetID as both the first and the last
    ''' argument. In the other callers of SendChatMessage in this module, the last argument is the
    ''' recipient.
    ''' </summary>
    Public Sub ServerMessage(ByVal TargetID As Integer, ByVal Message As String, ByVal ChatColour As ChatColours)
        Packets.SendChatMessage(TargetID, ChatColour, Message, TargetID)
    End Sub


    ''' <summary>
    ''' The chatter sees their own line first, then each player within 10 tiles receives it.
    ''' GetLocalObjects is given the chatter's StateId, so the chatter is not sent it twice.
    ''' </summary>
    Public Sub DoChat(ByVal Chatter As clsPlayer, ByVal Message As String)
        Dim LocalPeople As Hashtable
        LocalPeople = GetLocalObjects(Chatter.X, Chatter.Y, Chatter.Map, 10, 10, Chatter.StateId)
        Dim I As Integer
        Dim n As Integer

        Packets.SendChatMessage(Chatter.StateId, 0, Chatter.Name & ": " & Message, Chatter.StateId)

        'Send message to all players around
        If LocalPeople.Count = 0 Then Exit Sub
        ' The table also holds NPC entries under Short keys and monster entries under Long keys,
        ' so Count can exceed the number of players. Looking up Item(I) with an Integer matches
        ' only the Integer keys, which belong to players; higher indexes find nothing and are
        ' skipped by the Nothing check.
        For I = 0 To LocalPeople.Count - 1
            If LocalPeople.Item(I) Is Nothing = False Then
                n = CType(LocalPeople.Item(I), Integer)
                Packets.SendChatMessage(Chatter.StateId, 0, Chatter.Name & ": " & Message, n)
            End If
        Next
    End Sub

    Public Sub DoShout(ByVal Shouter As clsPlayer, ByVal Message As String)
        'Check for correct level
        If Shouter.Level < Config.ShoutLevel Then
            ServerMessage(Shouter.StateId, "You need to be level " & Config.ShoutLevel & " to shout.", ChatColours.Red)
            Exit Sub
        End If

        'Get People in local area who have specified channel selected
        Dim LocalPeople As Hashtable
        ' Callers below the configured level are refused before any lookup. The 100 by 100 box is
        ' centred on the shouter, so it reaches 100 tiles each way.
        LocalPeople = GetLocalObjects(Shouter.X, Shouter.Y, Shouter.Map, 100, 100, Shouter.StateId)

        '100x100 range  =  big map size, so everyone can see. Don't want to make a shout channel
        '       but 100x100 isnt good for globals.

        Dim I As Integer
        Dim n As Integer
        ' Shouts are marked with "(!)" and colour 4, and -1 is passed as the first argument
        ' instead of a player id. The shouter also gets their own copy.
        Packets.SendChatMessage(-1, 4, "(!)" & Shouter.Name & ": " & Message, Shouter.StateId)
        'Send message to all players around
        If LocalPeople.Count = 0 Then Exit Sub
        For I = 0 To LocalPeople.Count - 1
            If LocalPeople.Item(I) Is Nothing = False Then
                n = CType(LocalPeople.Item(I), Integer)
                Packets.SendChatMessage(-1, 4, "(!)" & Shouter.Name & ": " & Message, n)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets a non-player source shout with the same "(!)" format and colour as DoShout. There is no
    ''' sender to echo to, and -1 is passed as the id to exclude, so no player whose StateId differs
    ''' from -1 is filtered out.
    ''' </summary>
    Public Sub DoNpcShout(ByVal X As Short, ByVal Y As Short, ByVal Map As String, ByVal Name As String, ByVal Message As String)
        'Get People in local area who have specified channel selected
        Dim LocalPeople As Hashtable
        LocalPeople = GetLocalObjects(X, Y, Map, 100, 100, -1)

        '100x100 range  =  big map size, so everyone can see. Don't want to make a shout channel
        '       but 100x100 isnt good for globals.

        Dim I As Integer
        Dim n As Integer
        Dim Player As clsPlayer
        'Send message to all players around
        If LocalPeople.Count = 0 Then Exit Sub
        For I = 0 To LocalPeople.Count - 1
            If LocalPeople.Item(I) Is Nothing = False Then
                n = CType(LocalPeople.Item(I), Integer)
                Packets.SendChatMessage(-1, 4, "(!)" & Name & ": " & Message, n)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only names listed in GameMasterList are handled. A leading "!" is a shout; otherwise the
    ''' first space-separated word, matched case-insensitively, is the command. The command is cut
    ''' from the front of Message and the rest keeps its leading space, which is why arguments are
    ''' read with GetTok from index 1 on. Unknown commands do nothing.
    ''' </summary>
    Public Sub DoGMCommand(ByVal Player As clsPlayer, ByVal Message As String)
        If GameMasterList.Contains(Player.Name) = False Then Exit Sub
        Dim Com As String
        If Message.StartsWith("!") = True Then
            Com = "!"
        Else
            Com = GetTok(Message, 0, " ")
        End If
        Message = Message.Substring(Com.Length)

        Select Case Com.ToLower

            Case "!" 'Shout
                Call GMCommands.GMShout(Player.Name, " " & Message)
            Case "mob" 'Spawn Mob
                Dim Point As System.Drawing.Point
                ' The mob appears on the tile one step in front of the GM, in the direction they
                ' face.
                Point = IsNextWalkDir(Player.Dir, New Point(Player.X, Player.Y))
                Call GMCommands.SpawnMob(GetTok(Message, 1, " "), GetTok(Message, 2, " "), Point.X, Point.Y, Player.Map)
            Case "recallmob" 'Recall Mob to you
                Call GMCommands.RecallMob(GetTok(Message, 1, " "), GetTok(Message, 2, " "), Player)

            Case "move" 'Move to X Y [Map]
                Dim MoveMap As String = GetTok(Message, 3, " ")
                ' A missing map token comes back as the text "failure" and is replaced by an empty
                ' name, so the move uses the GM's current map.
                If MoveMap = "failure" Then MoveMap = ""
                Player.PositionMove(GetTok(Message, 1, " "), GetTok(Message, 2, " "), MoveMap)
            Case "make" 'Make an Item
                ' The name can contain spaces. If the last word is numeric, it is the quantity and
                ' the rest is the name; otherwise the whole text is the name with quantity 1. For
                ' example, "make Iron Sword 5" gives "Iron Sword" and 5, while "make Iron Sword"
                ' gives "Iron Sword" and 1.
                Message = Message.TrimStart(" ")

                Dim MessageNoSpaces() As String
                Dim Quantity As String
                Dim ItemName As String
                MessageNoSpaces = Split(Message, " ")
                Quantity = MessageNoSpaces(MessageNoSpaces.Length - 1)
                If Not IsNumeric(Quantity) Then
                    Quantity = "1"
                    ItemName = Message
                Else
                    ' The quantity's characters are cut from the end, then the space left before
                    ' them is trimmed.
                    ItemName = Message.Substring(0, Message.Length - Quantity.Length)
                    ItemName = ItemName.TrimEnd(" ")
                End If
                Call GMCommands.MakeItem(ItemName, Quantity, Player, "GM-Make-Item")

            Case "deleteitem" 'Delete Items/Floor Items except Gold
                Call GMCommands.DeleteItem(GetTok(Message, 1, " "), GetTok(Message, 2, " "), Player, "GM-Delete-Item")
            Case "level" 'Change a players level
                Call GMCommands.Level(GetTok(Message, 1, " "), Player)

        End Select

    End Sub

    ''' <summary>
    ''' Scans the map's ObjectList. The type of each value tells its kind: Integer values are player
    ''' StateIds, Short values are NPC ids and Long values are monster ids, each resolved through
    ''' the global ObjectList. An object is kept when it lies within XRange and YRange of (X,Y),
    ''' both inclusive, so with X 50 and range 10 an object at 60 is kept and one at 61 is not. Each
    ''' kind is keyed by its own counter from 0, using that kind's type, so the three kinds share
    ''' one Hashtable without their keys colliding.
    ''' </summary>
    Public Function GetLocalObjects(ByVal X As Short, ByVal Y As Short, ByVal Map As String, ByVal XRange As Short, ByVal YRange As Short, ByVal PlayerId As Integer) As Hashtable
        'Give ranges to work outwards
        'E.g Possible objects using range of 10,10 on a slightly snowed under Server
        'Will usually contain about 3-40 Players + Npcs + Mobs directly around away from a city/town.
        'Good to avoid traversing a big table every time you want to see whats happening around you
        '-Integers (32bit) are used for mobs coz there is like a billion of them (one mob is like a packet token)
        '-Shorts (16bit) are used for Players and npcs because there are less of them.
        Dim LocalObjects As New Hashtable
        ' The three counters serve both as keys and, through GetType, as the type templates that
        ' decide each entry's kind.
        Dim NewCount As Long
        Dim NewCount2 As Integer
        Dim NewCount3 As Short

        Dim tMap As Map
        tMap = Maps(Map)
        Dim Enum1 As IDictionaryEnumerator
        Enum1 = tMap.ObjectList.GetEnumerator
        Dim tMonster As clsMonster
        Dim tNpc As clsNpc
        Dim tPlayer As clsPlayer
        While Enum1.MoveNext

            'Add playerids to list
            If Enum1.Value.GetType Is NewCount2.GetType Then
                ' Entries whose StateId equals PlayerId are left out, so callers can exclude the
                ' player they are acting for.
                tPlayer = ObjectList(Enum1.Value)
                If CShort(tPlayer.X + XRange) >= X And CShort(tPlayer.Y + YRange) >= Y And CShort(tPlayer.X - XRange) <= X And CShort(tPlayer.Y - YRange) <= Y Then
                    If tPlayer.StateId <> PlayerId Then
                        LocalObjects.Add(NewCount2, tPlayer.StateId)
                        NewCount2 += 1
                    End If
                End If
            End If

            'Add npcIds
            If Enum1.Value.GetType Is NewCount3.GetType Then
                ' NPCs are never excluded, since the PlayerId test applies only to players.
                tNpc = ObjectList(Enum1.Value)
                If CShort(tNpc.X + XRange) >= X And CShort(tNpc.Y + YRange) >= Y And CShort(tNpc.X - XRange) <= X And CShort(tNpc.Y - YRange) <= Y Then
                    LocalObjects.Add(NewCount3, tNpc.NpcId)
                    NewCount3 += 1
                End If
            End If

            'Add MobIds
            If Enum1.Value.GetType Is NewCount.GetType Then
                ' Only monster lookups are checked for Nothing before use.
                tMonster = ObjectList(Enum1.Value)
                If tMonster Is Nothing = False Then
                    If CShort(tMonster.X + XRange) >= X And CShort(tMonster.Y + YRange) >= Y And CShort(tMonster.X - XRange) <= X And CShort(tMonster.Y - YRange) <= Y Then
                        LocalObjects.Add(NewCount, tMonster.MobId)
                        NewCount += 1
                    End If
                End If
            End If
        End While
        Return LocalObjects
    End Function

    ''' <summary>
    ''' Adds an id to a table keyed as GetLocalObjects keys it: each kind under its own counter,
    ''' 0 up, of the id's own type (Integer players, Short NPCs, Long monsters).
    ''' </summary>
    Public Sub AddLocalObject(ByVal Table As Hashtable, ByVal Id As Object)
        ' An id that is already present is ignored, so adding the same id twice leaves the table
        ' unchanged.
        If Not Table.ContainsValue(Id) Then RenumberLocalObjects(Table, Id, True)
    End Sub

    Public Sub RemoveLocalObject(ByVal Table As Hashtable, ByVal Id As Object)
        ' Removing an id that is not present still renumbers its kind, leaving the table otherwise
        ' the same.
        RenumberLocalObjects(Table, Id, False)
    End Sub

    ''' <summary>
    ''' Takes Id out of its kind's entries, adds it back when Keep, and keys that kind 0 up again.
    ''' </summary>
    Private Sub RenumberLocalObjects(ByVal Table As Hashtable, ByVal Id As Object, ByVal Keep As Boolean)
        Dim Ids As New ArrayList
        ' The keys are copied first because removing entries while enumerating the live Keys
        ' collection would invalidate the enumerator.
        For Each Key As Object In New ArrayList(Table.Keys)
            If Key.GetType Is Id.GetType Then
                ' Only keys of Id's type are touched, so the other two kinds keep their entries
                ' and numbering. The survivors are gathered in Hashtable enumeration order, so
                ' their new positions need not match their old ones.
                If Not Table(Key).Equals(Id) Then Ids.Add(Table(Key))
                Table.Remove(Key)
            End If
        Next
        ' The added id is appended last, so it always gets the highest key of its kind.
        If Keep Then Ids.Add(Id)
        For Count As Integer = 0 To Ids.Count - 1
            ' Convert.ChangeType gives each new key Id's type, which keeps the per-kind key rule
            ' that DoChat-style Integer lookups depend on. For example, players 7, 9 and 12 with 9
            ' removed end up under Integer keys 0 and 1.
            Table.Add(Convert.ChangeType(Count, Id.GetType), Ids(Count))
        Next
    End Sub

    ''' <summary>
    ''' Works like GetLocalObjects but keeps only Integer values, the player StateIds, under Integer
    ''' keys from 0. It excludes nobody, so a player at the centre is included.
    ''' </summary>
    Public Function GetLocalPlayers(ByVal X As Short, ByVal Y As Short, ByVal Map As String, ByVal XRange As Short, ByVal YRange As Short) As Hashtable
        Dim LocalPlayers As New Hashtable
        Dim NewCount As Integer
        Dim tMap As Map
        tMap = Maps(Map)
        Dim Enum1 As IDictionaryEnumerator
        Enum1 = tMap.ObjectList.GetEnumerator
        Dim tPlayer As clsPlayer
        While Enum1.MoveNext
            'Add playerids to list
            If Enum1.Value.GetType Is NewCount.GetType Then
                tPlayer = ObjectList(Enum1.Value)
                If CShort(tPlayer.X + XRange) >= X And CShort(tPlayer.Y + YRange) >= Y And CShort(tPlayer.X - XRange) <= X And CShort(tPlayer.Y - YRange) <= Y Then
                    LocalPlayers.Add(NewCount, tPlayer.StateId)
                    NewCount += 1
                End If
            End If
        End While
        Return LocalPlayers
    End Function

    ''' <summary>
    ''' Keeps only Long-valued entries, the monsters, whose IsPet flag is set, under Long keys from
    ''' 0. The same inclusive box test applies.
    ''' </summary>
    Public Function GetLocalPets(ByVal X As Short, ByVal Y As Short, ByVal Map As String, ByVal XRange As Short, ByVal YRange As Short) As Hashtable
        Dim LocalPets As New Hashtable
        Dim NewCount As Long
        Dim tMap As Map
        tMap = Maps(Map)
        Dim Enum1 As IDictionaryEnumerator
        Enum1 = tMap.ObjectList.GetEnumerator
        Dim tMonster As clsMonster
        While Enum1.MoveNext
            'Add MobIds
            If Enum1.Value.GetType Is NewCount.GetType Then
                tMonster = ObjectList(Enum1.Value)
                If CShort(tMonster.X + XRange) >= X And CShort(tMonster.Y + YRange) >= Y And CShort(tMonster.X - XRange) <= X And CShort(tMonster.Y - YRange) <= Y Then
                    If tMonster.IsPet Then
                        LocalPets.Add(NewCount, tMonster.MobId)
                        NewCount += 1
                    End If
                End If
            End If
        End While
        Return LocalPets
    End Function

    Public Function GetLocalDropItems(ByVal X As Integer, ByVal Y As Integer, ByVal Map As String, ByVal XRange As Integer, ByVal YRange As Integer) As Hashtable
        Dim tMap As Map = Maps(Map)
        Dim Enum1 As IDictionaryEnumerator = tMap.Drops.GetEnumerator
        Dim Count As Long
        Dim Item As clsPlayerItem
        Dim LocalItems As New Hashtable
        While Enum1.MoveNext
            ' The map's Drops table maps "X/Y/Layer" to an ItemID, and that ItemID is the key into
            ' PlayerItemList. Ids with no PlayerItemList entry are skipped.
            Item = PlayerItemList(Enum1.Value)
            If Not Item Is Nothing Then
                ' Only items whose Type is EquipType.Floor are listed. DoDropItem does not set
                ' Type, so the caller has to mark an item as Floor for it to show up here.
                If Item.Type = EquipType.Floor Then
                    If Item.X + XRange >= X And Item.Y + YRange >= Y And Item.X - XRange <= X And Item.Y - YRange <= Y Then
                        LocalItems.Add(Count, Item.ItemID)
                        Count += 1
                    End If
                End If
            End If
        End While
        Return LocalItems
    End Function

    Public Function GetRandomSpot(ByVal tX As Integer, ByVal tY As Integer, ByVal tMap As String, ByVal Range As Integer) As Point
        If Maps.Contains(tMap) Then
            Dim Map As Map = Maps(tMap)
            Dim RX As Integer, RY As Integer
            Dim I As Short = 0
            Dim Found As Boolean = False
            Do
                ' Makes up to 50 random picks within Range of (tX,tY). A pick is accepted only if
                ' it lies inside MapSize and its MapFlags entry is true; objects and drops on the
                ' tile are not checked.
                RX = Rand(tX - Range, tX + Range)
                RY = Rand(tY - Range, tY + Range)
                If RX >= 0 And RY >= 0 And Map.MapSize.Width > RX And Map.MapSize.Height > RY Then
                    If Map.MapFlags(RX, RY) = True Then
                        Found = True
                    End If
                End If
                I += 1
            Loop While I < 50 And Found = False
            ' If all 50 tries fail, the point itself is returned.
            If Not Found Then Return New Point(tX, tY)
            ' For an unknown map the function falls through without a Return and yields the
            ' default Point (0,0).
            Dim P As Point
            P.X = RX
            P.Y = RY
            Return P
        End If
    End Function

    ''' <summary>
    ''' The parameters are untyped, so the comparison is late-bound on Object values. The box is
    ''' inclusive: with X 5 and RangeX 2, targets from 3 to 7 are in range. When the target is out
    ''' of range, no Return runs and the result is False.
    ''' </summary>
    Public Function CheckInRangeXY(ByVal X, ByVal Y, ByVal TargetX, ByVal TargetY, ByVal RangeX, ByVal RangeY) As Boolean
        If X + RangeX >= TargetX And Y + RangeY >= TargetY And X - RangeX <= TargetX And Y - RangeY <= TargetY Then
            Return True
        End If
    End Function

    Public Function GetDamage(ByVal DC As Short, ByVal MaxDC As Short, ByVal Luck As Short) As Short
        ' AddDamage is the width of the damage range. It is clamped at 0, so a MaxDC below DC
        ' yields DC from the normal branch.
        Dim AddDamage As Short = Math.Max(0, MaxDC - DC)
        If Luck >= 0 Then
            ' Non-negative luck gives a chance of hitting exactly MaxDC. The roll is Rand(0, 10)
            ' at luck 0 and narrows to Rand(0, 1) at luck 9 or more. For example, DC 3, MaxDC 8
            ' and luck 2 roll Rand(0, 8): a 0 gives 8, and anything else gives 3 + Rand(0, 5).
            If Rand(0, 10 - Math.Min(9, Luck)) = 0 Then
                Return MaxDC
            Else
                Return DC + Rand(0, AddDamage)
            End If
        Else
            ' With negative luck, the normal damage is drawn first, then a second roll can force
            ' the minimum DC. That roll narrows from Rand(0, 9) at luck -1 to Rand(0, 0) at luck
            ' -10 or lower.
            Dim Damage As Short = DC + Rand(0, AddDamage)
            If Rand(0, 10 - Math.Min(10, -1 * Luck)) = 0 Then
                Return DC
            End If
            Return Damage
        End If
    End Function

    Public Function GetAC(ByVal Id) As Short
        Dim tPlayer As New clsPlayer
        Dim tMonster As New clsMonster
        Dim tMobStats As New clsMobStats
        ' The new instances serve only as type templates for GetType. Id is untyped and is used
        ' directly as the ObjectList key.
        If ObjectList(Id).GetType Is tPlayer.GetType Then
            tPlayer = ObjectList(Id)
            ' Player armour is random between AC and MaxAC. Math.Max keeps the upper bound at
            ' least AC, so a MaxAC below AC gives a fixed AC.
            Return Rand(tPlayer.AC, Math.Max(tPlayer.AC, tPlayer.MaxAC))
        ElseIf ObjectList(Id).GetType Is tMonster.GetType Then
            ' Monster armour is the fixed AC of the template found by the monster's Name.
            tMonster = ObjectList(Id)
            tMobStats = MonsterStatsList(tMonster.Name)
            Return tMobStats.AC
        Else
            ' Any other kind of object in ObjectList, such as an NPC, counts as having 0 armour.
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Lookups lower-case the name, so ItemList keys must be stored in lower case for a match. A
    ''' missing name returns -1 rather than throwing.
    ''' </summary>
    Public Function GetItemIndex(ByVal ItemName As String) As Integer
        If ItemList.ContainsKey(ItemName.ToLower) Then
            Return ItemList(ItemName.ToLower)
        Else
            Return -1
        End If
    End Function

    Public Function GenerateItemID() As Long
        LastID += 1
        Return LastID
    End Function

    Public Sub SaveItemID()
        Dim NewFile As String
        ' The file holds a single "I"-prefixed line, e.g. "I501" when LastID is 501.
        NewFile = "I" & LastID
        ' The old file is deleted and rewritten only if it already exists. If it is missing, the
        ' save just logs and returns, so the file must be present from the start.
        If IO.File.Exists("GameData.dat") = True Then
            Kill("GameData.dat")
        Else
            AddLog("Server", "GameData.dat not found.")
            Exit Sub
        End If
        ' Nothing follows the value, not even a line break; ReadLine in LoadItemID still returns a
        ' last line that has no terminator.
        Dim File As IO.TextWriter = IO.File.CreateText("GameData.dat")
        File.Write(NewFile)
        File.Close()
    End Sub

    Public Sub LoadItemID()
        If IO.File.Exists("GameData.dat") = False Then
            AddLog("Server", "GameData.dat not found.")
            Exit Sub
        End If
        Dim File As IO.TextReader = IO.File.OpenText("GameData.dat")
        Dim Line As String = File.ReadLine
        ' Every line is read. Each line starting with "I" overwrites LastID, so the last such line
        ' wins. A missing file leaves LastID unchanged, which is 0 for a Long field before any
        ' load.
        Do Until Line Is Nothing
            If Line Is "" = False Then
                If Line.StartsWith("I") Then
                    ' TrimStart removes every leading "I" character, turning "I501" into the
                    ' number 501.
                    LastID = CLng(Line.TrimStart("I"))
                End If
            End If
            Line = File.ReadLine
        Loop
        File.Close()
    End Sub

    Public Function CanItemDrop(ByVal P As Point, ByVal Map As String, ByVal Layer As Byte) As Boolean
        Dim tMap As Map = Maps(Map)
        ' The bounds test comes first, so the MapFlags lookup further down cannot index outside
        ' the map. Off-map points simply report False.
        If P.X < 0 Or P.Y < 0 Or P.X >= tMap.MapSize.Width Or P.Y >= tMap.MapSize.Height Then Return False
        'Checks for item in target tile on that layer
        If tMap.Drops.Contains(P.X & "/" & P.Y & "/" & Layer) = True Then
            ' Only the asked-for drop layer is checked here, so other layers of the same tile can
            ' still be used. DoDropItem relies on this when it moves up a layer.
            Return False
        End If
        'You may drop on tiles with objects in them like traps or teleports
        If tMap.MapFlags(P.X, P.Y) = False Then Return False
        ' Unlike drops, objects on any of the ten object layers block the tile, whichever drop
        ' layer is asked for.
        Dim I As Byte = 0
        Do
            'Checks for Players dropping in preference to mobs, but if it cant drop on tile because mob is there then go for the player.
            If tMap.ObjectList.Contains(P.X & "/" & P.Y & "/" & I) = True Then
                Return False
            End If
            I += 1
        Loop While I <= 9
        Return True
    End Function

    ''' <summary>
    ''' Searches outward from (TargetX,TargetY) for a free drop slot. Each layer checks the 8
    ''' neighbours clockwise from the top-left, then the target tile itself, then the 16 tiles of
    ''' the ring two away from (-2,-2), then the 24 tiles of the ring three away from (-3,-3). That
    ''' is 49 tiles per layer, and the search moves to the next layer only when all of them fail.
    ''' </summary>
    Public Sub DoDropItem(ByVal Item As clsPlayerItem, ByVal TargetX As Integer, ByVal TargetY As Integer, ByVal TargetMap As String)
        'Name function to do everything when dropping items including packetsending
        Dim tMap As Map = Maps(TargetMap)

        'Get Spot to drop item
        Dim Layer As Integer
        Dim Flag As Boolean
        Layer = 0
        Dim TargetPoint As Point

        Dim I As Integer = TargetX
        Dim II As Integer = TargetY
        Layer = 0
        ' Each step tests the tile already in TargetPoint and, on failure, loads the next
        ' candidate, so the first tile checked is the one set just below.
        Do
            ' first make sure tile is ok for basic drop, in front
            TargetPoint.X = TargetX - 1
            TargetPoint.Y = TargetY - 1
            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX
                TargetPoint.Y = TargetY - 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 1
                TargetPoint.Y = TargetY - 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 1
                TargetPoint.Y = TargetY
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 1
                TargetPoint.Y = TargetY + 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX
                TargetPoint.Y = TargetY + 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 1
                TargetPoint.Y = TargetY + 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 1
                TargetPoint.Y = TargetY
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX
                TargetPoint.Y = TargetY
            Else
                Exit Do
            End If
            'Then make sure tile is ok for 'wider' drop if in front spots already taken.

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                ' All 8 neighbours and the target tile itself are taken on this layer, so the
                ' search widens to the 5 by 5 ring.
                TargetPoint.X = TargetX - 2
                TargetPoint.Y = TargetY - 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 1
                TargetPoint.Y = TargetY - 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX
                TargetPoint.Y = TargetY - 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 1
                TargetPoint.Y = TargetY - 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 2
                TargetPoint.Y = TargetY - 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 2
                TargetPoint.Y = TargetY - 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 2
                TargetPoint.Y = TargetY
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 2
                TargetPoint.Y = TargetY + 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 2
                TargetPoint.Y = TargetY + 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 1
                TargetPoint.Y = TargetY + 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX
                TargetPoint.Y = TargetY + 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 1
                TargetPoint.Y = TargetY + 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 2
                TargetPoint.Y = TargetY + 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 2
                TargetPoint.Y = TargetY + 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 2
                TargetPoint.Y = TargetY
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 2
                TargetPoint.Y = TargetY - 1
            Else
                Exit Do
            End If
            ' Finally see if can fit it in corners
            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                ' The whole 5 by 5 area is taken, so the last ring is the 7 by 7 border, again
                ' clockwise from its top-left corner.
                TargetPoint.X = TargetX - 3
                TargetPoint.Y = TargetY - 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 2
                TargetPoint.Y = TargetY - 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 1
                TargetPoint.Y = TargetY - 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX
                TargetPoint.Y = TargetY - 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 1
                TargetPoint.Y = TargetY - 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 2
                TargetPoint.Y = TargetY - 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 3
                TargetPoint.Y = TargetY - 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 3
                TargetPoint.Y = TargetY - 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 3
                TargetPoint.Y = TargetY - 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 3
                TargetPoint.Y = TargetY
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 3
                TargetPoint.Y = TargetY + 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 3
                TargetPoint.Y = TargetY + 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 3
                TargetPoint.Y = TargetY + 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 2
                TargetPoint.Y = TargetY + 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX + 1
                TargetPoint.Y = TargetY + 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX
                TargetPoint.Y = TargetY + 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 1
                TargetPoint.Y = TargetY + 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 2
                TargetPoint.Y = TargetY + 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 3
                TargetPoint.Y = TargetY + 3
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 3
                TargetPoint.Y = TargetY + 2
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 3
                TargetPoint.Y = TargetY + 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 3
                TargetPoint.Y = TargetY
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 3
                TargetPoint.Y = TargetY - 1
            Else
                Exit Do
            End If

            If CanItemDrop(TargetPoint, TargetMap, Layer) = False Then
                TargetPoint.X = TargetX - 3
                TargetPoint.Y = TargetY - 2
            Else
                Exit Do
            End If

            ' This test covers the last candidate, (TargetX-3, TargetY-2); a failure here moves
            ' the search to the next layer.
            If CanItemDrop(TargetPoint, TargetMap, Layer) = True Then
                Exit Do
            End If
            Layer += 1
        Loop While Layer <= 9 'More droplayers = less chance of dupe lag by collision.
        ' After layers 0 to 9 all fail, the item is not placed: its coordinates are not changed,
        ' nothing is added to Drops and no packet is sent.
        If Layer > 9 Then Exit Sub
        Dim Itemstat As clsItem
        Itemstat = ItemStatList(Item.ItemIndex)

        'Add to the drop table
        Item.X = TargetPoint.X
        ' The item's own coordinates are set before it is recorded, so GetLocalDropItems measures
        ' range from where it actually lands.
        Item.Y = TargetPoint.Y
        ' The chosen slot has just passed CanItemDrop's Drops check for this layer, so the key is
        ' free when AddDropItem runs.
        Flag = AddDropItem(TargetPoint.X, TargetPoint.Y, tMap, Item, Layer)

        'Packethere
        Dim Players As Hashtable
        ' Players within 15 tiles of the landing tile are told about the drop.
        Players = GetLocalPlayers(TargetPoint.X, TargetPoint.Y, TargetMap, 15, 15)
        ' SentToID guards against notifying the same player id twice.
        Dim SentToID As New Hashtable
        Dim tPlayer As New clsPlayer
        Dim Count As Integer
        Dim X As Integer
        For X = 0 To Players.Count - 1
            Count = CType(Players(X), Integer)
            tPlayer = ObjectList(Count)
            If tPlayer Is Nothing = False And SentToID.Contains(Count) = False Then
                Packets.SendItemDropped(tPlayer.StateId, Item.ItemID, TargetPoint.X, TargetPoint.Y, Itemstat.Looks, Itemstat.Name)
                Dim Count2 As Long
                ' The search for a free key starts at the current count and steps up, so existing
                ' entries are never overwritten even when keys have gaps. With keys 0, 1 and 3,
                ' the count is 3, 3 is taken, and the drop goes under 4. The keys are Long, so
                ' they only collide with other Long keys.
                Count2 = tPlayer.LocalDropItems.Count
                Do While tPlayer.LocalDropItems.Contains(Count2) = True
                    Count2 += 1
                Loop
                tPlayer.LocalDropItems.Add(Count2, Item.ItemID)
                SentToID.Add(Count, Count)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records an item under the key "X/Y/Layer" with its ItemID as the value, the same form that
    ''' CanItemDrop and GetLocalDropItems read. An occupied slot is left alone and reported as
    ''' False.
    ''' </summary>
    Public Function AddDropItem(ByVal X As Integer, ByVal Y As Integer, ByVal Map As Map, ByVal PlayerItem As clsPlayerItem, ByVal Layer As Integer) As Boolean
        If Map.Drops.Contains(X & "/" & Y & "/" & Layer) = False Then
            Map.Drops.Add(X & "/" & Y & "/" & Layer, PlayerItem.ItemID)
            Return True
        Else
            Return False
        End If
    End Function

End Module
