' Handles game-master commands and loads the list of game-master names. The handlers sit in
' clsGMCommands, reached through the single shared GMCommands instance. They take raw text
' arguments, turn a non-numeric amount into 1, and act on the world through the shared player,
' monster and item tables and the Packets helpers. LoadGameMasterList fills GameMasterList from a
' text file beside the server.
Imports System.IO

Module modGameMaster
    Public GMCommands As New clsGMCommands

    Class clsGMCommands

        Public Sub GMShout(ByVal GMName As String, ByVal Message As String)
            If Message = vbNullString Then Exit Sub
            Dim tPlayer As New clsPlayer
            ' With no players online, no packet is built.
            If UserCount = 0 Then Exit Sub
            ' Visits every player in the world. A GM named "A" sending "hi" gives "(*)[A] hi".
            For Each i As Integer In New ArrayList(PlayerList.Values)
                Packets.SendChatMessage(-1, ChatType.Global, "(*)[" & GMName & "] " & Message, i)
            Next
        End Sub

        ''' <summary>
        ''' The monster name must match a MonsterStatsList key exactly, with no lowercasing. An
        ''' amount of "0" or a negative number spawns nothing, and "2.5" is rounded to 2 when
        ''' converted. Every monster starts at full HP and MP on the same tile.
        ''' </summary>
        Sub SpawnMob(ByVal tMonsterName As String, ByVal tAmount As String, ByVal tX As Integer, ByVal tY As Integer, ByVal tMap As String)
            If Not MonsterStatsList.Contains(tMonsterName) = True Then Exit Sub
            Dim Amount As Integer
            If Not IsNumeric(tAmount) Then Amount = 1 Else Amount = tAmount
            Dim MobStats As clsMobStats = MonsterStatsList(tMonsterName)
            Dim i As Integer
            For i = 1 To Amount
                Dim TempMonster As New clsMonster
                TempMonster.Name = tMonsterName
                TempMonster.Exp = MobStats.Exp
                TempMonster.HP = MobStats.MaxHP
                TempMonster.MP = MobStats.MaxMP
                TempMonster.Light = 0
                TempMonster.NameColour = NameColours.White
                TempMonster.IsDead = False
                TempMonster.Dir = Rand(0, 7)
                SpawnMonster(TempMonster, tX, tY, tMap)
            Next
        End Sub
        Sub RecallMob(ByVal tMonsterName As String, ByVal tAmount As String, ByVal Player As clsPlayer)
            If Not MonsterStatsList.Contains(tMonsterName) = True Then Exit Sub
            Dim Amount As Integer
            If Not IsNumeric(tAmount) Then Amount = 1 Else Amount = tAmount

            Dim MobStats As clsMobStats = MonsterStatsList(tMonsterName)

            ' Worked out once before the loop, so every pet is placed at the same point next to
            ' the player.
            Dim NewPos As Point = IsNextWalkDir(Player.Dir, New Point(Player.X, Player.Y))

            For i = 1 To Amount
                ' Each pet is its own monster.
                Dim TempMonster As New clsMonster
                TempMonster.Name = tMonsterName
                TempMonster.Exp = MobStats.Exp
                TempMonster.HP = MobStats.MaxHP
                TempMonster.MP = MobStats.MaxMP
                TempMonster.Light = 0
                TempMonster.NameColour = NameColours.White
                TempMonster.IsDead = False
                ' The owner is recorded by the player's name, not by a reference to the player.
                TempMonster.PetOwner = Player.Name
                TempMonster.IsPet = True
                TempMonster.Dir = Rand(0, 7)
                SpawnMonster(TempMonster, NewPos.X, NewPos.Y, Player.Map)
            Next
        End Sub
        ''' <summary>
        ''' The item name is lowercased to match the ItemList keys. Each copy gets a fresh ID, full
        ''' durability and the given prefix. A numeric amount of zero or below makes nothing.
        ''' </summary>
        Public Sub MakeItem(ByVal ItemName As String, ByVal sAmount As String, ByVal Player As clsPlayer, ByVal Prefix As String)
            Dim tItem As clsItem = ItemStatList(GetItemIndex(ItemName.ToLower))
            Dim Amount As Integer
            If IsNumeric(sAmount) = True Then Amount = sAmount Else Amount = 1
            If Not tItem Is Nothing And Not Amount = 0 Then
                For i = 0 To Amount - 1
                    ' The bag is checked on each pass, so asking for 10 with 3 free slots makes 3
                    ' items and stops.
                    If Player.GetEmptyBagSlot() = -1 Then Exit Sub 'No room in the bag
                    Dim TempItem As New clsPlayerItem
                    TempItem.ItemID = GenerateItemID()
                    TempItem.Dura = tItem.DuraMax
                    TempItem.ItemIndex = tItem.Index
                    TempItem.NamePrefix = Prefix
                    Player.AddItemToBag(TempItem)
                    ' The client is told about each item as it is added.
                    Packets.SendPickupItem(Player.StateId, GetItemBuffer(TempItem), 0)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Removes up to Amount matching items one at a time and tells the client the ID of each
        ''' one removed.
        ''' </summary>
        Public Sub DeleteItem(ByVal ItemName As String, ByVal sAmount As String, ByVal Player As clsPlayer, ByVal Prefix As String)
            Dim Amount As Integer
            If IsNumeric(sAmount) = True Then Amount = sAmount Else Amount = 1
            Dim ItemID As Long
            For i = 0 To Amount - 1
                ItemID = Player.DeleteItem(ItemName)
                ' -1 means no matching item is left, so the loop ends early.
                If ItemID = -1 Then Exit Sub
                Packets.SendDeleteItem(Player.StateId, ItemID)
            Next
        End Sub
        Sub Level(ByVal Level As Integer, ByVal Player As clsPlayer)
            ' The level is set and experience cleared before LevelUp runs, so it works from the
            ' new level.
            Player.Level = Level
            Player.Exp = 0
            Player.LevelUp()
        End Sub

    End Class

    Sub LoadGameMasterList()
        ' A missing file is only logged, leaving GameMasterList unchanged.
        If Not File.Exists("GameMasters.txt") Then AddLog("Server", "GameMasters.txt not found.") : Exit Sub
        Dim tReader As TextReader = File.OpenText("GameMasters.txt")
        Dim Line As String = tReader.ReadLine
        Do While Not Line Is Nothing
            ' Blank lines and lines starting with ";" are ignored. Any other line is added whole,
            ' spaces included, as a key with an empty value.
            If Not Line = "" And Not Line.StartsWith(";") Then GameMasterList.Add(Line, "")
            Line = tReader.ReadLine
        Loop
        tReader.Close()
    End Sub

End Module
