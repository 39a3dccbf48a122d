Imports System.Data.SqlClient
Imports Xunit

' The client in the world, fed by the game server itself: what the server's clsSendPacket builds
' reaches the client's ProcessPacket2 over the socket, and the tests read the client's state.
Public Module InWorld
    ''' <summary>
    ''' Counts the characters Enter has made, so each one gets fresh names: the first call uses
    ''' login "roamer01" and character "Roamer1".
    ''' </summary>
    Private Entries As Integer

    ''' <summary>
    ''' Brings the client into the world with a new character, unless it is there already (the
    ''' journey tests take it back to the login server).
    ''' </summary>
    Public Sub Enter()
        ClientHost.Start()
        ' The journey tests can leave the client at the login server. The client counts as still
        ' in the world only when it is on screen 1, connected to the game server's port 17200, and
        ' the server still holds an object for its PlayerID.
        If Screen = 1 AndAlso Socket.Connected AndAlso Socket.RemotePort = 17200 AndAlso ServerActor() IsNot Nothing Then Exit Sub
        Entries += 1
        NewAccount("roamer0" & Entries, "secret1")
        LogIn("roamer0" & Entries, "secret1")
        CharNewInput = "Roamer" & Entries
        CreateNewChar(CharNewInput, 1, 0, 0)
        WaitFor(Function() Actor.CharCount = 1)
        CharNewSelect = 0
        StartPlay()
        WaitFor(Function() Background = 3)
        ' As in the journey test, button 14 takes the client from the notice (Background 3) to the
        ' game screen (Screen 1).
        MenuButtonClick(14, True)
        WaitFor(Function() Screen = 1)
    End Sub

    Friend Function ServerActor() As Game_Server.clsPlayer
        ' TryCast yields Nothing when the object under the client's PlayerID is not a clsPlayer,
        ' which is what Enter's check tests.
        Return TryCast(Game_Server.modVariables.ObjectList(Actor.PlayerID), Game_Server.clsPlayer)
    End Function

    ''' <summary>
    ''' Moves the actor on the server, which tells the client with a teleport (185).
    ''' </summary>
    Public Sub PlaceActor(ByVal X As Integer, ByVal Y As Integer)
        ' Every call into the game server's objects from these helpers runs under a lock on
        ' ObjectList.
        SyncLock Game_Server.modVariables.ObjectList
            ServerActor().PositionMove(X, Y)
        End SyncLock
        ' Both coordinates must match before the wait ends, and the assert then reports X if the
        ' teleport never arrived.
        WaitFor(Function() Actor.X = X And Actor.Y = Y)
        Assert.Equal(X, CInt(Actor.X))
    End Sub

    Public Sub SpawnHen(ByVal X As Integer, ByVal Y As Integer)
        SyncLock Game_Server.modVariables.ObjectList
            Game_Server.GMCommands.SpawnMob("Hen", "1", X, Y, "0")
        End SyncLock
    End Sub

    Public Function Give(ByVal Name As String) As Long
        ' The count is taken before the item is made, so the wait ends when exactly one more bag
        ' cell holds an item.
        Dim Before As Integer = CountInventory()
        SyncLock Game_Server.modVariables.ObjectList
            Game_Server.GMCommands.MakeItem(Name, "1", ServerActor(), "")
        End SyncLock
        WaitFor(Function() CountInventory() = Before + 1)
        For Each Item As clsPlayer.ItemType In Actor.InventoryItem
            ' Items of the same name may be left in the bag by earlier tests, so the largest
            ' ServerIndex among them is returned. For example, swords with indexes 7 and 12 give
            ' 12. If none match, the result stays 0.
            If Item.Exist And Item.Name = Name Then Give = Math.Max(Give, Item.ServerIndex)
        Next
    End Function

    ''' <summary>
    ''' Whether the frame draws panel I: RenderGUI's test, with the Background a game frame sets.
    ''' </summary>
    Public Function Shows(ByVal I As Integer) As Boolean
        ' On the game screen this sets Background to 0, as a game frame does, so the comparison
        ' below matches panels drawn during play.
        If Screen = 1 Then Background = 0
        Return GUI(I).Exist And GUI(I).Visible And GUI(I).Screen = Screen And GUI(I).Background = Background
    End Function

    ''' <summary>
    ''' The mouse pressed at X, Y on the game screen, or released and moved there, as the game
    ''' window passes it on.
    ''' </summary>
    Public Sub Mouse(ByVal X As Integer, ByVal Y As Integer, ByVal Pressed As Boolean)
        ButtonLastClick = 0
        MouseButtonDown = Pressed
        ' A release also ends any press on the game area and any drag, so the next event starts
        ' clean.
        If Not Pressed Then MouseGameDown = False : DragOn = False
        GameMouseInput(If(Pressed, MouseButtons.Left, MouseButtons.None), X, Y)
    End Sub

    ''' <summary>
    ''' The bag cell that holds the item with this server id.
    ''' </summary>
    Public Sub FindInBag(ByVal ItemId As Long, ByRef CellX As Integer, ByRef CellY As Integer)
        ' The bag is 6 columns by 8 rows. If no cell holds the id, CellX and CellY keep the values
        ' passed in.
        For X As Integer = 0 To 5
            For Y As Integer = 0 To 7
                If Actor.InventoryItem(X, Y).Exist And Actor.InventoryItem(X, Y).ServerIndex = ItemId Then CellX = X : CellY = Y
            Next
        Next
    End Sub

    Public Function CountInventory() As Integer
        For Each Item As clsPlayer.ItemType In Actor.InventoryItem
            If Item.Exist Then CountInventory += 1
        Next
    End Function

    Public Function FindPlayer(ByVal Name As String) As Integer
        ' Returns the first slot from 0 to 1000 that holds a player with that name, or -1 if none
        ' does.
        For Index As Integer = 0 To 1000
            If Player(Index).Exist AndAlso Player(Index).Name = Name Then Return Index
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Another character, already played, standing at X, Y and entered through a plain socket.
    ''' </summary>
    Public Function Other(ByVal Name As String, ByVal X As Integer, ByVal Y As Integer) As Client
        Dim Connection As New SqlConnection("Initial Catalog=GameAccount")
        Connection.Open()
        ' The account gets the game server's own hash of "pw" and certificate 777. The login
        ' packet below carries both.
        Dim Command As New SqlCommand("INSERT INTO TBL_Account (Username, Password, Certification) VALUES (@Value, '" & Game_Server.modMainServer.GenerateHash("pw") & "', '777')", Connection)
        Command.Parameters.AddWithValue("@Value", "a" & Name)
        Command.ExecuteNonQuery()
        ' The character row puts the character at X, Y on map "0" at level 1, with 30 HP and 10
        ' MP, under the account "a" plus Name.
        Command = New SqlCommand("INSERT INTO TBL_Chars (LoginID, Character, Level, Map, X, Y, HomeMap, HP, MP) VALUES ('a" & Name & "', @Value, 1, '0', " & X & ", " & Y & ", '0', 30, 10)", Connection)
        Command.Parameters.AddWithValue("@Value", Name)
        Command.ExecuteNonQuery()
        Connection.Close()
        ' A plain socket client is opened on the game server's port.
        Other = New Client(17200)
        ' The body fields are separated by "/": account, character, certificate 777, a fixed
        ' number field, and the password.
        Other.Send(127, "a" & Name & "/" & Name & "/777/20051201/pw")
        ' The exchange runs in a fixed order: reply 125 must arrive before 130 is sent, and 128
        ' must arrive before the character counts as entered.
        Other.Expect(125)
        Other.Send(130)
        Other.Expect(128)
    End Function
End Module

Public Class WorldTests
    Public Sub New()
        InWorld.Enter()
    End Sub

    <Fact>
    Public Sub OthersAppearTurnChangeLooksAndGo()
        ' The actor stands two cells from where the visitor will appear, so the client is told
        ' about the visitor.
        PlaceActor(20, 5)
        Using Visitor As Client = Other("Visitor1", 22, 5)
            WaitFor(Function() FindPlayer("Visitor1") >= 0)
            Dim Index As Integer = FindPlayer("Visitor1")
            Assert.Equal(22, CInt(Player(Index).X))
            ' The client's copy of the visitor carries the same HP as the server's object for that
            ' name.
            Assert.Equal(CInt(Game_Server.modVariables.ObjectList(Game_Server.modVariables.PlayerList("Visitor1")).HP), Player(Index).HP)
            Visitor.Send(143, "", 22, 5, 6)
            WaitFor(Function() Player(Index).Dir = 6)
            Assert.Equal(6, CInt(Player(Index).Dir))
            ' A step (147) is queued for the visitor's walk to 23, 5.
            Visitor.Send(135, "", 23, 5, 2, 1)
            ' Once the move reaches the client, it is queued in the visitor's action stack, slot
            ' 0, rather than applied at once.
            WaitFor(Function() Player(Index).StackExist(0))
            Assert.Equal(PlayerActionType.Move, Player(Index).StackActionType(0))
            Assert.Equal(23S, Player(Index).StackCordX(0))
            Dim Sword As Long
            SyncLock Game_Server.modVariables.ObjectList
                Dim Server As Game_Server.clsPlayer = Game_Server.modVariables.ObjectList(Game_Server.modVariables.PlayerList("Visitor1"))
                Game_Server.GMCommands.MakeItem("WoodenSword", "1", Server, "")
                ' A fresh character's bag is otherwise empty, so slot 0 holds the sword just made.
                Sword = Server.BagItems(0).ItemID
            End SyncLock
            Visitor.Send(174, "", Sword, 12)
            WaitFor(Function() Player(Index).EquipItem(12).Exist)
            ' Only slot 12 is filled, with the sword's Shape 1; slot 11 stays empty.
            Assert.Equal(1, Player(Index).EquipItem(12).Shape)
            Assert.False(Player(Index).EquipItem(11).Exist)
        End Using
        ' Disposing the visitor closes its socket, and the client then drops that player from its
        ' list.
        WaitFor(Function() FindPlayer("Visitor1") < 0)
        Assert.Equal(-1, FindPlayer("Visitor1"))
    End Sub

    <Fact>
    Public Sub MonstersAndNpcsAppearWithTheirStats()
        PlaceActor(12, 14)
        WaitFor(Function() NPC(NPCGameIndex(9000)).Exist)
        Dim Guide As NPCType = NPC(NPCGameIndex(9000))
        Assert.Equal("Guide", Guide.Name)
        ' LightIndex maps a light slot back to its owner's id, so the Guide's light belongs to
        ' 9000.
        Assert.Equal(9000, LightIndex(Guide.LightIndex))
        Dim Before As Integer = TotalMob
        SpawnHen(13, 16)
        WaitFor(Function() TotalMob > Before)
        ' The client's mob id is the server's MonsterList index plus 40000. With 3 monsters
        ' listed, the new hen is index 2, so its id is 40002.
        Dim Hen As MobType = Mob(MobGameIndex(CInt(Game_Server.modVariables.MonsterList.Count - 1 + 40000)))
        Assert.Equal("Hen", Hen.Name)
        Assert.Equal(5, Hen.HP)
        Assert.Equal(5, Hen.MaxHP)
        Assert.False(Hen.IsDead)
    End Sub

    <Fact>
    Public Sub RefusedStepPutsTheActorBack()
        PlaceActor(1, 20)
        ' The server refuses this step from 1, 20, and the client ends with no action, an empty
        ' stack, and the actor still at 1, 20.
        Packets.SendMove(6, 1, 0, 20)
        WaitFor(Function() Actor.ActionState = PlayerActionType.None And Actor.StackItems = 0 And Not Actor.StackExist(0))
        Assert.Equal(1, CInt(Actor.X))
        Assert.Equal(20, CInt(Actor.Y))
    End Sub

    <Fact>
    Public Sub KillingAHenGivesExperienceAndALevel()
        PlaceActor(5, 36)
        Dim Level As Integer = Actor.Level
        SpawnHen(6, 36)
        ' Up to 30 blows are struck, each followed by a wait for the level to rise. The loop stops
        ' at the first rise, and the assert after it reports the level either way.
        For Blow As Integer = 1 To 30
            Packets.SendAttack(2)
            WaitFor(Function() Actor.Level > Level)
            If Actor.Level > Level Then Exit For
        Next
        Assert.Equal(Level + 1, CInt(Actor.Level))
        ' The client's experience must equal the server's value for the same object.
        Assert.Equal(CLng(Game_Server.modVariables.ObjectList(Actor.PlayerID).Exp), Actor.Exp)
    End Sub

    <Fact>
    Public Sub CastReachesThoseNearAsTheActorsOwn()
        PlaceActor(25, 20)
        Using Watcher As Client = Other("Watcher1", 25, 22)
            CursorX = 400
            CursorY = 100
            ' The actor's earlier actions count as played.
            Array.Clear(Actor.StackExist, 0, Actor.StackExist.Length)
            Actor.StackItems = 0
            Packets.SendCast(1)
            ' The watcher two cells away receives 161, with the caster's id in Recog.
            Assert.Equal(CLng(Actor.PlayerID), Watcher.Expect(161).Recog)
            ' The cast is already queued at slot 0 of the actor's own stack when SendCast returns,
            ' with no wait.
            Assert.True(Actor.StackExist(0))
            Assert.Equal(PlayerActionType.Cast, Actor.StackActionType(0))
        End Using
    End Sub

    <Fact>
    Public Sub ChatLinesReachTheChatBoxAndAreDrawn()
        Packets.SendChat("hello all")
        WaitFor(Function() ChatText.Contains(Actor.Name & ": hello all"))
        ' The index of the first chat line equal to the sent text.
        Dim Line As Integer = Array.IndexOf(ChatText, Actor.Name & ": hello all")
        ' The chat panel is on the game screen, and the extended box draws the last seven lines
        ' from 100 pixels above it.
        Assert.True(Shows(3))
        Assert.InRange(Line, ChatPointer - 7, ChatPointer - 1)
        ' The box top, 100 pixels above the panel, must lie between 0 and 650.
        Assert.InRange(GUI(3).Y - 100, 0, 650)
    End Sub

    <Fact>
    Public Sub NpcDialogOpensAndCloses()
        PlaceActor(12, 13)
        Packets.SendClickNpc(9000)
        WaitFor(Function() GUI(8).Visible)
        Assert.StartsWith("Hello " & Actor.Name & ".", NPCChatText)
        Assert.True(Shows(8))
        ' Its close box.
        Mouse(GUI(8).X + 360, GUI(8).Y + 270, True)
        Mouse(GUI(8).X + 360, GUI(8).Y + 270, False)
        ' Closing is checked at once, with no wait, because the close box acts in the client
        ' without a server reply.
        Assert.False(GUI(8).Visible)
        Packets.SendClickNpc(9000)
        WaitFor(Function() GUI(8).Visible)
        ' The body "@exit" goes straight through the socket with ident 155 and the NPC id 9000.
        ' The dialog closes when the server's answer comes back.
        Socket.SendData(EDCode.MakeOutPacket(EDCode.MakeHeader(155, 9000), EDCode.EncodeString("@exit")))
        WaitFor(Function() Not GUI(8).Visible)
        Assert.False(GUI(8).Visible)
    End Sub

    <Fact>
    Public Sub ItemsComeWithTheServersStatsAndGoToTheFloorAndBack()
        PlaceActor(30, 30)
        Dim Potion As Long = Give("HPotion")
        ' The bag cell's stats are those the server sent for the item.
        Dim Cell As clsPlayer.ItemType = Actor.InventoryItem.Cast(Of clsPlayer.ItemType).First(Function(Item) Item.Exist And Item.ServerIndex = Potion)
        Assert.Equal(1, Cell.Weight)
        Assert.Equal(20, Cell.HP)
        Assert.Equal(1, Cell.Durability)
        Assert.Equal(1, Cell.DurabilityMax)
        Packets.SendDropItem(Potion)
        ' AndAlso checks that the floor list is non-empty before the potion's floor slot is looked
        ' up by its id.
        WaitFor(Function() TotalFloorItems > 0 AndAlso FloorItem(FloorItemGameIndex(CInt(Potion))).Exist)
        Dim Dropped As Game_Server.clsPlayerItem = Game_Server.modVariables.PlayerItemList(Potion)
        ' The actor is moved onto the cell the server records for the dropped item, so the pickup
        ' is in reach.
        PlaceActor(Dropped.X, Dropped.Y)
        Packets.SendPickupItem(Potion)
        WaitFor(Function() Not FloorItem(FloorItemGameIndex(CInt(Potion))).Exist)
        WaitFor(Function() Actor.InventoryItem.Cast(Of clsPlayer.ItemType).Any(Function(Item) Item.Exist And Item.ServerIndex = Potion))
        Assert.Contains(Actor.InventoryItem.Cast(Of clsPlayer.ItemType), Function(Item) Item.Exist And Item.ServerIndex = Potion)
    End Sub

    <Fact>
    Public Sub WearingAndTakingOffMoveTheItemBetweenBagAndBody()
        Dim Sword As Long = Give("WoodenSword")
        ' FindInBag writes straight into HoldingItemX and HoldingItemY, the held-item state the
        ' put-on packet works with.
        FindInBag(Sword, HoldingItemX, HoldingItemY)
        ' As a drag from the bag onto the weapon slot leaves them.
        HoldingItem = True
        NewSlotIndex = 12
        Packets.SendPutOnItem(Sword, 12)
        WaitFor(Function() Actor.EquipItem(12).Exist And Actor.EquipItem(12).ServerIndex = Sword)
        Assert.Equal("WoodenSword", Actor.EquipItem(12).Name)
        HoldingItem = True
        ' For taking off, the held-item state names slot 12 as the source and the sword's old bag
        ' cell as the destination. The assert below checks the sword lands in that cell.
        HoldingItemIndex = 12
        NewSlotX = HoldingItemX
        NewSlotY = HoldingItemY
        Packets.SendTakeOffItem(Sword)
        WaitFor(Function() Not (Actor.EquipItem(12).Exist And Actor.EquipItem(12).ServerIndex = Sword))
        Assert.Equal(Sword, CLng(Actor.InventoryItem(HoldingItemX, HoldingItemY).ServerIndex))
    End Sub
End Class

Public Class WindowTests
    Public Sub New()
        InWorld.Enter()
    End Sub

    <Fact>
    Public Sub BagAndCharacterWindowsWearAnItemFromTheBag()
        Dim Sword As Long = Give("WoodenSword")
        Dim CellX, CellY As Integer
        FindInBag(Sword, CellX, CellY)
        ' No item is held before the bag is pressed.
        HoldingItem = False
        MirInput.UseKey(New KeyEventArgs(Keys.F9))
        MirInput.UseKey(New KeyEventArgs(Keys.F10))
        ' F9 and F10 showed panels 11 and 10. Pressing the same keys again below hides both.
        Assert.True(Shows(11))
        Assert.True(Shows(10))
        ' Over the bag it comes on top; the sword's cell is pressed and the sword picked up.
        Mouse(GUI(11).X, GUI(11).Y, False)
        Assert.Equal(11, GUIOnTop)
        ' The point is the centre of the sword's cell: a 19-pixel left margin, 38-pixel cells,
        ' then half a cell. Cell 2, 1 gives X + 114 and Y + 128.
        Mouse(GUI(11).X + 19 + CellX * 38 + 19, GUI(11).Y + 71 + CellY * 38 + 19, True)
        Dim Window As New FrmDirectX
        ' The private click handler is reached through reflection on a new FrmDirectX, with a left
        ' click at 0, 0. That click is what picks the sword up, as HoldingItem then shows.
        Window.GetType().GetMethod("FrmDirectX_MouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Window, New Object() {Window, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
        Assert.True(HoldingItem)
        ' Then over the character window, and pressed on its weapon slot.
        Mouse(GUI(10).X, GUI(10).Y, False)
        Assert.Equal(10, GUIOnTop)
        Mouse(GUI(10).X + 60, GUI(10).Y + 110, True)
        Mouse(GUI(10).X + 60, GUI(10).Y + 110, False)
        WaitFor(Function() Actor.EquipItem(12).Exist And Actor.EquipItem(12).ServerIndex = Sword)
        ' The server's own equipment slot 12 holds the sword, not just the client's copy.
        Assert.Equal(Sword, CLng(ServerActor().Equipment(12).ItemID))
        MirInput.UseKey(New KeyEventArgs(Keys.F9))
        MirInput.UseKey(New KeyEventArgs(Keys.F10))
        Assert.False(GUI(11).Visible Or GUI(10).Visible)
        HoldingItem = True
        HoldingItemIndex = 12
        NewSlotX = CellX
        NewSlotY = CellY
        ' The sword goes back to its bag cell, leaving weapon slot 12 empty for the tests that
        ' follow.
        Packets.SendTakeOffItem(Sword)
        WaitFor(Function() Not Actor.EquipItem(12).Exist)
    End Sub

    <Fact>
    Public Sub OwnDeathKeepsTheActorsCell()
        PlaceActor(13, 17)
        ' With the stack emptied, the death action must land in slot 0.
        Array.Clear(Actor.StackExist, 0, Actor.StackExist.Length)
        Actor.StackItems = 0
        ' A packet with ident 138 for the actor's own id is fed straight to ProcessPacket2, with
        ' no socket involved.
        ProcessPacket2(EDCode.MakeOutPacket(EDCode.MakeHeader(138, Actor.PlayerID, 1), EDCode.EncodeString("")))
        Assert.Equal(PlayerActionType.Die, Actor.StackActionType(0))
        ' The death is queued at the cell where PlaceActor put the actor.
        Assert.Equal(13S, Actor.StackCordX(0))
        Assert.Equal(17S, Actor.StackCordY(0))
        ' The stack is emptied again, so the death is not played afterwards.
        Array.Clear(Actor.StackExist, 0, Actor.StackExist.Length)
        Actor.StackItems = 0
    End Sub
End Class

' The rules the in-world jobs rest on, through the client's own handlers.
Public Class ClientRuleTests
    Public Sub New()
        ' Only the hosts are started; these tests call the client's handlers directly.
        ClientHost.Start()
    End Sub

    <Fact>
    Public Sub RemovedMonsterTakesItsLightAlong()
        AddMob(47000, 1000, 3, 3, 0, "Glow", 0, 0, False, False, 5, 5, False, "", 1)
        Dim Slot As Integer = MobGameIndex(47000)
        Dim Light As Integer = Mob(Slot).LightIndex
        ' Adding the mob took a light slot whose owner is the mob's id, 47000.
        Assert.True(LightExist(Light))
        Assert.Equal(47000, LightIndex(Light))
        RemoveMob(47000)
        Assert.False(LightExist(Light))
    End Sub

    <Fact>
    Public Sub NewMapForgetsTheOldMapsUnitsAndLights()
        AddNPC(9500, 1, 4, 4, 0, "Old")
        Dim Light As Integer = NPC(NPCGameIndex(9500)).LightIndex
        ' A packet with ident 131 for the actor, with 10, 10 and body "0/Village", is handled as a
        ' new map.
        ProcessPacket2(EDCode.MakeOutPacket(EDCode.MakeHeader(131, Actor.PlayerID, 10, 10, 0), EDCode.EncodeString("0/Village")))
        Assert.False(NPC(NPCGameIndex(9500)).Exist)
        Assert.False(LightExist(Light))
        ' TotalNPC of 0 shows every NPC was dropped, not only the one added here.
        Assert.Equal(0, TotalNPC)
        Assert.True(StackLoadMap)
    End Sub

    <Fact>
    Public Sub SecondCharacterSlotFollowsTheSecondCharacter()
        Dim Kept As clsPlayer.strctSelCharacter = Actor.Character1
        Actor.Character1.Name = "First"
        Actor.Character2.Name = ""
        CharNewShow2 = True
        ' With no name in the second character slot, UpdateNewChar clears CharNewShow2.
        UpdateNewChar(0, 0, 0, True)
        Assert.False(CharNewShow2)
        ' Character1 is put back from Kept, for tests that read the character slots.
        Actor.Character1 = Kept
    End Sub
End Class
