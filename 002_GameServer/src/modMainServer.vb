Imports System.Threading
Imports Game_Server.modSocket
Imports Game_Server.modVariables
Imports Game_Server.modExtraFunctions
Imports System.Drawing
Imports System.Text
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.SqlClient
Imports Game_Server.modNpc
Imports System.IO

''' <summary>
''' Runs the game server around two listening sockets: a game socket whose data is split into
''' packets and dispatched by header to handlers, and a status socket that answers each connection
''' with the user count. StartServer must run first, because it opens SQL, fills the world tables
''' and starts the monster thread before the game port listens. Every packet handler, the disconnect
''' handler and the once-a-second monster pass hold the ObjectList lock, so world state changes one
''' step at a time. A connection logs in through NewConnection, then ProcessGoGame enters its player
''' into ObjectList, PlayerList and a map cell, after which moves, hits and item actions update that
''' player and tell nearby players. On disconnect the player's data and items are written back to
''' the database.
''' </summary>
Module modMainServer
    ''' <summary>
    ''' Game connections. Their accept, data, disconnect and error events reach the handlers below
    ''' through Handles clauses, and Lst keeps each connection's IP, login and character under
    ''' State.Index.
    ''' </summary>
    Public WithEvents Socket As New WinsockServer
    ''' <summary>
    ''' Second listener, opened on port 25000 in StartServer. Each connection to it is sent the user
    ''' count and then closed.
    ''' </summary>
    Public WithEvents StatusSocket As New WinsockServer
    ''' <summary>
    ''' Runs MonsterProcess. StartServer marks it as a background thread so it does not keep the
    ''' process alive on exit.
    ''' </summary>
    Dim MonsterThread As New Thread(AddressOf MonsterProcess)
    ''' <summary>
    ''' Received text that does not yet end with the packet separator, character code 30.
    ''' onDataArrival prepends it to the next chunk, so a packet split across reads is joined again.
    ''' </summary>
    Dim LastPacket As String = ""
    ''' <summary>
    ''' Order matters here. The log stream opens before the first Log call, and SQL connects before
    ''' the loaders run. Every table is filled and the monster thread is started before the game
    ''' socket listens, so no packet reaches empty tables. A failed listen is only logged, and
    ''' startup still finishes.
    ''' </summary>
    Public Sub StartServer()
        ' Append mode keeps the lines of earlier runs in the same file.
        If Config.EnableLogging = True Then
            LogStream = New FileStream(Config.LogDir & LogFile & ".txt", FileMode.Append)
        End If

        Log(":Game Server started", "", 1)

        AddLog("SQL", "Connecting to SQL...")
        ConnectSQL()

        LoadItemID()

        AddLog("Server", "Loading Exp Data...")
        LoadExp()
        AddLog("Server", "Exp Data Loaded.")


        AddLog("Server", "Loading Maps...")
        FillMapList()
        GetDoors()
        AddLog("Server", "Maps Loaded.")


        AddLog("Server", "Loading Npcs...")
        LoadNpcs()
        AddLog("Server", "Npcs Loaded.")

        AddLog("Server", "Loading Items...")
        LoadItemStatList()
        AddLog("Server", "Items Loaded.")

        AddLog("Server", "Loading Monsters...")
        LoadMonsterStats()
        LoadSpawnTable()
        AddLog("Server", "Monsters Loaded.")

        AddLog("Server", "Loading Players Items...")
        LoadPlayerItems()
        AddLog("Server", "Players Items Loaded.")

        AddLog("Server", "Loading GameMaster List...")
        LoadGameMasterList()
        AddLog("Server", "GameMaster List Loaded.")

        AddLog("Server", "Loading Notice...")
        LoadNotice()
        AddLog("Server", "Notice Loaded.")

        AddLog("Server", "Starting Monsters AI...")
        MonsterThread.IsBackground = True
        MonsterThread.Start()
        AddLog("Server", "Monster AI Started.")

        ' The game port's result decides which log line follows. The status port's result is not
        ' kept.
        Dim Listening As Boolean = Socket.Listen(Config.GamePort)
        StatusSocket.Listen(25000)
        If Listening Then AddLog("Socket", "Listening on Port: " & Config.GamePort) Else AddLog("Socket", "Unable to listen on Port: " & Config.GamePort)

        AddLog("::::Game Server started::::", "")
    End Sub

    ''' <summary>
    ''' Turns one read into whole packets. ReDim sets an upper bound, not a length, so the buffer
    ''' keeps GetByteCount + 1 elements, which are read as ASCII. Text waits in LastPacket until a
    ''' chunk ends with code 30. The joined text is then split on that code, and each non-empty
    ''' piece is handled. Example: a read "A{30}B" is kept whole. The next read "C{30}" gives
    ''' "A{30}BC{30}", which splits into "A", "BC" and a trailing empty piece that is skipped.
    ''' </summary>
    Private Sub Socket_onDataArrival(ByVal sData() As Byte, ByVal State As State) Handles Socket.onDataArrival
        Dim ByteCount As Integer = GetByteCount(sData)
        Dim UpperBound As Integer

        ReDim Preserve sData(ByteCount)
        Dim szData As String
        szData = Encoding.ASCII.GetString(sData)

        Dim Packets() As String
        Dim X As Integer

        ' The saved tail is used and cleared here, so it joins exactly this chunk.
        If LastPacket <> "" Then
            szData = LastPacket & szData
            LastPacket = ""
        End If

        ' A chunk without the separator at its end is kept whole, even if it holds complete
        ' packets. Nothing in it is handled until a later chunk closes it.
        If Not Right(szData, 1) = Chr(30) Then
            LastPacket = szData
            Exit Sub
        End If

        szData = LastPacket & szData

        ' The text ends with the separator, so Split leaves an empty last element, which the check
        ' below skips.
        Packets = Split(szData, Chr(30))
        UpperBound = UBound(Packets)

        For X = LBound(Packets) To UpperBound
            szData = Packets(X)
            If Not szData = "" Then
                ' The socket threads and the monster thread share the world's tables: one
                ' changes them at a time.
                SyncLock ObjectList
                    ProcessPacket(szData, State)
                End SyncLock
            End If

        Next X
    End Sub

    ''' <summary>
    ''' Until Lst holds a login for this connection, every packet body goes to NewConnection
    ''' whatever its header says. After a successful login, the header's wIdent picks the handler.
    ''' Idents without a Case are ignored, and so are the two-handed and pickaxe idents, whose Case
    ''' blocks are empty; VB Case blocks do not fall through.
    ''' </summary>
    Private Sub ProcessPacket(ByVal Packet As String, ByVal State As State)
        Dim Header As Header = DecodePacketHeader(Packet)
        Dim Body As String = DecodePacketBody(Packet)

        If Socket.Lst.GetLogin(State.Index) = "" Then

            NewConnection(Body, State)
        Else
            Select Case Header.wIdent
                Case GameMsg.CM_GOGAME
                    ProcessGoGame(State)
                Case GameMsg.CM_MOVE
                    ProcessMove(Header, State)
                Case GameMsg.CM_TURN
                    ProcessTurn(Header, State)
                Case GameMsg.CM_CHAT
                    ProcessChat(Body, State)
                Case GameMsg.CM_CLICKNPC
                    ProcessClickNpc(Header, State)
                Case GameMsg.CM_CLICKNPC_MENU
                    ProcessClickNpcMenu(Header, Body, State)
                Case GameMsg.CM_NORMAL_HIT
                    ProcessHit(Header, State)
                Case GameMsg.CM_TWOHANDED_HIT
                Case GameMsg.CM_PICKAXE_HIT
                Case GameMsg.CM_USEMAGIC
                    ProcessMagicAttack(Header, State)
                Case GameMsg.CM_WEAR_ITEM
                    ProcessWearItem(Header, State)
                Case GameMsg.CM_TAKEOFF_ITEM
                    ProcessTakeOffItem(Header, State)
                Case GameMsg.CM_DROP_ITEM
                    ProcessDropItem(Header, State)
                Case GameMsg.CM_PICKUP_ITEM
                    ProcessPickupItem(Header, State)
                Case GameMsg.CM_USE_ITEM
                    ProcessUseItem(Header, State)


            End Select
        End If
    End Sub


    ''' <summary>
    ''' Counts every accepted socket, logged in or not. onDisconnect subtracts one in both of its
    ''' branches, and the form's count is refreshed each time.
    ''' </summary>
    Private Sub Socket_onAccept(ByVal State As State) Handles Socket.onAccept
        AddLog("Socket", Socket.Lst.GetIP(State.Index) & " Connected.")
        Log("User Connected", "IP: " & Socket.Lst.GetIP(State.Index), 0)
        UserCount = UserCount + 1
        FrmMain.UpdateUserCount()
    End Sub

    ''' <summary>
    ''' Runs under the ObjectList lock, so packet handlers and the monster pass cannot see a
    ''' half-removed player. A connection that entered the game first tells its viewers it left;
    ''' ProcessPlayerDisappear reads the player from ObjectList, so it must run before that entry is
    ''' removed. Then data and items are saved, the map cell is cleared, and the player is dropped
    ''' from PlayerList, ObjectList and Lst. A connection that never entered the game is only logged
    ''' and removed from Lst.
    ''' </summary>
    Private Sub Socket_onDisconnect(ByVal State As State) Handles Socket.onDisconnect
        SyncLock ObjectList
            Dim Player As clsPlayer = ObjectList(State.Index)
            If Not Player Is Nothing Then
                ProcessPlayerDisappear(State.Index)
                SavePlayerData(Player)
                SavePlayerItems(Player)

                Dim CurrentMap As Map = Maps(Player.Map)

                ' A cell has ten layers, keyed "X/Y/layer". Only the layers whose value is this
                ' player's StateId are removed, so other objects on the same cell stay.
                Dim Tmp As Integer = 0
                For X As Integer = 0 To 9
                    If CurrentMap.ObjectList.Contains(Player.X & "/" & Player.Y & "/" & Tmp) Then
                        If CurrentMap.ObjectList(Player.X & "/" & Player.Y & "/" & Tmp) = Player.StateId Then
                            CurrentMap.ObjectList.Remove(Player.X & "/" & Player.Y & "/" & Tmp)
                        End If
                    End If
                    Tmp = Tmp + 1
                Next

                AddLog("User Disconnected", Player.Name & " has left the server.")
                ' Lst.GetIP is read before Lst.Remove at the end, so these log lines still have
                ' the address.
                AddLog("Socket", Socket.Lst.GetIP(State.Index) & " Disconnected.")
                Log("User Disconnected", "Character: " & Player.Name & " IP: " & Socket.Lst.GetIP(State.Index), 0)
                UserCount = UserCount - 1
                FrmMain.UpdateUserCount()
                PlayerList.Remove(Player.Name)
                FrmMain.ListPlayer(Player.Name, False)
                ObjectList.Remove(State.Index)
                Socket.Lst.Remove(State.Index)
            Else
                AddLog("Socket", Socket.Lst.GetIP(State.Index) & " Disconnected.")
                Log("User Disconnected", "IP: " & Socket.Lst.GetIP(State.Index), 0)
                UserCount = UserCount - 1
                FrmMain.UpdateUserCount()
                Socket.Lst.Remove(State.Index)
            End If
        End SyncLock
    End Sub

    Private Sub Socket_onError(ByVal err As String, ByVal State As State) Handles Socket.onError
        If State Is Nothing Then
        Else
        End If
    End Sub

    ''' <summary>
    ''' Each status connection is sent the current UserCount and then disconnected at once.
    ''' </summary>
    Private Sub StatusSocket_onAccept(ByVal State As State) Handles StatusSocket.onAccept
        AddLog("Status Socket", StatusSocket.Lst.GetIP(State.Index) & " recieved the user count.")
        StatusSocket.SendData(UserCount, State.Index)
        StatusSocket.DisconnectUser(State.Index)
    End Sub

    ''' <summary>
    ''' The login body is five "/"-separated tokens: account id, character name, certification,
    ''' client version and plain password. The password goes through GenerateHash before CheckLogin
    ''' compares it, so stored passwords must be hashed the same way. Checks run in order: login,
    ''' client version, certification, then whether the character belongs to the account. The first
    ''' failure logs a reason and sends SendNoticeFail, and the login stays empty, so the next
    ''' packet comes back here. On success the notice is sent and the login and character are
    ''' recorded in Lst, which switches ProcessPacket to header dispatch.
    ''' </summary>
    Public Sub NewConnection(ByVal Body As String, ByVal State As State)
        Dim Id As String = GetTok(Body, 0, "/")
        Dim CharNick As String = GetTok(Body, 1, "/")
        Dim Cert As String = GetTok(Body, 2, "/")
        Dim ClientVersion As String = GetTok(Body, 3, "/")
        Dim Password As String = GetTok(Body, 4, "/")

        Password = GenerateHash(Password)

        If CheckLogin(Id, Password) Then

            ' The version text is trimmed and compared as a number, so "1.50" and "1.5" both match
            ' a configured 1.5.
            If CDbl(Trim(ClientVersion)) = Config.ClientVersion Then

                If CheckCert(Id, Cert) Then

                    If CharExistOnAcc(Id, CharNick) Then

                        Packets.SendNotice(Notice, State.Index)
                        Socket.Lst.SetLogin(State.Index, Id)
                        Socket.Lst.SetCharacter(State.Index, CharNick)
                        AddLog("User Connected", CharNick & " has connected to the server.")
                    Else
                        AddLog("Error", Id & " tried to login onto " & CharNick & " from a different account.")
                        Packets.SendNoticeFail(State.Index)
                    End If
                Else
                    AddLog("Error", Id & " tried to login with wrong certification.")
                    Packets.SendNoticeFail(State.Index)
                End If
            Else
                AddLog("Incorrect Client", Id & " tried to login with wrong client.")
                Packets.SendNoticeFail(State.Index)
            End If
        Else
            AddLog("Error", Id & " tried to join the server with wrong Username or Password")
            Packets.SendNoticeFail(State.Index)
        End If
    End Sub

    ''' <summary>
    ''' Enters the logged-in character into the world once. A name already in PlayerList ends the
    ''' call. Otherwise the player is loaded and registered in ObjectList by connection index, and
    ''' in PlayerList by name with that index as the value. It is then placed on the first free
    ''' layer of its cell. The client is sent its map, status, bag, equipment, stats, three chat
    ''' lines and the go-game packet. Last, ProcessMyAppears reads the player back from ObjectList
    ''' and introduces it to its neighbours.
    ''' </summary>
    Public Sub ProcessGoGame(ByVal State As State)
        Dim CharNick As String = Socket.Lst.GetCharacter(State.Index)

        ' A Hashtable lookup of a missing key yields Nothing. So this test and the Contains test
        ' below both stop a name that is already playing.
        If Not PlayerList(CharNick) Is Nothing Then
            Exit Sub
        End If

        If PlayerList.Contains(CharNick) = True Then
            Exit Sub
        End If


        Dim Player As New clsPlayer

        Player.LoadPlayer(CharNick)

        Player.StateId = State.Index
        If ObjectList.Contains(State.Index) = False Then
            ObjectList.Add(State.Index, Player)
            PlayerList.Add(CharNick, State.Index)
            FrmMain.ListPlayer(CharNick, True)
        End If

        Dim CurrentMap As Map = Maps(Player.Map)

        Dim Tmp As Integer = 0
        Dim Looper As Boolean = False
        ' Layers are tried from 0 upward, and the player takes the first free one. Example: with
        ' layers 0 and 1 used, the player goes to "X/Y/2". If all ten layers are taken, the player
        ' is placed on none.
        Do While Tmp < 10 And Looper = False
            If CurrentMap.ObjectList.Contains(Player.X & "/" & Player.Y & "/" & Tmp) = False Then
                ' The stored value is the connection index from PlayerList, the same number as
                ' Player.StateId, which onDisconnect and ProcessMove match on.
                CurrentMap.ObjectList.Add(Player.X & "/" & Player.Y & "/" & Tmp, PlayerList(CharNick))
                Looper = True
            End If

            Tmp = Tmp + 1
        Loop

        Packets.SendNewMap(Player.StateId, Player.X, Player.Y, CurrentMap.LightMode, CurrentMap.MapFilename, CurrentMap.MapName)
        Packets.SendCharStatus(Player.StateId, Player.Light, Player.Reved, Player.Name, Player.NameColour, Player.IsDead, Player.Gender)
        Packets.SendBagItems(Player)
        Packets.SendEquipment(Player)

        Packets.SendPlayerStats(Player.StateId, Player.Gold, Player.Job, GetPlayerStats(Player))
        Packets.SendChatMessage(Player.StateId, 3, Player.GetAttackMode(), Player.StateId)
        Packets.SendChatMessage(Player.StateId, 3, "To change do: CTRL-H", Player.StateId)
        Packets.SendChatMessage(Player.StateId, 3, WelcomeMessage, Player.StateId)
        Packets.SendGoGame(Player.StateId, ToByte(Player.AllowGroup), ToByte(Player.AllowGroupRecall), Player.AttackMode, Player.Dir)
        ProcessMyAppears(State)
    End Sub

    ''' <summary>
    ''' Brings the player's view in line with what GetLocalObjects finds within range 15, 15 of its
    ''' cell. When that set differs from Player.LocalObjects, each object the player does not yet
    ''' know is announced to it. A nearby player that does not yet list this one also adds it and is
    ''' sent its appearance. The new set then replaces LocalObjects. Dropped items in range get the
    ''' same treatment against LocalDropItems, and nothing is sent when both sets already match.
    ''' </summary>
    Public Sub ProcessMyAppears(ByVal State As State)
        Dim Player As clsPlayer = ObjectList(State.Index)
        Dim PlayerInMap As New clsPlayer
        Dim Containers As Hashtable
        Dim Containers2 As Hashtable
        Dim Containers3 As Hashtable

        Containers2 = New Hashtable

        ' Entries are read by integer keys 0 to Count-1. A key that is not present reads as
        ' Nothing and is skipped, as in every such loop in this module.
        Containers3 = GetLocalObjects(Player.X, Player.Y, Player.Map, 15, 15, Player.StateId)

        If CheckTablesMatch(Containers3, Player.LocalObjects) = False Then 'Check if it needs updating

            If Containers3.Count <> 0 Then
                For A As Integer = 0 To Containers3.Count - 1
                    If Not Containers3(A) Is Nothing Then
                        Dim StateID As Integer = Containers3(A)
                        ' Containers2 holds the ids already handled in this loop, so an id listed
                        ' twice is announced once. It is cleared before each of the following
                        ' loops.
                        If Player.LocalObjects.ContainsValue(StateID) = False And Containers2.Contains(StateID) = False Then
                            PlayerInMap = ObjectList(StateID)
                            ' The neighbour is told about this player only if it does not list it
                            ' yet, while this player is told about the neighbour every time.
                            If PlayerInMap.LocalObjects.ContainsValue(Player.StateId) = False Then
                                AddLocalObject(PlayerInMap.LocalObjects, Player.StateId)
                                Packets.SendAppears(PlayerInMap.StateId, Player.StateId, AppearOptions.PlayerAppears, GetPlayerBuffer(Player))
                                Packets.SendPlayerLookChanged(PlayerInMap.StateId, Player.StateId, GetPlayerLooks(Player))
                            End If

                            Packets.SendAppears(Player.StateId, PlayerInMap.StateId, AppearOptions.PlayerAppears, GetPlayerBuffer(PlayerInMap))
                            Packets.SendPlayerLookChanged(Player.StateId, PlayerInMap.StateId, GetPlayerLooks(PlayerInMap))

                            Containers2.Add(PlayerInMap.StateId, "")
                        End If
                    End If
                Next A
            End If
            Containers2.Clear()

            'Add Monsters


            Dim Monster As New clsMonster
            For A As Long = 0 To Containers3.Count - 1
                If Not Containers3(A) Is Nothing Then
                    Dim StateID As Long = Containers3(A)
                    If Player.LocalObjects.ContainsValue(StateID) = False And Containers2.Contains(StateID) = False Then
                        Monster = ObjectList(StateID)


                        Packets.SendAppears(State.Index, StateID, AppearOptions.MonsterAppears, GetMonsterBuffer(Monster))


                        Containers2.Add(StateID, "")
                    End If
                End If
            Next A
            Containers2.Clear()


            Dim Npc As New clsNpc
            For A As Short = 0 To Containers3.Count - 1
                If Not Containers3(A) Is Nothing Then
                    Dim StateID As Short = Containers3(A)
                    If Player.LocalObjects.ContainsValue(StateID) = False And Containers2.Contains(StateID) = False Then
                        Npc = ObjectList(StateID)


                        Packets.SendAppears(State.Index, StateID, AppearOptions.NPCAppears, GetNpcBuffer(Npc))

                        Containers2.Add(StateID, "")
                    End If
                End If
            Next A

            ' LocalObjects is replaced only after the loops, so their ContainsValue checks still
            ' test the old set.
            Player.LocalObjects = Containers3
        End If
        Containers2.Clear()

        Containers = GetLocalDropItems(Player.X, Player.Y, Player.Map, 15, 15)

        If CheckTablesMatch(Containers, Player.LocalDropItems) = False Then 'Check if it needs updating

            For A As Long = 0 To Containers.Count - 1
                If Not Containers(A) Is Nothing Then
                    Dim StateID As Long = Containers(A)
                    If Player.LocalDropItems.Contains(StateID) = False And Containers2.Contains(StateID) = False Then
                        ' PlayerItemList holds each dropped item by its id. ItemIndex picks the
                        ' shared stats in ItemStatList, which supply the look and name sent to the
                        ' client.
                        Dim ItemInMap As clsPlayerItem = PlayerItemList(StateID)
                        Dim Item As clsItem = ItemStatList(ItemInMap.ItemIndex)
                        Packets.SendItemDropped(Player.StateId, ItemInMap.ItemID, ItemInMap.X, ItemInMap.Y, Item.Looks, Item.Name)

                        Containers2.Add(ItemInMap.ItemID, "")
                    End If
                End If
            Next A

            Player.LocalDropItems = Containers


        End If
    End Sub

    ''' <summary>
    ''' Removes a departing player from each viewer's LocalObjects and sends that viewer a
    ''' disappear. Each handled key A is also removed from the player's own LocalObjects. The loop
    ''' bound is fixed when the loop starts, so these removals do not cut it short. The player is
    ''' read from ObjectList, so callers must run this before removing that entry.
    ''' </summary>
    Public Sub ProcessPlayerDisappear(ByVal Index As Integer)
        Dim Player As clsPlayer = ObjectList(Index)
        Dim PlayerInMap As clsPlayer
        Dim Containers As New Hashtable

        If Player.LocalObjects.Count = 0 Then Exit Sub

        For A As Integer = 0 To Player.LocalObjects.Count - 1
            If Not Player.LocalObjects(A) Is Nothing Then
                Dim StateID As Integer = Player.LocalObjects(A)
                If Containers.Contains(StateID) = False Then
                    PlayerInMap = ObjectList(StateID)
                    RemoveLocalObject(PlayerInMap.LocalObjects, Player.StateId)
                    Player.LocalObjects.Remove(A)

                    Packets.SendDisappear(StateID, Player.StateId, DisappearOptions.PlayerDisappears)
                    Containers.Add(StateID, "")
                End If
            End If
        Next A
    End Sub

    ''' <summary>
    ''' In the header, wSeries is the step count, wTag the direction, and nRecog and wParam the cell
    ''' the client claims to reach. The move fails when the player is dead or paralysed, when a step
    ''' count of 1 or 2 does not lead to the claimed cell, or when CanWalk refuses a cell on the
    ''' way. Each failure sends SendMoveFail with the server's position and direction. Example: at
    ''' (10,10), with a direction whose step is (0,-1), two steps must claim (10,8), and both (10,9)
    ''' and (10,8) must be walkable.
    ''' </summary>
    Public Sub ProcessMove(ByVal Header As Header, ByVal State As State)
        Dim dwSpeed As Byte = Header.wSeries
        Dim nDir As Byte = Header.wTag

        Dim Player As clsPlayer = ObjectList(PlayerList(Socket.Lst.GetCharacter(State.Index)))
        Dim MyMap As Map = Maps(Player.Map)

        Dim destination As Point
        Dim destination2 As Point

        If Player.IsDead Or Player.Poison = clsPlayer.Poisons.Paralysis Then
            Packets.SendMoveFail(State.Index, Player.X, Player.Y, Player.Dir)
            Exit Sub
        End If

        Dim dest As New Point
        dest.X = Header.nRecog
        dest.Y = Header.wParam

        Dim dStart2 As New Point
        dStart2.X = Player.X
        dStart2.Y = Player.Y

        ' Both candidate cells start from the server's position, not the client's. The player's
        ' position only ever advances to one of these two cells.
        destination = IsNextWalkDir(nDir, dStart2)
        destination2 = IsNextWalkDir(nDir, destination)

        If dwSpeed = 1 Then
            If Not dest.Equals(destination) Then
                Packets.SendMoveFail(State.Index, Player.X, Player.Y, Player.Dir)
                Exit Sub
            End If
        End If

        If dwSpeed = 2 Then
            If Not dest.Equals(destination2) Then
                Packets.SendMoveFail(State.Index, Player.X, Player.Y, Player.Dir)
                Exit Sub
            Else

            End If
        End If

        If Not CanWalk(destination, Player.Map) Then
            Packets.SendMoveFail(State.Index, Player.X, Player.Y, Player.Dir)
            Exit Sub
        End If

        If dwSpeed = 2 Then
            If Not CanWalk(destination2, Player.Map) Then
                Packets.SendMoveFail(State.Index, Player.X, Player.Y, Player.Dir)
                Exit Sub
            End If
        End If
        ' A door ("TargetMap/TargetX/TargetY") hands the player on to its target cell.
        If MyMap.Doors.Contains(destination.X & "/" & destination.Y) Then
            ' Door(0) is the target map, and Door(1) and Door(2) are its coordinates. PositionMove
            ' takes over, and the normal move below is skipped. The first step's cell is checked
            ' before the second, so a two-step move across a door stops at the door.
            Dim Door() As String = Split(MyMap.Doors(destination.X & "/" & destination.Y), "/")
            Player.PositionMove(CShort(Door(1)), CShort(Door(2)), Door(0))
            Exit Sub
        ElseIf dwSpeed = 2 Then
            If MyMap.Doors.Contains(destination2.X & "/" & destination2.Y) Then
                Dim Door() As String = Split(MyMap.Doors(destination2.X & "/" & destination2.Y), "/")
                Player.PositionMove(CShort(Door(1)), CShort(Door(2)), Door(0))
                Exit Sub
            End If
        End If

        Dim CanMove As Boolean = False
        Dim AlreadyDeleted As Boolean = False
        Dim StateID As Integer
        Dim X As Short
        Dim Y As Short
        X = destination.X
        Y = destination.Y
        If dwSpeed = 2 Then
            X = destination2.X
            Y = destination2.Y
        End If
        ' The player must already stand on a layer of its current cell. Otherwise nothing moves
        ' and nothing is sent.
        If MyMap.ObjectList.ContainsValue(Player.StateId) Then
            Dim AlreadySet As Boolean = False
            ' The loop first finds the layer that holds the player and removes that entry once. It
            ' then tries the same layer at the target, and each higher layer in turn if that one
            ' is taken. Example: a player on layer 1 whose target has layer 1 taken and layer 2
            ' free lands on target layer 2.
            For Tmp As Integer = 0 To 9
                If CanMove = False Then
                    If AlreadySet = False Then
                        ' The layer the player itself stands on, whichever it is.
                        If Not Equals(MyMap.ObjectList(Player.X & "/" & Player.Y & "/" & Tmp), Player.StateId) Then Continue For
                        StateID = Player.StateId
                        AlreadySet = True
                    End If

                    If StateID = Player.StateId Then
                        If AlreadyDeleted = False Then
                            MyMap.ObjectList.Remove(Player.X & "/" & Player.Y & "/" & Tmp)
                            AlreadyDeleted = True
                        End If
                        If Not MyMap.ObjectList.Contains(X & "/" & Y & "/" & Tmp) Then
                            Player.LastX = Player.X
                            Player.LastY = Player.Y
                            Player.Dir = nDir
                            Player.X = X
                            Player.Y = Y
                            MyMap.ObjectList.Add(Player.X & "/" & Player.Y & "/" & Tmp, Player.StateId)
                            CanMove = True
                            ' LastMove is stored in DateTime ticks, which are 100-nanosecond
                            ' units.
                            Player.LastMove = DateTime.Now.Ticks
                            Exit For
                        End If
                    End If
                End If
            Next Tmp
        End If

        ' After the move, every object in range except the player is sent SendMove with the new
        ' cell, direction and step count, whether or not its view changes.
        If CanMove = True Then
            Dim Containers As Hashtable
            Dim Containers2 As Hashtable
            Dim Containers3 As Hashtable

            Containers3 = GetLocalObjects(Player.X, Player.Y, Player.Map, 15, 15, Player.StateId)


            'Send move to my objects
            If Containers3.Count <> 0 Then
                For A As Integer = 0 To Containers3.Count - 1
                    If Not Containers3(A) Is Nothing Then
                        Dim Obj_StateId As Integer = Containers3(A)
                        If Not Obj_StateId = Player.StateId Then
                            Packets.SendMove(Obj_StateId, Player.StateId, AppearOptions.PlayerAppears, Player.X, Player.Y, Player.Dir, dwSpeed)
                        End If
                    End If
                Next A
            End If


            Containers2 = New Hashtable

            ' Views are rebuilt only when the set in range changed. New objects are announced as
            ' in ProcessMyAppears, and ids that were in LocalObjects but are now out of range get
            ' disappear packets.
            If CheckTablesMatch(Containers3, Player.LocalObjects) = False Then
                'Add Objects
                Dim PlayerInMap As New clsPlayer
                If Containers3.Count <> 0 Then
                    For A As Integer = 0 To Containers3.Count - 1
                        If Not Containers3(A) Is Nothing Then
                            Dim StateID2 As Integer = Containers3(A)
                            If Player.LocalObjects.ContainsValue(StateID2) = False And Containers2.Contains(StateID2) = False Then
                                PlayerInMap = ObjectList(StateID2)
                                If PlayerInMap.LocalObjects.ContainsValue(Player.StateId) = False Then
                                    AddLocalObject(PlayerInMap.LocalObjects, Player.StateId)
                                    Packets.SendAppears(PlayerInMap.StateId, Player.StateId, AppearOptions.PlayerAppears, GetPlayerBuffer(Player))
                                    Packets.SendPlayerLookChanged(PlayerInMap.StateId, Player.StateId, GetPlayerLooks(Player))
                                End If
                                Packets.SendAppears(Player.StateId, PlayerInMap.StateId, AppearOptions.PlayerAppears, GetPlayerBuffer(PlayerInMap))
                                Packets.SendPlayerLookChanged(Player.StateId, PlayerInMap.StateId, GetPlayerLooks(PlayerInMap))


                                Containers2.Add(PlayerInMap.StateId, "")
                            End If
                        End If
                    Next A
                End If
                Containers2.Clear()


                Dim Monster As New clsMonster
                For A As Long = 0 To Containers3.Count - 1
                    If Not Containers3(A) Is Nothing Then
                        Dim StateID2 As Long = Containers3(A)
                        If Player.LocalObjects.ContainsValue(StateID2) = False And Containers2.Contains(StateID2) = False Then
                            Monster = ObjectList(StateID2)
                            Packets.SendAppears(State.Index, StateID2, AppearOptions.MonsterAppears, GetMonsterBuffer(Monster))
                            Containers2.Add(StateID2, "")
                        End If
                    End If
                Next A
                Containers2.Clear()

                Dim Npc As New clsNpc
                For A As Short = 0 To Containers3.Count - 1
                    If Not Containers3(A) Is Nothing Then
                        Dim StateID2 As Short = Containers3(A)
                        If Player.LocalObjects.ContainsValue(StateID2) = False And Containers2.Contains(StateID2) = False Then
                            Npc = ObjectList(StateID2)
                            Packets.SendAppears(State.Index, StateID2, AppearOptions.NPCAppears, GetNpcBuffer(Npc))
                            Containers2.Add(StateID2, "")
                        End If
                    End If
                Next A
                Containers2.Clear()

                'Remove Players
                For A As Integer = 0 To Player.LocalObjects.Count - 1
                    If Not Player.LocalObjects(A) Is Nothing Then
                        Dim StateID2 As Integer = Player.LocalObjects(A)
                        ' A neighbour leaving the view that still lists this player drops it and
                        ' is told this player left. This player is told the neighbour left in
                        ' either case.
                        If Not ObjectList(StateID2) Is Nothing And Containers3.ContainsValue(StateID2) = False And Containers2.Contains(StateID2) = False And Not StateID2 = Player.StateId Then
                            PlayerInMap = ObjectList(StateID2)
                            If PlayerInMap.LocalObjects.ContainsValue(Player.StateId) = True Then
                                RemoveLocalObject(PlayerInMap.LocalObjects, Player.StateId)
                                Packets.SendDisappear(StateID2, Player.StateId, DisappearOptions.PlayerDisappears)
                            End If

                            Packets.SendDisappear(Player.StateId, StateID2, DisappearOptions.PlayerDisappears)
                            Containers2.Add(StateID2, "")
                        End If
                    End If
                Next A
                Containers2.Clear()

                'Remove Monsters
                For A As Long = 0 To Player.LocalObjects.Count - 1
                    If Not Player.LocalObjects(A) Is Nothing Then
                        Dim StateID2 As Long = Player.LocalObjects(A)
                        If Containers3.ContainsValue(StateID2) = False And Containers2.Contains(StateID2) = False Then
                            Packets.SendDisappear(State.Index, StateID2, DisappearOptions.MonsterDisappears)
                            Containers2.Add(StateID2, "")
                        End If
                    End If
                Next A
                Containers2.Clear()

                'Remove Npcs
                For A As Short = 0 To Player.LocalObjects.Count - 1
                    If Not Player.LocalObjects(A) Is Nothing Then
                        Dim StateID2 As Short = Player.LocalObjects(A)
                        If Containers3.ContainsValue(StateID2) = False And Containers2.Contains(StateID2) = False Then
                            Packets.SendDisappear(State.Index, StateID2, DisappearOptions.NPCDisappears)
                            Containers2.Add(StateID2, "")
                        End If
                    End If
                Next A
                ' The new set replaces LocalObjects only after all three removal loops have
                ' compared against the old one.
                Player.LocalObjects = Containers3
            End If
            Containers2.Clear()

            'Update Dropped Items
            Containers = GetLocalDropItems(Player.X, Player.Y, Player.Map, 15, 15)

            ' Drop items are updated the same way. Newly visible items are sent with
            ' SendItemDropped, and items in LocalDropItems that are no longer in range with
            ' SendRemoveDropItem. Then the new table replaces the old one.
            If CheckTablesMatch(Containers, Player.LocalDropItems) = False Then
                For A As Long = 0 To Containers.Count - 1
                    If Not Containers(A) Is Nothing Then
                        Dim StateID2 As Long = Containers(A)
                        If Player.LocalDropItems.Contains(StateID2) = False And Containers2.Contains(StateID2) = False Then
                            Dim ItemInMap As clsPlayerItem = PlayerItemList(StateID2)
                            Dim Item As clsItem = ItemStatList(ItemInMap.ItemIndex)
                            Packets.SendItemDropped(Player.StateId, ItemInMap.ItemID, ItemInMap.X, ItemInMap.Y, Item.Looks, Item.Name)

                            Containers2.Add(ItemInMap.ItemID, "")
                        End If
                    End If
                Next A
                Containers2.Clear()


                For A As Long = 0 To Player.LocalDropItems.Count - 1
                    If Not Player.LocalDropItems(A) Is Nothing Then
                        Dim StateID2 As Long = Player.LocalDropItems(A)
                        If Containers.Contains(StateID2) = False And Containers2.Contains(StateID2) = False Then
                            Packets.SendRemoveDropItem(State.Index, StateID2)
                            Containers2.Add(StateID2, "")
                        End If
                    End If
                Next A

                Player.LocalDropItems = Containers


            End If
        End If
    End Sub

    ''' <summary>
    ''' A turn is accepted only from a living player whose claimed cell (nRecog, wParam) matches the
    ''' server's position. Otherwise SendTurnFail sends the server's position and direction back.
    ''' The new direction from wTag goes to the player and, once each, to every player in range.
    ''' </summary>
    Public Sub ProcessTurn(ByVal Header As Header, ByVal State As State)
        Dim Player As clsPlayer = ObjectList(PlayerList(Socket.Lst.GetCharacter(State.Index)))
        Dim MyMap As Map = Maps(Player.Map)
        If Player.IsDead Then

            Packets.SendTurnFail(State.Index, Player.X, Player.Y, Player.Dir)
            Exit Sub
        End If

        If Not Player.X = Header.nRecog Or Not Player.Y = Header.wParam Then
            Packets.SendTurnFail(State.Index, Player.X, Player.Y, Player.Dir)
            Exit Sub
        End If
        Player.Dir = Header.wTag
        Packets.SendTurn(State.Index, Player.StateId, AppearOptions.PlayerAppears, Player.Dir)

        Dim Containers As Hashtable = GetLocalPlayers(Player.X, Player.Y, Player.Map, 15, 15)
        Dim Containers2 As Hashtable = New Hashtable
        Dim StateID As Integer
        For A As Integer = 0 To Containers.Count - 1
            StateID = Containers(A)
            If Not Containers2.ContainsKey(StateID) Then
                Dim Obj_Player As clsPlayer = ObjectList(StateID)
                Packets.SendTurn(Obj_Player.StateId, Player.StateId, AppearOptions.PlayerAppears, Player.Dir)
                Containers2.Add(StateID, "")
            End If
        Next A
    End Sub

    ''' <summary>
    ''' Only bodies of 1 to 255 characters are handled; others are dropped without a reply. "/who",
    ''' in any letter case, reports how many entries the form's player list holds. Any other "/name
    ''' text" whispers the text to that player. "@" passes the rest to DoGMCommand, "!" passes it to
    ''' DoShout, and anything else goes to DoChat.
    ''' </summary>
    Public Sub ProcessChat(ByVal Body As String, ByVal State As State)
        If Body.Length <= 0 Or Body.Length > 255 Then Exit Sub

        If Body.StartsWith("/") Then   'command
            If Body.ToLower = "/who" Then
                Packets.SendChatMessage(State.Index, 0, "Users On: " & FrmMain.lstPlayers.Items.Count & ".", State.Index)
            Else
                ' The name is the first space-delimited token without its slash, and the text
                ' after it keeps its leading space. Example: "/Bob hi" gives the name "Bob" and
                ' Substring(4) = " hi". Bob sees the sender's character, "=> " and " hi". The
                ' PlayerList lookup matches letter case.
                Dim PlayerName As String = GetTok(Body, 0, " ").Substring(1)
                If PlayerList.Contains(PlayerName) = False Then
                    Packets.SendChatMessage(-1, 5, PlayerName & " not found.", State.Index)
                Else
                    Dim StateID As Integer = PlayerList(PlayerName)
                    Packets.SendChatMessage(-1, 2, Socket.Lst.GetCharacter(State.Index) & "=> " & Body.Substring(PlayerName.Length + 1), StateID)
                End If
            End If
        ElseIf Body.StartsWith("@") Then 'gm command
            ' This branch reads the player by connection index directly, while the other branches
            ' go through PlayerList. After ProcessGoGame, both give the same object, because
            ' PlayerList stores that index.
            Dim Player As clsPlayer = ObjectList(State.Index)
            DoGMCommand(Player, Body.Substring(1))
        ElseIf Body.StartsWith("!") Then 'normal shout
            Dim Player As clsPlayer = ObjectList(PlayerList(Socket.Lst.GetCharacter(State.Index)))
            DoShout(Player, Body.Substring(1))
        Else 'normal chat
            Dim Player As clsPlayer = ObjectList(PlayerList(Socket.Lst.GetCharacter(State.Index)))
            DoChat(Player, Body)
        End If
    End Sub

    Public Sub ProcessClickNpc(ByVal Header As Header, ByVal State As State)
        Dim StateID As Short = Header.nRecog
        Dim Npc As modNpc.clsNpc
        If ObjectList.Contains(StateID) Then
            Npc = ObjectList(StateID)
            Npc.ProccessNpc(State.Index, "@main")
        End If
    End Sub

    Public Sub ProcessClickNpcMenu(ByVal Header As Header, ByVal Body As String, ByVal State As State)
        Dim StateID As Short = Header.nRecog
        Dim Npc As modNpc.clsNpc
        If ObjectList.Contains(StateID) Then
            Npc = ObjectList(StateID)
            Npc.ProccessNpc(State.Index, Body)
        End If
    End Sub

    ''' <summary>
    ''' Handles a melee swing. The player must be alive and not paralysed, and the client's position
    ''' (nRecog, wParam) must match the server's, else SendHitFail is sent. Otherwise SendHitOk goes
    ''' out at once. The swing animation reaches every other object in range whether or not anything
    ''' is struck. The target is the first occupied layer of the cell in front. Damage is worked
    ''' out, reduced by the target's AC and applied, and viewers are then sent struck or died.
    ''' </summary>
    Public Sub ProcessHit(ByVal Header As Header, ByVal State As State)
        Dim Player As clsPlayer = ObjectList(State.Index)
        Dim attackDMG As Short = 0
        Dim targetFound As Boolean = False
        Dim attackHit As Boolean
        Dim targetId As Object
        Dim targetRace As Races
        Dim MyMap As Map = Maps(Player.Map)
        Dim frontPoint As Point
        Dim X As Integer = 0
        Dim Monster As clsMonster
        Dim MonStats As clsMobStats
        If Player.IsDead Or Not Player.X = header.nRecog Or Not Player.Y = header.wParam Or Player.Poison = clsPlayer.Poisons.Paralysis Then
            Packets.SendHitFail(State.Index)
            Exit Sub
        End If

        Packets.SendHitOk(State.Index)

        Player.Dir = Header.wTag

        frontPoint = IsNextWalkDir(Player.Dir, New Point(Player.X, Player.Y))

        ' Layers 0 to 9 of the front cell are read in order, and the lowest occupied one becomes
        ' the target.
        Do While X < 10 And targetFound = False
            If MyMap.ObjectList(frontPoint.X & "/" & frontPoint.Y & "/" & X) IsNot Nothing Then
                targetId = MyMap.ObjectList(frontPoint.X & "/" & frontPoint.Y & "/" & X)
                targetFound = True
            End If
            X = X + 1
        Loop

        ' The id of the swinging player itself is filtered out in the loop below, so only other
        ' objects get the animation.
        Dim Containers As Hashtable = GetLocalObjects(Player.X, Player.Y, Player.Map, 15, 15, -1)
        Dim Containers2 As Hashtable = New Hashtable
        Dim StateID As Integer
        For A As Integer = 0 To Containers.Count - 1
            If Not Containers(A) Is Nothing Then
                StateID = Containers(A)
                If Not Containers2.Contains(StateID) And Not StateID = Player.StateId Then
                    Packets.SendHit(StateID, Player.StateId, AppearOptions.PlayerAppears, Player.Dir)
                    Containers2.Add(StateID, "")
                End If
            End If
        Next A
        Containers2.Clear()

        If Not targetFound Then Exit Sub
        attackHit = False

        Dim targetmonster As clsMonster
        Dim targetNpc As clsNpc
        Dim targetPlayer As clsPlayer

        ' The id found on the map may no longer be in ObjectList. The swing then ends with only
        ' the animation sent.
        If ObjectList(targetId) Is Nothing Then Exit Sub

        targetPlayer = New clsPlayer
        targetmonster = New clsMonster
        targetNpc = New clsNpc

        ' The kind of target is found by comparing exact runtime types against fresh instances.
        If ObjectList(targetId).GetType Is targetPlayer.GetType Then targetRace = Races.Player
        If ObjectList(targetId).GetType Is targetmonster.GetType Then targetRace = Races.Monster
        If ObjectList(targetId).GetType Is targetNpc.GetType Then targetRace = Races.Npc

        ' In a safe-zone map a player cannot hit another player, but monsters can still be hit.
        If MyMap.MapMode = modMap.MapModes.Safezone And targetRace = Races.Player Then Exit Sub

        Select Case targetRace
            Case Races.Player
                targetPlayer = ObjectList(targetId)
                ' A player-target swing lands when Accuracy exceeds a random draw between 0 and
                ' the target's Agility. Example: Accuracy 20 beats any draw against Agility 15,
                ' but beats Agility 40 only on low draws.
                attackDMG = GetDamage(Player.DC, Player.MaxDC, Player.Luck - Player.Curse)
                If Player.Accuracy > Rand(0, targetPlayer.Agility) Then attackHit = True
                ' The attack mode can cancel the hit. Peace, Guild and Editmode never harm a
                ' player. Group spares members of the attacker's group. RedBlue spares targets
                ' with PKPoint below 199. All spares no one.
                Select Case Player.AttackMode
                    Case clsPlayer.AttackModes.Peace
                        attackDMG = 0
                        attackHit = False
                    Case clsPlayer.AttackModes.Group
                        If Player.GroupMembers.Contains(targetId) Then
                            attackDMG = 0
                            attackHit = False

                        End If
                    Case clsPlayer.AttackModes.Guild
                        attackDMG = 0
                        attackHit = False
                    Case clsPlayer.AttackModes.RedBlue
                        If targetPlayer.PKPoint < 199 Then
                            attackDMG = 0
                            attackHit = False

                        End If
                    Case clsPlayer.AttackModes.All

                    Case clsPlayer.AttackModes.Editmode
                        attackDMG = 0
                        attackHit = False
                End Select
                If targetPlayer.IsDead Or targetPlayer.HP <= 0 Then
                    attackDMG = 0
                    attackHit = False
                End If
            Case Races.Monster
                Monster = ObjectList(targetId)
                MonStats = MonsterStatsList(Monster.Name)
                ' Against undead monsters, the player's Holy is added to the luck value given to
                ' GetDamage.
                If MonStats.Undead Then
                    attackDMG = GetDamage(Player.DC, Player.MaxDC, Player.Luck - Player.Curse + Player.Holy)
                Else
                    attackDMG = GetDamage(Player.DC, Player.MaxDC, Player.Luck - Player.Curse)
                End If


                If Player.Accuracy > Rand(0, MonStats.Agility) Then attackHit = True
                If Monster.HP <= 0 Then
                    attackDMG = 0
                    attackHit = False
                End If
            Case Races.Npc
                Exit Sub
        End Select

        ' From here a miss means no damage, and no damage means a miss. Then the target's AC is
        ' subtracted, with zero as the floor. Example: 12 damage against AC 5 leaves 7. Against AC
        ' 15 it leaves 0, and nothing further is sent.
        If Not attackHit Then
            attackDMG = 0
        End If
        If attackDMG = 0 Then attackHit = False
        If attackDMG > 0 Then attackDMG = Math.Max(0, attackDMG - GetAC(targetId))

        Dim HP As Integer
        Dim MaxHP As Integer
        Dim mp As Integer
        If attackDMG > 0 Then
            Select Case targetRace
                Case Races.Player
                    ' HP is clamped at zero, and Died runs once it reaches zero.
                    targetPlayer.HP = Math.Max(targetPlayer.HP - attackDMG, 0)
                    If targetPlayer.HP <= 0 Then
                        targetPlayer.Died()
                    End If
                    HP = targetPlayer.HP
                    MaxHP = targetPlayer.MaxHP
                    mp = targetPlayer.MP
                Case Races.Monster
                    Monster.HP = Math.Max(Monster.HP - attackDMG, 0)
                    If Monster.HP <= 0 Then
                        Monster.Died()
                    End If
                    HP = Monster.HP
                    MaxHP = MonStats.MaxHP
                    mp = Monster.MP
            End Select
        End If

        ' Each viewer in range is sent died if the blow killed the target, or struck with the
        ' target's small buffer otherwise.
        If attackHit And attackDMG > 0 Then
            For X = 0 To Containers.Count - 1
                If Not Containers(X) Is Nothing Then
                    Dim ObjPlayer As clsPlayer = ObjectList(Containers(X))
                    Select Case targetRace
                        Case Races.Monster
                            If Monster.IsDead Then
                                Packets.SendDied(ObjPlayer.StateId, targetId, targetRace)
                            Else
                                Packets.SendStruck(ObjPlayer.StateId, targetRace, GetSmallMonsterBuffer(Monster))
                            End If

                        Case Races.Player
                            If targetPlayer.IsDead Then
                                Packets.SendDied(ObjPlayer.StateId, targetPlayer.StateId, targetRace)
                            Else
                                Packets.SendStruck(ObjPlayer.StateId, targetRace, GetSmallPlayerBuffer(targetPlayer))
                            End If
                    End Select
                End If
            Next X
            ' The kill's drops and experience come once, whoever looks on.
            If targetRace = Races.Monster AndAlso Monster.IsDead Then
                Monster.DoDrops()
                Player.AddExp(Monster.Exp, Monster.MobId)
                ' The dead monster leaves ObjectList only after its drops and experience are
                ' handed out, still under the lock this handler holds.
                ObjectList.Remove(Monster.MobId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the caster the same way ProcessHit does, and also requires the point (X, Y) to lie
    ''' within range 15, 15 of the caster. The cast animation goes to objects in range of the caster
    ''' and of that point. Containers2 is shared by both loops, so an object in both ranges receives
    ''' it once, and the caster never does.
    ''' </summary>
    Public Sub ProcessMagicAttack(ByVal Header As Header, ByVal State As State)
        Dim Player As clsPlayer = ObjectList(State.Index)

        Dim attackHit As Boolean = False
        Dim frontPoint As Point
        Dim StateID As Integer
        Dim targetId As Object
        Dim MyMap As Map = Maps(Player.Map)
        Dim X As Short = Header.nRecog
        Dim Y As Short = Header.wParam
        Dim tmp As Integer = 0
        If Player.IsDead Or Not Player.X = header.nRecog Or Not Player.Y = header.wParam Or Player.Poison = clsPlayer.Poisons.Paralysis Then
            Packets.SendHitFail(State.Index)
            Exit Sub
        End If

        If Not CheckInRangeXY(Player.X, Player.Y, X, Y, 15, 15) Then
            Exit Sub
        End If


        Packets.SendHitOk(State.Index)

        Player.Dir = Header.wTag

        frontPoint = IsNextWalkDir(Player.Dir, New Point(Player.X, Player.Y))

        Do While tmp < 10 And attackHit = False
            If MyMap.ObjectList(frontPoint.X & "/" & frontPoint.Y & "/" & tmp) IsNot Nothing Then
                targetId = MyMap.ObjectList(frontPoint.X & "/" & frontPoint.Y & "/" & tmp)
                attackHit = True
            End If
            tmp = tmp + 1
        Loop

        Dim Containers As Hashtable = GetLocalObjects(Player.X, Player.Y, Player.Map, 15, 15, -1)
        Dim Containers2 As Hashtable = New Hashtable
        For A As Integer = 0 To Containers.Count - 1
            If Not Containers(A) Is Nothing Then
                StateID = Containers(A)
                If Not Containers2.Contains(StateID) And Not StateID = Player.StateId Then
                    Packets.SendHit(StateID, Player.StateId, AppearOptions.PlayerAppears, Player.Dir)
                    Containers2.Add(StateID, "")
                End If
            End If
        Next A

        Dim Containers3 As Hashtable = GetLocalObjects(X, Y, Player.Map, 15, 15, -1)
        For A As Integer = 0 To Containers3.Count - 1
            If Not Containers3(A) Is Nothing Then
                StateID = Containers3(A)
                If Not Containers2.Contains(StateID) And Not StateID = Player.StateId Then
                    Packets.SendHit(StateID, Player.StateId, AppearOptions.PlayerAppears, Player.Dir)
                    Containers2.Add(StateID, "")
                End If
            End If
        Next A
        Containers2.Clear()

        If Not attackHit Then Exit Sub
    End Sub

    ''' <summary>
    ''' nRecog names the item by its id in PlayerItemList, and wParam names the slot. PutOnItem
    ''' returns 0 when the item is worn, or an error code that SendWearItemFail passes to the
    ''' client. An unknown id fails with ErrorAssigning. On success the wearer gets fresh stats, and
    ''' each other player in range gets the new looks and the small stats buffer.
    ''' </summary>
    Public Sub ProcessWearItem(ByVal Header As Header, ByVal State As State)
        Dim Player As clsPlayer = ObjectList(State.Index)
        Dim ItemID As Long = Header.nRecog
        Dim Item As clsPlayerItem = PlayerItemList(ItemID)
        Dim ItemStatus As EquipType = Header.wParam
        Dim Assigned As Byte
        If Not Item Is Nothing Then
            Assigned = Player.PutOnItem(Item, ItemStatus)
            Select Case Assigned
                Case 0 'Worn
                    Packets.SendWearItemOK(State.Index, Item.ItemID)
                    Packets.SendPlayerStats(State.Index, Player.Gold, Player.Job, GetPlayerStats(Player))

                    Dim Containers As Hashtable = GetLocalObjects(Player.X, Player.Y, Player.Map, 15, 15, -1)
                    Dim Containers2 As Hashtable = New Hashtable
                    For A As Integer = 0 To Containers.Count - 1
                        If Containers(A) Is Nothing Then Continue For
                        Dim StateID As Integer = Containers(A)
                        Dim Buffer As clsPlayer = ObjectList(StateID)
                        ' Each viewer is sent the update once, skipping the wearer and ids with no
                        ' object.
                        If Not Containers2.Contains(StateID) And Not Buffer Is Nothing And Not StateID = Player.StateId Then
                            Packets.SendPlayerLookChanged(Buffer.StateId, Player.StateId, GetPlayerLooks(Player))
                            Packets.SendPlayerStatsChanged(Buffer.StateId, GetSmallPlayerBuffer(Player))
                            Containers2.Add(StateID, "")
                        End If
                    Next A
                Case Else
                    Packets.SendWearItemFail(State.Index, Assigned)
            End Select
        Else
            Packets.SendWearItemFail(State.Index, PutOnError.ErrorAssigning)
        End If
    End Sub

    ''' <summary>
    ''' Works like ProcessWearItem. TakeOffItem returns 0 on success, or an error code for
    ''' SendTakeOffItemFail. A success refreshes the player's stats and tells other players in
    ''' range.
    ''' </summary>
    Public Sub ProcessTakeOffItem(ByVal Header As Header, ByVal State As State)
        Dim Player As clsPlayer = ObjectList(State.Index)
        Dim Assigned As Byte
        Dim ItemID As Long = Header.nRecog
        Dim Item As clsPlayerItem = PlayerItemList(ItemID)
        If Not Item Is Nothing Then
            Assigned = Player.TakeOffItem(Item)

            Select Case Assigned
                Case 0 'TakeOff
                    Packets.SendTakeOffItemOK(State.Index, Item.ItemID)
                    Packets.SendPlayerStats(State.Index, Player.Gold, Player.Job, GetPlayerStats(Player))

                    Dim Containers As Hashtable = GetLocalObjects(Player.X, Player.Y, Player.Map, 15, 15, Player.StateId)
                    Dim Containers2 As Hashtable = New Hashtable
                    For A As Integer = 0 To Containers.Count - 1
                        If Containers(A) Is Nothing Then Continue For
                        Dim StateID As Integer = Containers(A)
                        Dim Buffer As clsPlayer = ObjectList(StateID)
                        If Not Containers2.Contains(StateID) And Not Buffer Is Nothing And Not StateID = Player.StateId Then
                            Packets.SendPlayerLookChanged(Buffer.StateId, Player.StateId, GetPlayerLooks(Player))
                            Packets.SendPlayerStatsChanged(Buffer.StateId, GetSmallPlayerBuffer(Player))
                            Containers2.Add(StateID, "")
                        End If
                    Next A
                Case Else
                    Packets.SendTakeOffItemFail(State.Index, Assigned)
            End Select
        Else
            Packets.SendTakeOffItemFail(State.Index, TakeOffError.ErrorAssigning)
        End If
    End Sub

    ''' <summary>
    ''' Only an existing player with a known item id reaches DropItem, which does the rest. Nothing
    ''' is sent back from here.
    ''' </summary>
    Public Sub ProcessDropItem(ByVal Header As Header, ByVal State As State)
        Dim Player As clsPlayer = ObjectList(State.Index)
        Dim ItemID As Long = Header.nRecog
        If Not Player Is Nothing And PlayerItemList.ContainsKey(ItemID) Then
            Player.DropItem(ItemID)
        End If
    End Sub

    ''' <summary>
    ''' The item must be known in PlayerItemList and listed among the map's Drops. PickupItem
    ''' returns 0 on success. The picker then gets the item buffer, and each other player in range
    ''' is told to remove the drop. That player also deletes the item from LocalDropItems, found
    ''' through GetKeyFromValue because that table holds item ids as values.
    ''' </summary>
    Public Sub ProcessPickupItem(ByVal Header As Header, ByVal State As State)
        Dim Player As clsPlayer = ObjectList(State.Index)
        Dim ItemID As Long = Header.nRecog
        Dim MyMap As Map = Maps(Player.Map)

        If Not Player Is Nothing And PlayerItemList.ContainsKey(ItemID) And MyMap.Drops.ContainsValue(ItemID) Then

            Dim ItemInMap As clsPlayerItem = PlayerItemList(ItemID)
            Dim Assigned As Integer = Player.PickupItem(ItemID)
            If Assigned = 0 Then
                Packets.SendPickupItem(State.Index, GetItemBuffer(ItemInMap), 1)
                Dim Containers As Hashtable = GetLocalPlayers(Player.X, Player.Y, Player.Map, 15, 15)
                Dim Containers2 As Hashtable = New Hashtable
                Dim PlayerInMap As clsPlayer = New clsPlayer
                For A As Integer = 0 To Containers.Count - 1
                    Dim StateID As Integer = Containers(A)
                    PlayerInMap = ObjectList(StateID)
                    If Not PlayerInMap Is Nothing And Not Containers2.Contains(StateID) And Not PlayerInMap.StateId = Player.StateId Then
                        Packets.SendRemoveDropItem(PlayerInMap.StateId, ItemID)
                        Dim Container As Object = GetKeyFromValue(PlayerInMap.LocalDropItems, ItemID)
                        If Container IsNot Nothing Then PlayerInMap.LocalDropItems.Remove(Container)
                        Containers2.Add(StateID, StateID)
                    End If
                Next A

            End If
        End If
    End Sub

    ''' <summary>
    ''' UseItem's result becomes SendUseItemOK or SendUseItemFail. A connection without a player
    ''' always gets the failure.
    ''' </summary>
    Public Sub ProcessUseItem(ByVal Header As Header, ByVal State As State)
        Dim ItemID As Long = Header.nRecog
        Dim Player As clsPlayer = ObjectList(State.Index)
        Dim ItemUsed As Boolean = False
        If Not Player Is Nothing Then
            ItemUsed = Player.UseItem(ItemID)
        End If

        If ItemUsed Then
            Packets.SendUseItemOK(State.Index)
        Else
            Packets.SendUseItemFail(State.Index)
        End If
    End Sub

    ''' <summary>
    ''' Once a second, under the ObjectList lock, calls Process on each object whose exact type is
    ''' clsMonster. The sleep is outside the lock, so packet handlers run between passes. Any
    ''' exception ends the current pass without a message, for example the enumerator failing when
    ''' ObjectList changes during a pass. The next pass starts a second later.
    ''' </summary>
    Public Sub MonsterProcess()
        Dim Monster As New clsMonster
        Do
            SyncLock ObjectList
                Dim Dictionary As IDictionaryEnumerator = ObjectList.GetEnumerator
                Try
                    While Dictionary.MoveNext
                        If Dictionary.Value.GetType Is Monster.GetType Then
                            Monster = Dictionary.Value
                            Monster.Process()
                        End If
                    End While
                Catch
                End Try
            End SyncLock
            Thread.Sleep(1000)
        Loop
    End Sub

    ''' <summary>
    ''' Reads the stored password for the username through a parameter; if several rows come back,
    ''' the last one counts. A query error is shown in a message box, and the comparison below still
    ''' runs.
    ''' </summary>
    Private Function CheckLogin(ByVal ID As String, ByVal Password As String) As Boolean
        Dim PWD As String
        Dim SqlAccCmd As SqlCommand
        Dim DR As SqlDataReader
        Dim X As String
        X = "SELECT Password FROM TBL_Account WHERE (Username = @Username)"
        SqlAccCmd = New SqlCommand(X, SqlConnAcc)
        SqlAccCmd.Parameters.AddWithValue("@Username", If(ID, ""))
        Try
            DR = SqlAccCmd.ExecuteReader()
            While DR.Read
                PWD = Trim(DR.Item("Password"))
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If DR IsNot Nothing Then DR.Close()
        SqlAccCmd.Dispose()
        DR = Nothing
        SqlAccCmd = Nothing

        ' Both sides are trimmed, so trailing spaces in the stored value do not block a match.
        If PWD = Trim(Password) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Compares the account's stored Certification with the client's token exactly, with no
    ''' trimming and no case folding. On an error it shows a message box and returns the Function's
    ''' default, False.
    ''' </summary>
    Public Function CheckCert(ByVal Id As String, ByVal Cert As String) As Boolean
        Dim CertResult As String = ""

        Try
            Dim X As String
            X = "Select Certification From TBL_Account Where (Username = @Username)"
            Dim Sqlcmd As SqlCommand
            Dim Reader As SqlDataReader
            Sqlcmd = New SqlCommand(X, SqlConnAcc)
            Sqlcmd.Parameters.AddWithValue("@Username", If(Id, ""))
            Reader = Sqlcmd.ExecuteReader

            While Reader.Read
                CertResult = CStr(Reader.Item("Certification"))
            End While

            Reader.Close()
            Sqlcmd.Dispose()

            Reader = Nothing
            Sqlcmd = Nothing

            If CertResult = Cert Then

                Return True

            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("CheckCert: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads every character on the account whose Deleted flag is null or 0. Returns True if any
    ''' trimmed name equals Charnick exactly, so deleted characters cannot be entered. An error
    ''' shows a message box and gives False.
    ''' </summary>
    Public Function CharExistOnAcc(ByVal Id As String, ByVal Charnick As String) As Boolean
        Dim Buffer As String = ""
        Try
            Dim X As String
            X = "Select Character From TBL_Chars Where (LoginID = @LoginID) and ((Deleted is Null) or (Deleted = 0))"
            Dim Sqlcmd As SqlCommand
            Dim Reader As SqlDataReader
            Sqlcmd = New SqlCommand(X, SqlConnAcc)
            Sqlcmd.Parameters.AddWithValue("@LoginID", If(Id, ""))
            Dim Found As Boolean = False
            Reader = Sqlcmd.ExecuteReader

            While Reader.Read

                Buffer = CStr(Reader.Item("Character"))

                If Trim$(Buffer) = Charnick Then
                    Found = True
                End If

            End While
            Reader.Close()
            Sqlcmd.Dispose()

            Reader = Nothing
            Sqlcmd = Nothing

            Return Found
        Catch ex As Exception
            MessageBox.Show("CharExistOnAcc" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Hashes the UTF-16 bytes of the text, two per character, so "abc" hashes six bytes. The
    ''' 16-byte MD5 result comes back as 24 Base64 characters.
    ''' </summary>
    Public Function GenerateHash(ByVal SourceText As String) As String
        'Create an encoding object to ensure the encoding standard for the source text
        Dim Ue As New UnicodeEncoding
        'Retrieve a byte array based on the source text
        Dim ByteSourceText As Byte() = Ue.GetBytes(SourceText)
        'Instantiate an MD5 Provider object
        Dim Md5 As New MD5CryptoServiceProvider
        'Compute the hash value from the source
        Dim ByteHash As Byte() = Md5.ComputeHash(ByteSourceText)
        'And convert it to String format
        Return Convert.ToBase64String(ByteHash)
    End Function

    ''' <summary>
    ''' Opens two connections with the same server and login: one to the GameAccount catalog and one
    ''' to GameDB. Every query in this module runs on SqlConnAcc. A failure is logged, and startup
    ''' carries on.
    ''' </summary>
    Private Sub ConnectSQL()
        Try
            SqlConnAcc = New SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameAccount;User ID=" & Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")
            SqlConnAcc.Open()

            SqlConnDB = New SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameDB;User ID=" & Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")
            SqlConnDB.Open()
            AddLog("SQL", "Connected: " & Config.SQLIP)
            Log("SQL", "Connected: " & Config.SQLIP, 0)
        Catch
            AddLog("SQL", "Unable to connect: " & Config.SQLIP)
            Log("SQL", "Unable to connect: " & Config.SQLIP, 0)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Updates the player's TBL_Chars row, matched by character name. The map names and the
    ''' character name go in as parameters, while the numeric fields are joined into the statement
    ''' text.
    ''' </summary>
    Public Function SavePlayerData(ByVal Player As clsPlayer) As Boolean
        Dim SqlAccCmd As SqlCommand
        Dim buffer As String
        Try
            buffer = "UPDATE TBL_Chars SET "
            buffer = buffer & "Class = " & Player.Job
            buffer = buffer & ",Level = " & Player.Level
            buffer = buffer & ",Gender = " & Player.Gender
            buffer = buffer & ",Map = @Map "
            buffer = buffer & ",X = " & Player.X
            buffer = buffer & ",Y = " & Player.Y
            buffer = buffer & ",Dir = " & Player.Dir
            buffer = buffer & ",Hair = " & Player.Hair
            buffer = buffer & ",HomeMap = @HomeMap "
            buffer = buffer & ",HomeX = " & Player.HomeX
            buffer = buffer & ",HomeY = " & Player.HomeY
            buffer = buffer & ",HP = " & Player.HP
            buffer = buffer & ",MP = " & Player.MP
            buffer = buffer & ",Gold = " & Player.Gold
            buffer = buffer & ",PKPoint = " & Player.PKPoint
            buffer = buffer & ", CurrentEXP = " & Player.Exp
            ' Both flags are written as 0 or 1.
            If Player.AllowGroup = False Then
                buffer = buffer & ", AllowGroup = " & CStr(0)
            Else
                buffer = buffer & ", AllowGroup = " & CStr(1)
            End If
            buffer = buffer & ", AttackMode = " & Player.AttackMode
            If Player.AllowGroupRecall = False Then
                buffer = buffer & ", AllowGroupRecall = " & CStr(0)
            Else
                buffer = buffer & ", AllowGroupRecall = " & CStr(1)
            End If
            buffer = buffer & ", IncHealth = " & Player.IncHealth
            buffer = buffer & ", IncMana = " & Player.IncMana
            buffer = buffer & ", IncHealing = " & Player.IncHealing
            buffer = buffer & " WHERE ( Character=@Character)"


            SqlAccCmd = New SqlCommand(buffer, SqlConnAcc)
            SqlAccCmd.Parameters.AddWithValue("@Map", If(Player.Map, ""))
            SqlAccCmd.Parameters.AddWithValue("@HomeMap", If(Player.HomeMap, ""))
            SqlAccCmd.Parameters.AddWithValue("@Character", If(Player.Name, ""))
            SqlAccCmd.ExecuteNonQuery()
            SqlAccCmd.Dispose()
            SqlAccCmd = Nothing
            SavePlayerData = False
        Catch ex As Exception
            SavePlayerData = False
        End Try
    End Function
    ''' <summary>
    ''' Replaces the player's saved items in one transaction: when the delete, an insert or the
    ''' commit fails, it is rolled back, so the items saved before stay.
    ''' </summary>
    Public Sub SavePlayerItems(ByVal Player As clsPlayer)
        ' The transaction is opened by a plain statement on SqlConnAcc, so the delete and the
        ' inserts on that connection run inside it.
        RunStatement("BEGIN TRANSACTION")
        ' All saved rows are deleted and rebuilt from the current equipment and bag, so an item
        ' the player no longer holds has no row afterwards.
        Dim Saved As Boolean = RemovePlayerItems(Player.Name)
        ' Fourteen equipment slots, 0 to 13; empty slots are skipped.
        For X As Integer = 0 To 13
            If Not Player.Equipment(X) Is Nothing Then
                ' AndAlso stops the inserts after the first failure, so no more writes happen
                ' before the rollback.
                Saved = Saved AndAlso SaveItem(Player.Name, Player.Equipment(X))
            End If
        Next X

        ' Fifty-six bag slots, 0 to 55.
        For X As Integer = 0 To 55
            If Not Player.BagItems(X) Is Nothing Then
                Saved = Saved AndAlso SaveItem(Player.Name, Player.BagItems(X))
            End If
        Next X
        If Not (Saved AndAlso RunStatement("COMMIT TRANSACTION")) Then RunStatement("ROLLBACK TRANSACTION")
    End Sub

    ''' <summary>
    ''' Runs one statement on SqlConnAcc. Returns True only if no exception was thrown; otherwise
    ''' the error is dropped and the Function's default, False, comes back.
    ''' </summary>
    Private Function RunStatement(ByVal Statement As String) As Boolean
        Try
            Dim SqlAccCmd As New SqlCommand(Statement, SqlConnAcc)
            SqlAccCmd.ExecuteNonQuery()
            SqlAccCmd.Dispose()
            RunStatement = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Inserts one TBL_PlayerItems row for the item under the character's name. Numeric fields are
    ''' written into the text, Dura as a quoted literal and Type as its integer value, while the
    ''' name and prefix go in as parameters. Returns True on success. A failure shows a message box
    ''' and gives False, which stops the remaining inserts in SavePlayerItems.
    ''' </summary>
    Private Function SaveItem(ByVal PlayerName As String, ByVal Item As clsPlayerItem) As Boolean
        Try
            Dim SqlAccCmd As SqlCommand
            Dim buffer As String
            buffer = "Insert Into TBL_PlayerItems (Character, ItemID, ItemIndex, Dura, MaxDura"
            buffer &= ",PlusAC, PlusAMC, PlusDC, PlusMC, PlusSC, PlusHoly, PlusInten, PlusLuck, PlusAccuracy, PlusAgility, PlusHPRecov, PlusMPRecov, PlusPoisonRecov, PlusPoisonEvasion, PlusMagicEvasion, PlusASpeed, PlusHPLeech, PlusMPLeech, PlusBWeight, PlusHWeight, PlusMaxHP, PlusMaxMP"
            buffer &= ",Type, NamePrefix"
            buffer &= ") VALUES("
            buffer &= "@Character, "
            buffer &= Item.ItemID & ", "
            buffer &= Item.ItemIndex & ", "
            buffer &= "'" & Item.Dura & "', "
            buffer &= Item.MaxDura & ", "
            buffer &= Item.PlusAC & ", "
            buffer &= Item.PlusAMC & ", "
            buffer &= Item.PlusDC & ", "
            buffer &= Item.PlusMC & ", "
            buffer &= Item.PlusSC & ", "
            buffer &= Item.PlusHoly & ", "
            buffer &= Item.PlusInten & ", "
            buffer &= Item.PlusLuck & ", "
            buffer &= Item.PlusAccuracy & ", "
            buffer &= Item.PlusAgility & ", "
            buffer &= Item.PlusHPRecov & ", "
            buffer &= Item.PlusMPRecov & ", "
            buffer &= Item.PlusPoisonRecov & ", "
            buffer &= Item.PlusPoisonEvasion & ", "
            buffer &= Item.PlusMagicEvasion & ", "
            buffer &= Item.PlusASpeed & ", "
            buffer &= Item.PlusHPLeech & ", "
            buffer &= Item.PlusMPLeech & ", "
            buffer &= Item.PlusBWeight & ", "
            buffer &= Item.PlusHWeight & ", "
            buffer &= Item.PlusMaxHP & ", "
            buffer &= Item.PlusMaxMP & ", "
            buffer &= CInt(Item.Type) & ", "
            buffer &= "@NamePrefix)"

            SqlAccCmd = New SqlCommand(buffer, SqlConnAcc)
            SqlAccCmd.Parameters.AddWithValue("@Character", If(PlayerName, ""))
            SqlAccCmd.Parameters.AddWithValue("@NamePrefix", If(Item.NamePrefix, ""))
            SqlAccCmd.ExecuteNonQuery()
            SqlAccCmd.Dispose()
            SqlAccCmd = Nothing
            SaveItem = True

        Catch ex As Exception
            MessageBox.Show("Writing item info failed for char: " & PlayerName & vbNewLine & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every item row of the character. Returns True on success. A failure shows a message
    ''' box and gives False, which makes SavePlayerItems roll back.
    ''' </summary>
    Private Function RemovePlayerItems(ByVal PlayerName As String) As Boolean
        Try
            Dim SqlAccCmd As SqlCommand
            Dim buffer As String
            buffer = "Delete From TBL_PlayerItems Where ( Character = @Character)"

            SqlAccCmd = New SqlCommand(buffer, SqlConnAcc)
            SqlAccCmd.Parameters.AddWithValue("@Character", If(PlayerName, ""))
            SqlAccCmd.ExecuteNonQuery()
            SqlAccCmd.Dispose()
            SqlAccCmd = Nothing
            RemovePlayerItems = True

        Catch ex As Exception
            MessageBox.Show("Deleting item info failed for char:" & PlayerName & vbNewLine & ex.Message)
        End Try
    End Function

End Module
