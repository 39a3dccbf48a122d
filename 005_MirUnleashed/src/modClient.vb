''' <summary>
''' Runs the client side of the network conversation for the game. It owns the one socket, rebuilds
''' whole messages from raw reads, routes each by its header ident to a handler, and offers the
''' outgoing calls the screens make. A session goes through three servers on the same socket.
''' StartClient dials the login address, a login success (ident 101) asks for the configured server,
''' ident 111 carries the character-select address and ident 122 the game address, and each of those
''' handlers disconnects, redials and sends the next request. Login keeps the account name and
''' password on Actor, and ProcessGoSelChar keeps the certification from the header, because the
''' character query after the redial needs all three. Handlers share state through Actor, the Player
''' and Mob tables, and flags such as Screen, Background and StackLoadMap.
''' </summary>
Module modClient
    ''' <summary>
    ''' Every handler in this module drives this one connection. The scene changes repoint its host
    ''' and port rather than creating a new socket, so its WithEvents handlers below keep receiving
    ''' its events.
    ''' </summary>
    Public WithEvents Socket As New SocketClient
    ''' <summary>
    ''' Holds received text whose last piece has not yet ended with the Chr(30) separator.
    ''' ProcessPacket puts it in front of the next chunk and then empties it.
    ''' </summary>
    Public LastPacket As String = ""

    ''' <summary>
    ''' Starts True so that only the first successful connection, to the login server, sets up the
    ''' opening music and background. Socket_onConnect clears it.
    ''' </summary>
    Private LoginScene As Boolean = True
    Private SelCharScene As Boolean
    Private PlayScene As Boolean

#Region "Start Connect"
    ''' <summary>
    ''' Dials the address and port held in Config; anything the server sends back reaches
    ''' ProcessPacket through the onDataArrival event.
    ''' </summary>
    Public Sub StartClient()
        Socket.RemoteHost = Config.LoginIP
        Socket.RemotePort = Config.LoginPort
        Socket.Connect()

    End Sub
#End Region

#Region "ProcessPacket"
    ''' <summary>
    ''' Rebuilds messages from raw socket chunks. Bytes are read as ASCII and joined to any
    ''' unfinished remainder, and the text is handed on only when it ends with Chr(30); otherwise
    ''' the whole of it waits in LastPacket. So a message split over two reads, first "AB" and then
    ''' "C" followed by Chr(30), is delivered once as "ABC".
    ''' </summary>
    Public Sub ProcessPacket(ByVal sData() As Byte, ByVal iTotalBytes As Integer, ByVal sNow As String) Handles Socket.onDataArrival
        Dim A As Integer
        Dim i As Integer
        Dim j As Integer
        Dim s() As String
        Dim Packet As String
        Dim TempLen As Integer

        ' Shrinks the receive buffer to the bytes actually read, so bytes past iTotalBytes are not
        ' decoded as text.
        ReDim Preserve sData(iTotalBytes - 1)
        Packet = System.Text.Encoding.ASCII.GetString(sData)

        ' Putting the saved remainder in front is what joins a message split across reads back
        ' together.
        If LastPacket <> "" Then
            Packet = LastPacket + Packet
            LastPacket = ""
        End If

        ' A chunk that does not end in the separator may stop mid-message, so nothing from it is
        ' processed yet. Complete messages earlier in the same text also wait until a later read
        ' ends cleanly.
        If Right$(Packet, 1) <> Chr(30) Then
            LastPacket = Packet
            Exit Sub
        Else
            Packet = LastPacket + Packet
            ' Splitting "A", Chr(30), "B", Chr(30) gives three pieces: "A", "B" and an empty one.
            ' The empty check below drops that last piece, and also any empty piece left by two
            ' separators in a row.
            s = Split(Packet, Chr(30))
            i = LBound(s)
            TempLen = UBound(s)
            For A = i To TempLen
                Packet = s(A)
                If Packet <> "" Then
                    ProcessPacket2(Packet)
                End If
            Next A
        End If
    End Sub


    ''' <summary>
    ''' Dispatches one complete message on the wIdent of its decoded header. Most handlers get the
    ''' raw message and decode the header and body again themselves. The failure handlers get only
    ''' nRecog, which they read as an error code. Idents with no Case, and idents 176, 177 and 181,
    ''' have no effect.
    ''' </summary>
    Public Sub ProcessPacket2(ByVal Packet As String)
        Dim Header As EDCode.Header
        Header = EDCode.DecodePacketHeader(Packet)

        Select Case Header.wIdent 'Packet order
            Case 109
                ProcessClientVersion(Packet)
            Case 101
                ProcessLogin()
            Case 100
                ProcessLoginFail(Header.nRecog)
            Case 103
                ProcessNewAcountFail(Header.nRecog)
            Case 104
                ShowMessage("Account successfully created, you can now log in.", MessageStyle.OkOnly)
                ChangeBackMode = True
                ChangeBackLink = 0
            Case 107
                ShowMessage("Password changed sucessfully.", MessageStyle.OkOnly)
            Case 106
                ProcessChangePasswordFail(Header.nRecog)
            Case 111
                ProcessGoSelChar(Packet)
            Case 114
                ProcessGotChars(Packet)
            Case 113
                ShowMessage("Failed to retrive characters.", MessageStyle.OkOnly)
            Case 116
                ProcessNewChr()
            Case 117
                ProcessNewChrFail(Header.nRecog)
            Case 119
                ProcessDelChar()
            Case 120
                ProcessDelCharFail(Header.nRecog)
            Case 122
                ProcessStartPlay(Packet)
            Case 123
                ShowMessage("Failed to enter server.", MessageStyle.OkOnly)
            Case 125
                ProcessNotice(Packet)
            Case 126
                ProcessNoticeFail()

            Case 131
                ProcessNewMap(Packet)
            Case 132
                ProcessCharStatus(Packet)
            Case 133
                ProcessCharStats(Packet)
            Case 134
                ProcessChatMessage(Packet)
            Case 128
                ProcessGoGame(Packet)

            Case 147
                ProcessMove(Packet)
            Case 141
                ProcessTurn(Packet)
            Case 142
                ProcessTurnFail(Packet)
            Case 146
                ProcessPlayerAppear(Packet)
            Case 145
                ProcessPlayerDisappear(Packet)
            Case 148
                ProcessMoveFail(Packet)

            Case 152
                ProcessNpcSay(Packet)
            Case 153
                ProcessNpcClose()

            Case 160
                ProcessHitOk()
            Case 161
                ProcessHit(Packet)
            Case 162
                ProcessStruck(Packet)
            Case 138
                ProcessDied(Packet)
            Case 150
                ProcessAddExp(Packet)
            Case 149
                ProcessLevelUp(Packet)

            Case 167
                ProcessPickupItem(Packet)
            Case 171
                ProcessDeleteItem(Packet)
            Case 172
                ProcessBagItems(Packet)
            Case 173
                ProcessEquipment(Packet)
            Case 169
                ProcessWearItem(Packet)
            Case 176
                ' Do nothing
            Case 170
                ProcessTakeOffItem(Packet)
            Case 177
                ' Do nothing
            Case 178
                ProcessPlayerLooksChanged(Packet)
            Case 179
                ProcessPlayerStatsChanged(Packet)
            Case 180
                ProcessDropItem(Packet)
            Case 181
                ' Do nothing
            Case 183
                ProcessRemoveDropItem(Packet)

            Case 185
                ProcessTeleport(Packet)
        End Select
    End Sub
#End Region

#Region "Connect Events"
    ''' <summary>
    ''' Shows the same notice as a timeout and does not look at ChangingScene or at the scene flags.
    ''' </summary>
    Private Sub Socket_onDisconnect(ByVal sNow As String) Handles Socket.onDisconnect
        ShowMessage("Connection Closed...", MessageStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' LoginScene is True only until the first connection. Music track 0 and background 0 are
    ''' therefore set once, for the login screen, and the later connects to the character-select and
    ''' game servers skip this block.
    ''' </summary>
    Private Sub Socket_onConnect(ByVal sNow As String) Handles Socket.onConnect
        If LoginScene = True Then
            MainMusicOn(0) = True
            Background = 0
            LoginScene = False
        End If
    End Sub

    Private Sub Socket_onTimeOut(ByVal sNow As String) Handles Socket.onTimeOut
        ShowMessage("Connection Closed...", MessageStyle.OkOnly)
    End Sub
#End Region

#Region "Control"
    ''' <summary>
    ''' The checks run in order: an empty name or password first, then a minimum of six characters
    ''' for each. Only input passing both is stored on Actor and sent, so "abc" with "secret1" fails
    ''' the length check and nothing goes out. ProcessGoSelChar reuses the stored name and password
    ''' for the character query.
    ''' </summary>
    Public Sub Login(ByVal LoginID As String, ByVal Password As String)
        If LoginID = "" Or Password = "" Then
            ShowMessage("Please enter a Username and Password.", MessageStyle.OkOnly)
        ElseIf Len(LoginID) < 6 Or Len(Password) < 6 Then
            ShowMessage("Incorrect Username or Password.", MessageStyle.OkOnly)
        Else
            Actor.Username = LoginID
            Actor.Password = Password
            Packets.SendLogin(LoginID, Password)
        End If
    End Sub

    ''' <summary>
    ''' Checks the account fields in a fixed order and shows only the first failure. The ID must
    ''' contain no spaces and be longer than five characters, and the password must be longer than
    ''' five. Every further field must be non-empty, the email must contain "@" and be at least six
    ''' characters, and the secret number must be numeric and at least eight characters. Only when
    ''' all of these pass is the request sent.
    ''' </summary>
    Public Sub CreateAccount(ByVal LoginID As String, ByVal Password As String, ByVal UserName As String, ByVal SecretNumber As String, ByVal Question1 As String, ByVal Answer1 As String, ByVal Email As String, ByVal Birthday As String)

        If LoginID.Contains(" ") Then
            ShowMessage("Your Account(ID) cannot contain spaces", MessageStyle.OkOnly)
        ElseIf Len(LoginID) <= 5 Then
            ShowMessage("Account(ID) must be at least 6 characters long.", MessageStyle.OkOnly)
        ElseIf Len(Password) <= 5 Then
            ShowMessage("Password must be at least 6 characters long.", MessageStyle.OkOnly)
        Else
            ' name stays the empty string and is only a comparison value, so each branch below
            ' fires when its field is empty.
            Dim name As String
            name = ""
            If name = UserName Then
                ShowMessage("Please enter your name.", MessageStyle.OkOnly)
            ElseIf name = SecretNumber Then
                ShowMessage("Please enter a secret number.", MessageStyle.OkOnly)
            ElseIf name = Question1 Then
                ShowMessage("Please enter a secret question.", MessageStyle.OkOnly)
            ElseIf name = Answer1 Then
                ShowMessage("Please enter a the answer to your secret question.", MessageStyle.OkOnly)
            ElseIf name = Email Then
                ShowMessage("Please enter your Email address.", MessageStyle.OkOnly)
            ElseIf name = Birthday Then
                ShowMessage("Please enter your birthday.", MessageStyle.OkOnly)
            ElseIf Not Email.Contains("@") Or Len(Email) < 6 Then
                ShowMessage("Please enter a valid e-mail address.", MessageStyle.OkOnly)
            ElseIf Not IsNumeric(SecretNumber) Then
                ShowMessage("Secret number can only contain numbers not letters.", MessageStyle.OkOnly)
            ElseIf Len(SecretNumber) < 8 Then
                ShowMessage("Secret number must be 8 numbers long.", MessageStyle.OkOnly)
            Else
                ' All three separators become "-", so "01/02/1990", "01\02\1990" and "01.02.1990"
                ' are all sent as "01-02-1990".
                Birthday = Replace(Birthday, "/", "-")
                Birthday = Replace(Birthday, "\", "-")
                Birthday = Replace(Birthday, ".", "-")
                Packets.SendCreateAccount(LoginID, Password, UserName, SecretNumber, Question1, Answer1, Email, Birthday)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sent with no local checks. The result comes back as ident 107 on success or ident 106 with
    ''' an error code.
    ''' </summary>
    Public Sub ChangePassword(ByVal LoginID As String, ByVal OldPassword As String, ByVal NewPassword As String)
        Packets.SendChangePassword(LoginID, OldPassword, NewPassword)
    End Sub

    ''' <summary>
    ''' Called by ProcessLogin right after a login success. The server answers with ident 111, which
    ''' ProcessGoSelChar handles.
    ''' </summary>
    Public Sub SelectServer(ByVal ServerName As String)
        Packets.SendSelectServer(ServerName)
    End Sub

    ''' <summary>
    ''' Names of 5 to 10 characters are sent; "Abcd" (four) and "Abcdefghijk" (eleven) are refused
    ''' locally. The account name stored by Login is sent along with the character details.
    ''' </summary>
    Public Sub CreateNewChar(ByVal Name As String, ByVal Hair As Integer, ByVal Class1 As Integer, ByVal Gender As Integer)
        If Len(Name) < 5 Then
            ShowMessage("Your characters name must be at least 5 characters in length.", MessageStyle.OkOnly)
        ElseIf Len(Name) > 10 Then
            ShowMessage("Your characters name must be shorter than 10 characters.", MessageStyle.OkOnly)
        Else
            Packets.SendCreateChar(Actor.Username, Name, Hair, Class1, Gender)
        End If
    End Sub

    ''' <summary>
    ''' The reply is ident 119 or 120. On success, ProcessDelChar clears whichever slot
    ''' CharNewSelect points at when the reply arrives.
    ''' </summary>
    Public Sub DeleteChar(ByVal Name As String)
        Packets.SendDeleteChar(Name)
    End Sub

    ''' <summary>
    ''' Takes the name from the slot chosen by CharNewSelect (0 for the first character, 1 for the
    ''' second) before asking to play. Any other value leaves Actor.Name as it was. The reply, ident
    ''' 122, carries the game server address.
    ''' </summary>
    Public Sub StartPlay()
        Select Case CharNewSelect
            Case 0
                Actor.Name = Actor.Character1.Name
            Case 1
                Actor.Name = Actor.Character2.Name
        End Select
        Packets.SendStartPlay()

    End Sub

    Public Sub GoGame()
        ' Background 4 is set before sending, and ProcessGoGame sets it to 4 again when the server
        ' answers with ident 128.
        Background = 4
        Packets.SendGoGame()
    End Sub

    ''' <summary>
    ''' The chosen slot is sent with the item. The server's confirmation arrives as ident 169 and
    ''' ProcessWearItem applies it.
    ''' </summary>
    Public Sub PutOnItem(ByVal ItemID As Long, ByVal Slot As EquipType)
        Packets.SendPutOnItem(ItemID, Slot)
    End Sub

    ''' <summary>
    ''' Nothing changes locally until ident 170, when ProcessTakeOffItem removes the worn entry.
    ''' </summary>
    Public Sub TakeOffItem(ByVal ItemID As Long)
        Packets.SendTakeOffItem(ItemID)
    End Sub

    ''' <summary>
    ''' Nothing changes locally until ident 167, when ProcessPickupItem moves the item from the
    ''' floor into the bag.
    ''' </summary>
    Public Sub PickupItem(ByVal ItemID As Long)
        Packets.SendPickupItem(ItemID)
    End Sub

    ''' <summary>
    ''' The bag entry stays until ident 180, when ProcessDropItem removes it and places the item on
    ''' the floor.
    ''' </summary>
    Public Sub DropItem(ByVal ItemID As Long)
        Packets.SendDropItem(ItemID)
    End Sub

#End Region

#Region "Incoming Packets"
    ''' <summary>
    ''' Sends the version text from the message body straight back to the server; the client makes
    ''' no comparison of its own.
    ''' </summary>
    Public Sub ProcessClientVersion(ByVal Packet As String)
        Dim version As String
        version = EDCode.DecodePacketBody(Packet)
        Packets.SendClientVersion(version)
    End Sub

    ''' <summary>
    ''' A login success needs no data from the message. The client moves straight on to asking for
    ''' the server named in Config.
    ''' </summary>
    Public Sub ProcessLogin()
        SelectServer(Config.ServerName)
    End Sub

    ''' <summary>
    ''' nRecog carries the reason. Codes outside 0 to 3 show nothing.
    ''' </summary>
    Public Sub ProcessLoginFail(ByVal ErrorNumber As Integer)
        Select Case ErrorNumber
            Case 0
                ShowMessage("Incorrect Username or Password.", MessageStyle.OkOnly)
            Case 1
                ShowMessage("Account Locked.", MessageStyle.OkOnly)
            Case 2
                ShowMessage("Account Banned.", MessageStyle.OkOnly)
            Case 3
                ShowMessage("Unknown Error", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' Codes outside 0 to 2 show nothing.
    ''' </summary>
    Public Sub ProcessNewAcountFail(ByVal ErrorNumber As Integer)
        Select Case ErrorNumber
            Case 0
                ShowMessage("Account already exists.", MessageStyle.OkOnly)
            Case 1
                ShowMessage("Account creation blocked.", MessageStyle.OkOnly)
            Case 2
                ShowMessage("Unknown Error", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' Only codes 0 and 1 show a message; any other code is silent.
    ''' </summary>
    Public Sub ProcessChangePasswordFail(ByVal ErrorNumber As Integer)
        Select Case ErrorNumber
            Case 0
                ShowMessage("Incorrect Username or Password.", MessageStyle.OkOnly)
            Case 1
                ShowMessage("Account Locked.", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' Moves the connection from the login server to the character-select server. nRecog is kept as
    ''' Actor.Certification, and the body holds host and port joined by "/". For example "host/7100"
    ''' gives SelChrIP "host" and port 7100, and both are also saved to Config. After the redial the
    ''' thread sleeps one second. Only if the socket is connected is the select screen shown and the
    ''' character list requested, using the stored account name, password and certification.
    ''' </summary>
    Public Sub ProcessGoSelChar(ByVal Packet As String)
        Dim body As String
        Dim head As EDCode.Header

        body = EDCode.DecodePacketBody(Packet)
        head = EDCode.DecodePacketHeader(Packet)

        Actor.Certification = head.nRecog

        SelChrIP = GetTok(body, 0, "/")
        ' CInt throws if the port part is not numeric; this happens before the old connection is
        ' dropped.
        SelChrPort = CInt(GetTok(body, 1, "/"))
        'Saving information to config/ini file :D
        Config.SelChrIP = SelChrIP
        Config.SelChrPort = SelChrPort

        ' ChangingScene is True only across the disconnect, the redial and the one-second wait.
        ChangingScene = True
        Socket.Disconnect()
        Socket.RemoteHost = SelChrIP
        Socket.RemotePort = SelChrPort
        Socket.Connect()
        ' The pause sits between the redial and the Connected test below. If the socket is still
        ' not connected then, the empty Else runs, nothing more happens and the screen is not
        ' switched.
        System.Threading.Thread.Sleep(1000)
        ChangingScene = False

        If Socket.Connected = True Then
            ' Screen 0 and Background 1 are the values set for character select. The world view
            ' uses Screen 1 and Background 4, set in ProcessGoGame.
            Screen = 0
            Background = 1
            StopMusic(0)
            MainMusicOn(1) = True
            ShowMessage("Welcome to MIR Unleashed! MIR Unleashed was created by Corvel and" & vbNewLine & "Tamsin. You are currently playing on server: '" & Config.ServerName & "'.", MessageStyle.OkOnly)
            Packets.SendQueryChar(Actor.Username, Actor.Password, Actor.Certification)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Fills the two character slots from the list. nRecog is the count: 0 leaves the slots
    ''' untouched, 1 reads one record, 2 reads two records separated by "*", and any other count
    ''' does nothing. A record is name, job, hair, level and gender, joined by "/". A leading "*" is
    ''' stripped first, so "*Ann/1/2/7/0*Bob/0/1/3/1" puts Ann in slot 0 and Bob in slot 1.
    ''' </summary>
    Public Sub ProcessGotChars(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim char1 As String
        Dim char2 As String


        head = EDCode.DecodePacketHeader(Packet)
        Actor.CharCount = head.nRecog
        If Actor.CharCount = 0 Then
        Else
            Packet = EDCode.DecodePacketBody(Packet)
            Packet = Packet.TrimStart("*")
            Select Case Actor.CharCount
                Case 1
                    Actor.Character1.Name = GetTok(Packet, 0, "/")
                    Actor.Character1.Job = CInt(GetTok(Packet, 1, "/"))
                    Actor.Character1.Hair = CInt(GetTok(Packet, 2, "/"))
                    Actor.Character1.Level = CInt(GetTok(Packet, 3, "/"))
                    Actor.Character1.Gender = CInt(GetTok(Packet, 4, "/"))

                    ' Only a slot that has a name gets its preview built, with slot index 0 here
                    ' and 1 for the second character.
                    If Actor.Character1.Name <> "" Then
                        Engine.UpdateNewChar(Actor.Character1.Job, Actor.Character1.Gender, 0, True)
                    End If
                Case 2
                    char1 = GetTok(Packet, 0, "*")
                    char2 = GetTok(Packet, 1, "*")
                    Actor.Character1.Name = GetTok(char1, 0, "/")
                    Actor.Character1.Job = CInt(GetTok(char1, 1, "/"))
                    Actor.Character1.Hair = CInt(GetTok(char1, 2, "/"))
                    Actor.Character1.Level = CInt(GetTok(char1, 3, "/"))
                    Actor.Character1.Gender = CInt(GetTok(char1, 4, "/"))

                    If Actor.Character1.Name <> "" Then
                        Engine.UpdateNewChar(Actor.Character1.Job, Actor.Character1.Gender, 0, True)
                    End If

                    Actor.Character2.Name = GetTok(char2, 0, "/")
                    Actor.Character2.Job = CInt(GetTok(char2, 1, "/"))
                    Actor.Character2.Hair = CInt(GetTok(char2, 2, "/"))
                    Actor.Character2.Level = CInt(GetTok(char2, 3, "/"))
                    Actor.Character2.Gender = CInt(GetTok(char2, 4, "/"))

                    If Actor.Character2.Name <> "" Then
                        Engine.UpdateNewChar(Actor.Character2.Job, Actor.Character2.Gender, 1, True)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs after the server accepts a new character. The details come from the creation form's
    ''' globals, not from the message. The first empty slot is filled and the selection moves to it.
    ''' Its preview is built and CharCount rises only when the entered name was non-empty. If both
    ''' slots already have names, nothing is filled, but the form is still closed below.
    ''' </summary>
    Public Sub ProcessNewChr()
        If Actor.Character1.Name = "" Then
            Actor.Character1.Name = CharNewInput
            Actor.Character1.Gender = CharNewSex
            Actor.Character1.Level = 0
            Actor.Character1.Job = CharNewClass
            CharNewInput = ""
            CharNewSelect = 0
            If Actor.Character1.Name <> "" Then
                Engine.UpdateNewChar(Actor.Character1.Job, Actor.Character1.Gender, 0, True)
                Actor.CharCount += 1
            End If
            ShowMessage("Character successfully created.", MessageStyle.OkOnly)
        ElseIf Actor.Character2.Name = "" Then
            Actor.Character2.Name = CharNewInput
            Actor.Character2.Gender = CharNewSex
            Actor.Character2.Level = 0
            Actor.Character2.Job = CharNewClass
            CharNewInput = ""
            CharNewSelect = 1
            ShowMessage("Character successfully created.", MessageStyle.OkOnly)

            If Actor.Character2.Name <> "" Then
                Engine.UpdateNewChar(Actor.Character2.Job, Actor.Character2.Gender, 1, True)
                Actor.CharCount += 1
            End If
        End If

        ' Closing the form hides CharNewShow and GUI(4). The per-slot show flags are also cleared
        ' for any slot that is still empty.
        CharNewShow = False
        GUI(4).Visible = False
        If Actor.Character1.Name = "" Then CharNewShow1 = False
        If Actor.Character2.Name = "" Then CharNewShow2 = False
    End Sub

    ''' <summary>
    ''' Codes run from 1 to 5; 0 and any other value show nothing.
    ''' </summary>
    Public Sub ProcessNewChrFail(ByVal ErrorNumber As Integer)
        Select Case ErrorNumber
            Case 1
                ShowMessage("Character name already taken.", MessageStyle.OkOnly)
            Case 2
                ShowMessage("You can only have 2 characters per account.", MessageStyle.OkOnly)
            Case 3
                ShowMessage("Too many letters in character name.", MessageStyle.OkOnly)
            Case 4
                ShowMessage("SQL Error", MessageStyle.OkOnly)
            Case 5
                ShowMessage("Character creation has been blocked.", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' The success reply names no slot, so the slot removed is the one CharNewSelect points at when
    ''' the reply arrives. The selection then jumps to the other slot, and that slot's stone flag is
    ''' cleared. CharCount drops by one every time, even when CharNewSelect was neither 0 nor 1 and
    ''' no slot was cleared.
    ''' </summary>
    Public Sub ProcessDelChar()
        ShowMessage("Character successfully deleted.", MessageStyle.OkOnly)
        If CharNewSelect = 0 Then
            Actor.Character1.Name = ""
            CharNewSelect = 1
            CharNewStone2 = False
        ElseIf CharNewSelect = 1 Then
            Actor.Character2.Name = ""
            CharNewSelect = 0
            CharNewStone1 = False
        End If
        If Actor.Character1.Name = "" Then CharNewShow1 = False
        If Actor.Character2.Name = "" Then CharNewShow2 = False
        Actor.CharCount = Actor.CharCount - 1
    End Sub

    Public Sub ProcessDelCharFail(ByVal ErrorNumber As Integer)
        Select Case ErrorNumber
            Case 0
                ShowMessage("Failed to delete character.", MessageStyle.OkOnly)
            Case 1
                ShowMessage("Character deletion has been blocked.", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' Second server hop. The body "host/port" is parsed, saved to Config and the globals, and the
    ''' socket is redialled the same way as in ProcessGoSelChar. Only once connected is music track
    ''' 1 stopped and the notice requested; it comes back as ident 125 or 126.
    ''' </summary>
    Public Sub ProcessStartPlay(ByVal Packet As String)
        Packet = EDCode.DecodePacketBody(Packet)

        Config.GameIP = GetTok(Packet, 0, "/")
        Config.GamePort = CInt(GetTok(Packet, 1, "/"))
        GameIP = Config.GameIP
        GamePort = Config.GamePort

        ChangingScene = True
        Socket.Disconnect()
        Socket.RemoteHost = GameIP
        Socket.RemotePort = GamePort
        Socket.Connect()
        System.Threading.Thread.Sleep(1000)
        ChangingScene = False
        If Socket.Connected = True Then
            StopMusic(1)
            Packets.SendRequestNotice()
        Else
        End If
    End Sub

    ''' <summary>
    ''' The whole body is stored as the notice text before Engine.ShowNotice is called.
    ''' </summary>
    Public Sub ProcessNotice(ByVal Packet As String)
        Notice = EDCode.DecodePacketBody(Packet)
        Engine.ShowNotice()
    End Sub

    ''' <summary>
    ''' A notice failure clears Running without showing any message.
    ''' </summary>
    Public Sub ProcessNoticeFail()
        Running = False
    End Sub

    ''' <summary>
    ''' Sets the player up on a freshly entered map. nRecog is the player's own ID, wParam and wTag
    ''' are the X and Y cell, and wSeries is the map light; the body is "file/name". ClearMap runs
    ''' before anything is stored, so no data from the old map is left alongside the new position.
    ''' </summary>
    Public Sub ProcessNewMap(ByVal Packet As String)
        Dim body As String
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)

        ClearMap()
        ' Actor.PlayerID is set here. Later handlers compare incoming IDs against it to pick out
        ' messages about the player themselves.
        Actor.PlayerID = head.nRecog
        Actor.X = head.wParam
        Actor.Y = head.wTag
        ' CordX and CordY start equal to the cell, and that cell is marked for collision.
        Actor.CordX = Actor.X
        Actor.CordY = Actor.Y
        AddTilePlayerCollsion(Actor.X, Actor.Y)
        Actor.MapLight = head.wSeries
        Actor.MapFileName = GetTok(body, 0, "/")
        Actor.MapName = GetTok(body, 1, "/")

        ' Raised last, after the position and map names are in place.
        StackLoadMap = True
    End Sub

    ''' <summary>
    ''' Applies only when nRecog is the player's own ID; status for anyone else is ignored. wParam,
    ''' wTag and wSeries give the light, the Reved state and the dead state. The body's first three
    ''' "/" fields give the name, name colour and gender.
    ''' </summary>
    Public Sub ProcessCharStatus(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)
        Dim bodyarray() As String
        bodyarray = Split(body, "/")

        If Actor.PlayerID = head.nRecog Then
            Actor.Light = head.wParam
            Actor.Reved = Trim(head.wTag)
            Actor.IsDead = Trim(head.wSeries)
            Actor.Name = bodyarray(0)
            Actor.NameColour = bodyarray(1)
            Actor.Gender = bodyarray(2)
        End If
    End Sub

    ''' <summary>
    ''' Copies the full stat sheet. wParam is gold and wTag the class, and the body must hold at
    ''' least 32 "/" fields in the fixed order below, ending with Level at index 31. pos moves on by
    ''' one per field, so adding or removing a field shifts every field after it. A short body
    ''' raises an index error part way, with the earlier fields already updated.
    ''' </summary>
    Public Sub ProcessCharStats(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)
        Dim bodyarray() As String
        bodyarray = Split(body, "/")
        Dim pos As Int32 = 0  'Position in the packet

        Actor.Gold = head.wParam
        Actor.Class1 = head.wTag
        ' Each text field relies on VB's implicit conversion to the type of the member it is
        ' stored in.
        Actor.AC = bodyarray(pos) : pos += 1
        Actor.MaxAC = bodyarray(pos) : pos += 1
        Actor.AMC = bodyarray(pos) : pos += 1
        Actor.MaxAMC = bodyarray(pos) : pos += 1
        Actor.DC = bodyarray(pos) : pos += 1
        Actor.MaxDC = bodyarray(pos) : pos += 1
        Actor.MC = bodyarray(pos) : pos += 1
        Actor.MaxMC = bodyarray(pos) : pos += 1
        Actor.SC = bodyarray(pos) : pos += 1
        Actor.MaxSC = bodyarray(pos) : pos += 1
        Actor.HP = bodyarray(pos) : pos += 1
        Actor.MaxHP = bodyarray(pos) : pos += 1
        Actor.MP = bodyarray(pos) : pos += 1
        Actor.MaxMP = bodyarray(pos) : pos += 1
        Actor.Exp = bodyarray(pos) : pos += 1
        Actor.MaxExp = bodyarray(pos) : pos += 1
        Actor.Accuracy = bodyarray(pos) : pos += 1
        Actor.Agility = bodyarray(pos) : pos += 1
        Actor.AntiMagic = bodyarray(pos) : pos += 1
        Actor.AntiPoison = bodyarray(pos) : pos += 1
        Actor.HandWeight = bodyarray(pos) : pos += 1
        Actor.MaxHandWeight = bodyarray(pos) : pos += 1
        Actor.WearWeight = bodyarray(pos) : pos += 1
        Actor.MaxWearWeight = bodyarray(pos) : pos += 1
        Actor.Weight = bodyarray(pos) : pos += 1
        Actor.MaxWeight = bodyarray(pos) : pos += 1
        Actor.Speed = bodyarray(pos) : pos += 1
        Actor.Holy = bodyarray(pos) : pos += 1
        Actor.PoisonRecov = bodyarray(pos) : pos += 1
        Actor.MPRecov = bodyarray(pos) : pos += 1
        Actor.HPRecov = bodyarray(pos) : pos += 1
        Actor.Level = bodyarray(pos)
    End Sub

    ''' <summary>
    ''' wParam goes into the AddChat argument that local messages fill with a ChatColours value, and
    ''' nRecog into the argument they fill with -1.
    ''' </summary>
    Public Sub ProcessChatMessage(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim msg As String
        head = EDCode.DecodePacketHeader(Packet)
        msg = EDCode.DecodePacketBody(Packet)
        AddChat(msg, head.wParam, head.nRecog)
    End Sub

    ''' <summary>
    ''' Last step of entering the world. wParam and wTag set the two group flags, wSeries sets the
    ''' attack mode, and the whole body is the facing direction. Screen 1 switches to the world
    ''' view.
    ''' </summary>
    Public Sub ProcessGoGame(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)

        Actor.AllowGroup = Trim(head.wParam)
        Actor.AllowGroupRecall = Trim(head.wTag)
        Actor.AttackMode = head.wSeries
        Actor.Dir = body

        Screen = 1
        Background = 4 'Blue img (World map background)
    End Sub

    ''' <summary>
    ''' Adds an entity that came into view. wParam picks the kind (1 player, 2 NPC, 3 mob), and the
    ''' body layout differs for each kind. Any other kind value adds nothing.
    ''' </summary>
    Public Sub ProcessPlayerAppear(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)
        Dim Race As Races
        Race = head.wParam 'Humans = 1 NPCs = 2 Mobs = 3

        Select Case Race
            Case 1
                Dim bodyarray() As String
                Dim pos As Int32 = 0  'Position in the packet
                bodyarray = Split(body, "/")

                Dim PlayerID As Long
                Dim Name As String
                Dim NameColour As NameColours
                Dim Character As String
                Dim X As Int16
                Dim Y As Int16
                Dim Dir As Byte
                Dim Light As Boolean
                Dim Class1 As Byte
                Dim Hair As Integer
                Dim Gender As Genders
                Dim EquipShape1 As Integer
                Dim equipShape2 As Integer
                Dim EquipShape3 As Integer
                Dim EquipShape4 As Integer
                Dim EquipShape5 As Integer
                Dim Reved As Boolean
                Dim Death As Boolean
                Dim Skeleton As Byte
                Dim Poison As Integer

                ' Player body: 19 "/" fields at indexes 0 to 18. They are name, name colour,
                ' character, X, Y, direction, light, class, hair, gender, five equipment shapes,
                ' Reved, skeleton, death and poison.
                PlayerID = head.nRecog
                Name = bodyarray(pos) : pos += 1
                NameColour = bodyarray(pos) : pos += 1
                Character = bodyarray(pos) : pos += 1
                X = bodyarray(pos) : pos += 1
                Y = bodyarray(pos) : pos += 1
                Dir = bodyarray(pos) : pos += 1
                Light = Trim(bodyarray(pos)) : pos += 1
                Class1 = bodyarray(pos) : pos += 1
                Hair = bodyarray(pos) : pos += 1
                Gender = bodyarray(pos) : pos += 1
                ' The first shape field goes into EquipShape5, which is not passed on. The next
                ' four become EquipShape1 to 4 in AddPlayer.
                EquipShape5 = bodyarray(pos) : pos += 1
                EquipShape1 = bodyarray(pos) : pos += 1
                equipShape2 = bodyarray(pos) : pos += 1
                EquipShape3 = bodyarray(pos) : pos += 1
                EquipShape4 = bodyarray(pos) : pos += 1
                Reved = Trim(bodyarray(pos)) : pos += 1
                Skeleton = bodyarray(pos) : pos += 1
                Death = Trim(bodyarray(pos)) : pos += 1
                Poison = bodyarray(pos)
                AddPlayer(PlayerID, Name, NameColour, Character, X, Y, Dir, Light, Class1, Gender, _
                              EquipShape1, equipShape2, EquipShape3, EquipShape4, Reved, Skeleton, Death, Poison)
                ' Hair is not an AddPlayer argument, so it is written after the add, through the
                ' index PlayerGameIndex returns for this ID.
                Player(PlayerGameIndex(PlayerID)).Hair = Hair
            Case 3
                Dim bodyarray() As String
                bodyarray = Split(body, "/")
                Dim Pos As Integer
                Dim ID As Long
                Dim Name As String
                Dim Color As Integer
                Dim X As Int16
                Dim Y As Int16
                Dim Direction As Byte
                Dim Appearance As Byte
                Dim State As Byte
                Dim Frame As Integer
                Dim HP As Integer
                Dim MP As Integer
                Dim DeadBodyShape As String
                Dim Skeleton As Boolean
                Dim Transparent As Boolean
                Dim Skele As Boolean
                ' Mob body: 15 fields. In order they are ID, name, colour, state, direction, X, Y,
                ' HP, MP, frame, appearance, transparent, skeleton, dead-body shape and a second
                ' skeleton flag. Pos starts at 0, VB's default for an Integer. The ID is narrowed
                ' with CInt for AddMob, so a value beyond Integer range throws there.
                ID = CLng(bodyarray(Pos)) : Pos += 1
                Name = bodyarray(Pos) : Pos += 1
                Color = bodyarray(Pos) : Pos += 1
                State = bodyarray(Pos) : Pos += 1
                Direction = bodyarray(Pos) : Pos += 1
                X = bodyarray(Pos) : Pos += 1
                Y = bodyarray(Pos) : Pos += 1
                HP = bodyarray(Pos) : Pos += 1
                MP = bodyarray(Pos) : Pos += 1
                Frame = bodyarray(Pos) : Pos += 1
                Appearance = bodyarray(Pos) : Pos += 1
                Transparent = Trim(bodyarray(Pos)) : Pos += 1
                Skeleton = Trim(bodyarray(Pos)) : Pos += 1
                DeadBodyShape = bodyarray(Pos) : Pos += 1
                Skele = Trim(bodyarray(Pos))
                AddMob(CInt(ID), Frame, X, Y, Direction, Name, Color, Appearance, Transparent, Skele, HP, MP, Skeleton, DeadBodyShape, State)
            Case 2
                Dim bodyarray() As String
                bodyarray = Split(body, "/")
                Dim Pos As Integer = 0
                Dim NPCID As Short
                Dim NPCName As String
                Dim Dir As Byte
                Dim X As Short
                Dim Y As Short
                Dim Image As Integer
                ' NPC body: six fields, namely ID, name, direction, X, Y and image.
                NPCID = bodyarray(Pos) : Pos += 1
                NPCName = bodyarray(Pos) : Pos += 1
                Dir = bodyarray(Pos) : Pos += 1
                X = bodyarray(Pos) : Pos += 1
                Y = bodyarray(Pos) : Pos += 1
                Image = bodyarray(Pos)
                AddNPC(NPCID, Image, X, Y, Dir, NPCName)
        End Select
    End Sub

    ''' <summary>
    ''' Removes by nRecog, using the same kind codes in wParam as ProcessPlayerAppear. Unknown kinds
    ''' remove nothing.
    ''' </summary>
    Public Sub ProcessPlayerDisappear(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Select Case head.wParam
            Case 1
                RemovePlayer(head.nRecog)
            Case 3
                RemoveMob(head.nRecog)
            Case 2
                RemoveNPC(head.nRecog)
        End Select
    End Sub

    ''' <summary>
    ''' Here the kind code is body field 2, after X and Y at fields 0 and 1. The header gives the ID
    ''' in nRecog, light in wParam, direction in wTag and a moved flag in wSeries. Kind 2 does
    ''' nothing.
    ''' </summary>
    Public Sub ProcessMove(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Packet = EDCode.DecodePacketBody(Packet)
        Dim bodyarray() As String
        bodyarray = Split(Packet, "/")
        Dim Race As Races
        Race = bodyarray(2)
        Select Case Race
            Case 1 'Player
                Dim PlayerID As Integer
                Dim Dir As Byte
                Dim Light As Byte
                Dim Moved As Boolean
                Dim X As Short
                Dim Y As Short
                PlayerID = head.nRecog
                ' The player's own move returns at once, so only other players are animated from
                ' this message.
                If PlayerID = Actor.PlayerID Then Return
                Dir = head.wTag
                Light = head.wParam
                Moved = head.wSeries
                X = bodyarray(0)
                Y = bodyarray(1)
                ProcessPlayerAction(PlayerActionType.Move, PlayerID, Dir, Light, X, Y, True)
            Case 2
            ' Mobs have no own-ID check. Moved and Light are read, but only the direction and the
            ' target cell reach ProcessMobAction.
            Case 3 'Mob
                Dim PlayerID As Long
                Dim Dir As Byte
                Dim Light As Byte
                Dim Moved As Boolean
                Dim X As Short
                Dim Y As Short
                PlayerID = head.nRecog
                Dir = head.wTag
                Light = head.wParam
                Moved = head.wSeries
                X = bodyarray(0)
                Y = bodyarray(1)
                ProcessMobAction(PlayerActionType.Move, PlayerID, Dir, X, Y)
        End Select
    End Sub

    ''' <summary>
    ''' The refused step's header holds the cell and direction the server keeps, as a refused turn's.
    ''' </summary>
    Public Sub ProcessMoveFail(ByVal Packet As String)
        ' ProcessTurnFail also resets the action state and empties all 16 queued steps, so a
        ' refused step discards every step queued after it.
        ProcessTurnFail(Packet)
    End Sub

    ''' <summary>
    ''' Updates facing only. The kind is in wParam, the ID in nRecog and the direction in wTag. The
    ''' player's own turn is skipped. Other players are looked up through PlayerGameIndex and mobs
    ''' through MobGameIndex; kind 2 does nothing.
    ''' </summary>
    Public Sub ProcessTurn(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)

        Select Case head.wParam 'Get player race
            Case 1 'Player
                Dim PlayerID As Integer
                Dim Dir As Byte
                PlayerID = head.nRecog
                Dir = head.wTag
                If PlayerID = Actor.PlayerID Then Return
                Player(PlayerGameIndex(PlayerID)).Dir = Dir
            Case 2 'Aople
            Case 3 'Mob
                Dim PlayerID As Long
                Dim Dir As Byte
                PlayerID = head.nRecog
                Dir = head.wTag
                Mob(MobGameIndex(PlayerID)).Direction = Dir
        End Select
    End Sub

    ''' <summary>
    ''' Puts the player back where the server says. nRecog is X, wParam is Y and wTag is the
    ''' direction, and these overwrite Actor's position. The action state goes to None, and queue
    ''' entries 0 to 15 are marked empty with the item count at 0, so no pending step replays from
    ''' the old position.
    ''' </summary>
    Public Sub ProcessTurnFail(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)
        Dim X As Short
        Dim Y As Short
        Dim Dir As Byte
        X = head.nRecog
        Y = head.wParam
        Dir = head.wTag

        With Actor
            .X = X
            .Y = Y
            .Dir = Dir
            .ActionState = PlayerActionType.None

            For s As Integer = 0 To 15
                .StackExist(s) = False
                .StackItems = 0
            Next
        End With

    End Sub

    ''' <summary>
    ''' The whole body is the NPC's text, and nRecog says which NPC it belongs to.
    ''' </summary>
    Public Sub ProcessNpcSay(ByVal Packet As String)
        Dim npcID As Short
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        npcID = head.nRecog
        Dim body As String
        Dim msg As String
        body = EDCode.DecodePacketBody(Packet)
        msg = body

        ShowNPCChat(npcID, msg)
    End Sub

    ''' <summary>
    ''' Only hides GUI(8); nothing else is reset.
    ''' </summary>
    Public Sub ProcessNpcClose()
        GUI(8).Visible = False
    End Sub

    Public Sub ProcessHitOk()

    End Sub

    ''' <summary>
    ''' Plays an attack at the attacker's stored position rather than at a position from the
    ''' message. The ID is in nRecog, the kind in wParam and the direction in wTag, and light is
    ''' passed as 0. Kind Aople does nothing.
    ''' </summary>
    Public Sub ProcessHit(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Dim PlayerID As Integer = head.nRecog
        Dim race As Races
        race = head.wParam
        Dim direction As Byte = head.wTag
        Select Case race
            Case Races.Player
                Dim X, Y As Short
                X = Player(PlayerGameIndex(PlayerID)).X
                Y = Player(PlayerGameIndex(PlayerID)).Y
                ProcessPlayerAction(PlayerActionType.Attack, PlayerID, direction, 0, X, Y, True)
            Case Races.Aople

            Case Races.Mob
                Dim X, Y As Short
                X = Mob(MobGameIndex(PlayerID)).X
                Y = Mob(MobGameIndex(PlayerID)).Y
                ProcessMobAction(PlayerActionType.Attack, PlayerID, direction, X, Y)
        End Select
    End Sub

    ''' <summary>
    ''' Plays the stun animation and updates health. Here the kind code is nRecog, not wParam, and
    ''' everything else comes from the body. For a player the body is ID, direction, then five
    ''' values. The first of the five goes to ChangePlayerHPMP slot 0 and the second to slot 1, the
    ''' slots ProcessPlayerStatsChanged fills with HP and MaxHP. So "7/2/40/100/0/0/0" stuns player
    ''' 7 facing 2 and sets slot 0 to 40 and slot 1 to 100.
    ''' </summary>
    Public Sub ProcessStruck(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body() As String
        head = EDCode.DecodePacketHeader(Packet)
        Packet = EDCode.DecodePacketBody(Packet)
        Select Case head.nRecog
            Case 1 'Player
                Dim PlayerID As Integer
                Dim PlayerDir As Byte
                Dim amount1 As Integer
                Dim amount2 As Integer
                Dim PoisonOffColor As Integer
                Dim PoisonShape As Integer
                Dim PoisonType As Poisons
                Dim PosBody1 As Integer

                body = Split(Packet, "/")

                PlayerID = body(PosBody1) : PosBody1 += 1
                PlayerDir = body(PosBody1) : PosBody1 += 1
                amount1 = body(PosBody1) : PosBody1 += 1
                PoisonOffColor = body(PosBody1) : PosBody1 += 1
                amount2 = body(PosBody1) : PosBody1 += 1
                PoisonShape = body(PosBody1) : PosBody1 += 1
                PoisonType = body(PosBody1)
                ' Other players' positions come from the Player table; the player's own position
                ' comes from Actor instead.
                If Not PlayerID = Actor.PlayerID Then
                    ProcessPlayerAction(PlayerActionType.Stun, PlayerID, PlayerDir, 0, Player(PlayerGameIndex(PlayerID)).X, Player(PlayerGameIndex(PlayerID)).Y, True)
                Else
                    ProcessPlayerAction(PlayerActionType.Stun, PlayerID, PlayerDir, 0, Actor.X, Actor.Y, True)
                End If
                ChangePlayerHPMP(PlayerID, 0, amount1)
                ChangePlayerHPMP(PlayerID, 1, PoisonOffColor)
            Case 2 'Aople

            Case 3 'Mob
                Dim MobID As Long
                Dim MobDir As Byte
                Dim Amount1 As Integer
                Dim Amount2 As Integer
                Dim PoisonType As Poisons
                Dim PosBody As Integer

                ' Mob body: ID, direction, two amounts and poison. Only the first amount reaches
                ' ChangeMobHPMP slot 0.
                body = Split(Packet, "/")

                MobID = body(PosBody) : PosBody += 1
                MobDir = body(PosBody) : PosBody += 1
                Amount1 = body(PosBody) : PosBody += 1
                Amount2 = body(PosBody) : PosBody += 1
                PoisonType = body(PosBody)

                ProcessMobAction(PlayerActionType.Stun, CInt(MobID), MobDir, Mob(MobGameIndex(MobID)).X, Mob(MobGameIndex(MobID)).Y)
                ChangeMobHPMP((MobID), 0, Amount1)
        End Select

    End Sub

    ''' <summary>
    ''' Plays the death animation using the stored direction and position; the ID is in nRecog and
    ''' the kind in wParam. The player's own death uses Actor's values.
    ''' </summary>
    Public Sub ProcessDied(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Dim PlayerID As Integer
        PlayerID = head.nRecog
        Dim Race As Races
        Race = head.wParam
        Select Case Race
            Case 1
                If Not PlayerID = Actor.PlayerID Then
                    ProcessPlayerAction(PlayerActionType.Die, PlayerID, Player(PlayerGameIndex(PlayerID)).Dir, 0, Player(PlayerGameIndex(PlayerID)).X, Player(PlayerGameIndex(PlayerID)).Y, True)
                Else
                    ProcessPlayerAction(PlayerActionType.Die, PlayerID, Actor.Dir, 0, Actor.X, Actor.Y, True)
                End If
            Case 2
            Case 3
                ProcessMobAction(PlayerActionType.Die, PlayerID, Mob(MobGameIndex(PlayerID)).Direction, Mob(MobGameIndex(PlayerID)).X, Mob(MobGameIndex(PlayerID)).Y)
        End Select
    End Sub

    ''' <summary>
    ''' nRecog replaces the experience total outright. wParam is the amount gained and is used only
    ''' for the chat line; -1 suppresses that line, so the total can change without a message.
    ''' </summary>
    Public Sub ProcessAddExp(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim Expeirence As Integer
        head = EDCode.DecodePacketHeader(Packet)
        Actor.Exp = head.nRecog
        Expeirence = head.wParam
        If Expeirence <> -1 Then
            AddChat("Expeirence Points Gained " & Expeirence & ".", ChatColours.Orange, -1)
        End If
    End Sub

    ''' <summary>
    ''' Here the kind is in wTag and the new level in wParam, and the body is "exp/maxexp", for
    ''' example "120/800". For the player's own ID these overwrite Level, Exp and MaxExp and add a
    ''' chat line; the level-up effect plays for any player ID. Both body fields are parsed before
    ''' the kind is checked, so a body without two numbers throws for any kind.
    ''' </summary>
    Public Sub ProcessLevelUp(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)
        Dim PlayerID As Integer
        Dim amount As Integer
        PlayerID = head.nRecog
        amount = head.wParam
        Dim Race As Races
        Race = head.wTag

        Dim bodyarray() As String
        bodyarray = Split(body, "/")

        Dim Exp1, Exp2 As Long
        Exp1 = CLng(bodyarray(0))
        Exp2 = CLng(bodyarray(1))
        Select Case Race
            Case Races.Player
                If PlayerID = Actor.PlayerID Then
                    Actor.Level = amount
                    Actor.Exp = Exp1
                    Actor.MaxExp = Exp2
                    AddChat("Congratulations you are now level " & amount & ".", ChatColours.Orange, -1)
                End If
                MakeLevelUpMagic(PlayerID)
            Case Races.Aople
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Parses one item and moves it from the floor into the bag. The body has 41 "/" fields in the
    ''' fixed order below, from the name at index 0 to the equip type at index 40. ProcessBagItems
    ''' and ProcessEquipment read the same layout, so a change to it must be made in all three.
    ''' </summary>
    Public Sub ProcessPickupItem(ByVal Packet As String)
        Dim body As String
        body = EDCode.DecodePacketBody(Packet)
        Dim bodyarray() As String
        bodyarray = Split(body, "/")

        Dim LinkBuffer As Short
        Dim Name As String
        Dim Type As ItemType
        Dim NameIcon As Short
        Dim Icon1 As Short
        Dim Icon2 As Short
        Dim Icon3 As Short
        Dim Icon4 As Short
        Dim Physical_Level As Short
        Dim Magic_Level As Short
        Dim Efficiency_Level As Short
        Dim Holy_Level As Short
        Dim Ac_Start As Short
        Dim Ac_End As Short
        Dim Dc_Start As Short
        Dim DcEnd As Short
        Dim Mc_Start As Short
        Dim McEnd As Short
        Dim Sc_Start As Short
        Dim ScEnd As Short
        Dim Hit_Balnce As Short
        Dim step_balence As Short
        Dim Avoiding As Short
        Dim Agility As Short
        Dim Lucky As Short
        Dim Accuracy As Short
        Dim HP As Short
        Dim MP As Short
        Dim Weight As Short
        Dim Hand_Weight As Short
        Dim Wear_Weight As Short
        Dim Hand_Count As Short

        Dim Color As Short

        Dim Material As Short
        Dim Dura As Short
        Dim NeedType As NeedTypes
        Dim NeedLevel As Short
        Dim Reserved As Short

        Dim DuraMax As Integer
        Dim AC As Integer
        Dim Id As Long
        Dim EquipType As EquipType
        Dim i As Integer = 0
        Name = bodyarray(i)
        i += 1
        Type = bodyarray(i)
        i += 1
        NameIcon = bodyarray(i)
        i += 1
        Icon1 = bodyarray(i)
        i += 1
        Icon2 = bodyarray(i)
        i += 1
        Icon3 = bodyarray(i)
        i += 1
        Icon4 = bodyarray(i)
        i += 1
        Physical_Level = bodyarray(i)
        i += 1
        Magic_Level = bodyarray(i)
        i += 1
        Efficiency_Level = bodyarray(i)
        i += 1
        Holy_Level = bodyarray(i)
        i += 1
        Ac_Start = bodyarray(i)
        i += 1
        Ac_End = bodyarray(i)
        i += 1
        Dc_Start = bodyarray(i)
        i += 1
        DcEnd = bodyarray(i)
        i += 1
        Mc_Start = bodyarray(i)
        i += 1
        McEnd = bodyarray(i)
        i += 1
        Sc_Start = bodyarray(i)
        i += 1
        ScEnd = bodyarray(i)
        i += 1
        HP = bodyarray(i)
        i += 1
        MP = bodyarray(i)
        i += 1
        Hit_Balnce = bodyarray(i)
        i += 1
        step_balence = bodyarray(i)
        i += 1
        Avoiding = bodyarray(i)
        i += 1
        Agility = bodyarray(i)
        i += 1
        Lucky = bodyarray(i)
        i += 1
        Accuracy = bodyarray(i)
        i += 1
        Weight = bodyarray(i)
        i += 1
        Hand_Weight = bodyarray(i)
        i += 1
        Wear_Weight = bodyarray(i)
        i += 1
        Hand_Count = bodyarray(i)
        i += 1
        Color = bodyarray(i)
        i += 1
        Material = bodyarray(i)
        i += 1
        Dura = bodyarray(i)
        i += 1
        NeedType = bodyarray(i)
        i += 1
        NeedLevel = bodyarray(i)
        i += 1
        Reserved = bodyarray(i)
        i += 1
        DuraMax = bodyarray(i)
        i += 1
        AC = bodyarray(i)
        i += 1
        ' Id, at index 39, is the key used both to remove the floor item and to file the new bag
        ' entry.
        Id = bodyarray(i)
        i += 1
        EquipType = bodyarray(i)

        Dim Physical_EquipType As Short
        Dim Magic_EquipType As Short
        Dim Efficiency_EquipType As Short
        Dim Holy_EquipType As Short


        ' NeedType decides which of four requirement values receives NeedLevel, and the other
        ' three stay 0. For example, NeedType 1 with NeedLevel 22 gives a magic requirement of 22
        ' and 0 for the rest. Type 4 puts NeedLevel into LinkBuffer instead, and any other type
        ' leaves all of them at 0.
        Select Case NeedType
            Case 0
                Physical_EquipType = NeedLevel
            Case 1
                Magic_EquipType = NeedLevel
            Case 2
                Efficiency_EquipType = NeedLevel
            Case 3
                Holy_EquipType = NeedLevel
            Case 4
                LinkBuffer = NeedLevel
        End Select
        RemoveFloorItem(Id)
        AddInventoryItem(Icon4, Id, Name, Type, Physical_Level, Holy_Level, _
                         Ac_Start, Ac_End, Dc_Start, DcEnd, _
                         Mc_Start, McEnd, Sc_Start, ScEnd, HP, _
                         Icon3, LinkBuffer, Magic_Level, Physical_EquipType, Holy_EquipType, Efficiency_EquipType, Magic_EquipType, _
                         NameIcon, DuraMax, AC, Icon1, step_balence, Lucky, MP, Agility, Wear_Weight, Hand_Count, Color, _
                         Efficiency_Level, Material, Icon2, Weight, Hand_Weight, Accuracy, Dura)

    End Sub

    ''' <summary>
    ''' Server confirmation of a drop. nRecog is the item ID, wParam and wTag the cell, wSeries the
    ''' shape, and the body is passed unchanged to AddFloorItem. The bag entry is removed and
    ''' HoldingItem cleared before the item is placed on the floor.
    ''' </summary>
    Public Sub ProcessDropItem(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Dim body As String
        body = EDCode.DecodePacketBody(Packet)
        Dim nid As Long
        Dim x As Integer
        Dim y As Integer
        Dim shape As Integer
        nid = head.nRecog
        x = head.wParam
        y = head.wTag
        shape = head.wSeries

        RemoveItem(nid)

        HoldingItem = False

        AddFloorItem(nid, x, y, body, shape)
    End Sub

    ''' <summary>
    ''' Touches only the floor list; the inventory is not changed.
    ''' </summary>
    Public Sub ProcessRemoveDropItem(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Dim nid As Long
        nid = head.nRecog
        RemoveFloorItem(nid)
    End Sub

    ''' <summary>
    ''' Removes the inventory entry named by nRecog without placing anything on the floor, unlike
    ''' ProcessDropItem.
    ''' </summary>
    Public Sub ProcessDeleteItem(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Dim nid As Long
        nid = head.nRecog

        RemoveItem(nid)
    End Sub

    ''' <summary>
    ''' Only the item ID from nRecog is passed; this form of AddEquipItem takes no slot, unlike the
    ''' call in ProcessEquipment.
    ''' </summary>
    Public Sub ProcessWearItem(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Dim ID As Long
        ID = head.nRecog
        AddEquipItem(ID)
    End Sub

    ''' <summary>
    ''' nRecog names the worn item to remove; the bag is not touched here.
    ''' </summary>
    Public Sub ProcessTakeOffItem(ByVal Packet As String)
        Dim head As EDCode.Header
        head = EDCode.DecodePacketHeader(Packet)
        Dim nid As Long
        nid = head.nRecog
        RemoveEquipItem(nid)
    End Sub

    ''' <summary>
    ''' Adds one bag item per message, using the same 41-field layout as ProcessPickupItem, and
    ''' leaves the floor list alone.
    ''' </summary>
    Public Sub ProcessBagItems(ByVal Packet As String)
        Dim body As String
        body = EDCode.DecodePacketBody(Packet)
        Dim LinkBuffer As Short
        Dim Name As String
        Dim Type As ItemType
        Dim NameIcon As Short
        Dim Icon1 As Short
        Dim Icon2 As Short
        Dim Icon3 As Short
        Dim Icon4 As Short
        Dim Physical_Level As Short
        Dim Magic_Level As Short
        Dim Efficiency_Level As Short
        Dim Holy_Level As Short
        Dim Ac_Start As Short
        Dim Ac_End As Short
        Dim Dc_Start As Short
        Dim DcEnd As Short
        Dim Mc_Start As Short
        Dim McEnd As Short
        Dim Sc_Start As Short
        Dim ScEnd As Short
        Dim Hit_Balnce As Short
        Dim step_balence As Short
        Dim Avoiding As Short
        Dim Agility As Short
        Dim Lucky As Short
        Dim Accuracy As Short
        Dim HP As Short
        Dim MP As Short
        Dim Weight As Short
        Dim Hand_Weight As Short
        Dim Wear_Weight As Short
        Dim Hand_Count As Short

        Dim Color As Short

        Dim Material As Short
        Dim Dura As Short
        Dim NeedType As NeedTypes
        Dim NeedLevel As Short
        Dim Reserved As Short

        Dim DuraMax As Integer
        Dim AC As Integer
        Dim Id As Long
        Dim EquipType As EquipType

        Dim bodyarray() As String
        bodyarray = Split(body, "/")

        Dim i As Integer = 0
        Name = bodyarray(i)
        i += 1
        Type = bodyarray(i)
        i += 1
        NameIcon = bodyarray(i)
        i += 1
        Icon1 = bodyarray(i)
        i += 1
        Icon2 = bodyarray(i)
        i += 1
        Icon3 = bodyarray(i)
        i += 1
        Icon4 = bodyarray(i)
        i += 1
        Physical_Level = bodyarray(i)
        i += 1
        Magic_Level = bodyarray(i)
        i += 1
        Efficiency_Level = bodyarray(i)
        i += 1
        Holy_Level = bodyarray(i)
        i += 1
        Ac_Start = bodyarray(i)
        i += 1
        Ac_End = bodyarray(i)
        i += 1
        Dc_Start = bodyarray(i)
        i += 1
        DcEnd = bodyarray(i)
        i += 1
        Mc_Start = bodyarray(i)
        i += 1
        McEnd = bodyarray(i)
        i += 1
        Sc_Start = bodyarray(i)
        i += 1
        ScEnd = bodyarray(i)
        i += 1
        HP = bodyarray(i)
        i += 1
        MP = bodyarray(i)
        i += 1
        Hit_Balnce = bodyarray(i)
        i += 1
        step_balence = bodyarray(i)
        i += 1
        Avoiding = bodyarray(i)
        i += 1
        Agility = bodyarray(i)
        i += 1
        Lucky = bodyarray(i)
        i += 1
        Accuracy = bodyarray(i)
        i += 1
        Weight = bodyarray(i)
        i += 1
        Hand_Weight = bodyarray(i)
        i += 1
        Wear_Weight = bodyarray(i)
        i += 1
        Hand_Count = bodyarray(i)
        i += 1
        Color = bodyarray(i)
        i += 1
        Material = bodyarray(i)
        i += 1
        Dura = bodyarray(i)
        i += 1
        NeedType = bodyarray(i)
        i += 1
        NeedLevel = bodyarray(i)
        i += 1
        Reserved = bodyarray(i)
        i += 1
        DuraMax = bodyarray(i)
        i += 1
        AC = bodyarray(i)
        i += 1
        Id = bodyarray(i)
        i += 1
        EquipType = bodyarray(i)

        Dim physical_equipType As Short
        Dim magic_equipType As Short
        Dim efficiency_equipType As Short
        Dim holy_equipType As Short


        ' Same NeedType mapping as in ProcessPickupItem: one requirement gets NeedLevel and the
        ' rest stay 0.
        Select Case NeedType
            Case 0
                physical_equipType = NeedLevel
            Case 1
                magic_equipType = NeedLevel
            Case 2
                efficiency_equipType = NeedLevel
            Case 3
                holy_equipType = NeedLevel
            Case 4
                LinkBuffer = NeedLevel
        End Select

        AddInventoryItem(Icon4, Id, Name, Type, Physical_Level, Holy_Level, _
                         Ac_Start, Ac_End, Dc_Start, DcEnd, _
                         Mc_Start, McEnd, Sc_Start, ScEnd, HP, _
                         Icon3, LinkBuffer, Magic_Level, physical_equipType, holy_equipType, efficiency_equipType, magic_equipType, _
                         NameIcon, DuraMax, AC, Icon1, step_balence, Lucky, MP, Agility, Wear_Weight, Hand_Count, Color, _
                         Efficiency_Level, Material, Icon2, Weight, Hand_Weight, Accuracy, Dura)

    End Sub

    ''' <summary>
    ''' Adds one worn item. Header nRecog gives the slot, and that value, not the body's own equip
    ''' type at index 40, is what AddEquipItem receives. The rest of the body follows the 41-field
    ''' item layout.
    ''' </summary>
    Public Sub ProcessEquipment(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)


        Dim LinkBuffer As Short
        Dim Name As String
        Dim Type As ItemType
        Dim NameIcon As Short
        Dim Icon1 As Short
        Dim Icon2 As Short
        Dim Icon3 As Short
        Dim Icon4 As Short
        Dim Physical_Level As Short
        Dim Magic_Level As Short
        Dim Efficiency_Level As Short
        Dim Holy_Level As Short
        Dim Ac_Start As Short
        Dim Ac_End As Short
        Dim Dc_Start As Short
        Dim DcEnd As Short
        Dim Mc_Start As Short
        Dim McEnd As Short
        Dim Sc_Start As Short
        Dim ScEnd As Short
        Dim Hit_Balnce As Short
        Dim step_balence As Short
        Dim Avoiding As Short
        Dim Agility As Short
        Dim Lucky As Short
        Dim Accuracy As Short
        Dim HP As Short
        Dim MP As Short
        Dim Weight As Short
        Dim Hand_Weight As Short
        Dim Wear_Weight As Short
        Dim Hand_Count As Short

        Dim Color As Short

        Dim Material As Short
        Dim Dura As Short
        Dim NeedType As NeedTypes
        Dim NeedLevel As Short
        Dim Reserved As Short

        Dim DuraMax As Integer
        Dim AC As Integer
        Dim Id As Long
        Dim EquipType As EquipType
        Dim EquipType2 As EquipType = head.nRecog
        Dim bodyarray() As String
        bodyarray = Split(body, "/")

        Dim i As Integer = 0
        Name = bodyarray(i)
        i += 1
        Type = bodyarray(i)
        i += 1
        NameIcon = bodyarray(i)
        i += 1
        Icon1 = bodyarray(i)
        i += 1
        Icon2 = bodyarray(i)
        i += 1
        Icon3 = bodyarray(i)
        i += 1
        Icon4 = bodyarray(i)
        i += 1
        Physical_Level = bodyarray(i)
        i += 1
        Magic_Level = bodyarray(i)
        i += 1
        Efficiency_Level = bodyarray(i)
        i += 1
        Holy_Level = bodyarray(i)
        i += 1
        Ac_Start = bodyarray(i)
        i += 1
        Ac_End = bodyarray(i)
        i += 1
        Dc_Start = bodyarray(i)
        i += 1
        DcEnd = bodyarray(i)
        i += 1
        Mc_Start = bodyarray(i)
        i += 1
        McEnd = bodyarray(i)
        i += 1
        Sc_Start = bodyarray(i)
        i += 1
        ScEnd = bodyarray(i)
        i += 1
        HP = bodyarray(i)
        i += 1
        MP = bodyarray(i)
        i += 1
        Hit_Balnce = bodyarray(i)
        i += 1
        step_balence = bodyarray(i)
        i += 1
        Avoiding = bodyarray(i)
        i += 1
        Agility = bodyarray(i)
        i += 1
        Lucky = bodyarray(i)
        i += 1
        Accuracy = bodyarray(i)
        i += 1
        Weight = bodyarray(i)
        i += 1
        Hand_Weight = bodyarray(i)
        i += 1
        Wear_Weight = bodyarray(i)
        i += 1
        Hand_Count = bodyarray(i)
        i += 1
        Color = bodyarray(i)
        i += 1
        Material = bodyarray(i)
        i += 1
        Dura = bodyarray(i)
        i += 1
        NeedType = bodyarray(i)
        i += 1
        NeedLevel = bodyarray(i)
        i += 1
        Reserved = bodyarray(i)
        i += 1
        DuraMax = bodyarray(i)
        i += 1
        AC = bodyarray(i)
        i += 1
        Id = bodyarray(i)
        i += 1
        EquipType = bodyarray(i)

        Dim Physical_EquipType As Short
        Dim Magic_EquipType As Short
        Dim Efficiency_EquipType As Short
        Dim Holy_EquipType As Short

        Select Case NeedType
            Case 0
                Physical_EquipType = NeedLevel
            Case 1
                Magic_EquipType = NeedLevel
            Case 2
                Efficiency_EquipType = NeedLevel
            Case 3
                Holy_EquipType = NeedLevel
            Case 4
                LinkBuffer = NeedLevel
        End Select

        ' Arguments follow AddInventoryItem's order, with the header's slot added in front.
        AddEquipItem(EquipType2, Icon4, Id, Name, Type, Physical_Level, Holy_Level, _
                     Ac_Start, Ac_End, Dc_Start, DcEnd, _
                     Mc_Start, McEnd, Sc_Start, ScEnd, HP, _
                     Icon3, LinkBuffer, Magic_Level, Physical_EquipType, Holy_EquipType, Efficiency_EquipType, Magic_EquipType, _
                     NameIcon, DuraMax, AC, Icon1, step_balence, Lucky, MP, Agility, Wear_Weight, Hand_Count, Color, _
                     Efficiency_Level, Material, Icon2, Weight, Hand_Weight, Accuracy, Dura)

    End Sub

    ''' <summary>
    ''' Updates how a player looks. The body fields are weapon shape, clothing shape, hair and
    ''' Reved. For the player's own ID only the two shapes and hair are stored; Reved and the slot
    ''' Exist flags are left alone. For anyone else, a shape of 0 marks its slot empty and any other
    ''' value marks it filled.
    ''' </summary>
    Public Sub ProcessPlayerLooksChanged(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)


        Dim bodyarray() As String
        bodyarray = Split(body, "/")
        Dim PlayerID, weaponShape, Shape, Hair As Integer
        Dim Reved As Boolean
        PlayerID = head.nRecog
        weaponShape = bodyarray(0)
        Shape = bodyarray(1)
        Hair = bodyarray(2)
        Reved = Trim(bodyarray(3))
        ' Field 0 is the weapon's look (slot 12), field 1 the clothing's (slot 11).
        If PlayerID = Actor.PlayerID Then
            Actor.EquipItem(12).Shape = weaponShape
            Actor.EquipItem(11).Shape = Shape
            Actor.Hair = Hair
            Exit Sub
        End If
        ' A look change for a player whose table entry does not exist is ignored.
        If Not Player(PlayerGameIndex(PlayerID)).Exist Then Exit Sub

        Player(PlayerGameIndex(PlayerID)).EquipItem(12).Shape = weaponShape
        If weaponShape <> 0 Then
            Player(PlayerGameIndex(PlayerID)).EquipItem(12).Exist = True
        Else
            Player(PlayerGameIndex(PlayerID)).EquipItem(12).Exist = False
        End If

        Player(PlayerGameIndex(PlayerID)).EquipItem(11).Shape = Shape
        If Shape <> 0 Then
            Player(PlayerGameIndex(PlayerID)).EquipItem(11).Exist = True
        Else
            Player(PlayerGameIndex(PlayerID)).EquipItem(11).Exist = False
        End If

        Player(PlayerGameIndex(PlayerID)).Hair = Hair
        Player(PlayerGameIndex(PlayerID)).Reved = Reved
    End Sub

    ''' <summary>
    ''' Body: ID, flag, HP, MP, MaxHP, MaxMP and poison. Only HP and MaxHP are applied, to
    ''' ChangePlayerHPMP slots 0 and 1; the other fields are parsed and dropped.
    ''' </summary>
    Public Sub ProcessPlayerStatsChanged(ByVal Packet As String)
        Dim body As String
        body = EDCode.DecodePacketBody(Packet)
        Dim bodyarray() As String
        bodyarray = Split(body, "/")
        Dim Pos As Integer
        Dim PlayerID As Integer
        Dim Flag As Byte
        Dim MaxHP As Integer
        Dim HP As Integer
        Dim MP As Integer
        Dim MaxMP As Integer
        Dim Poison As Poisons

        PlayerID = bodyarray(Pos) : Pos += 1
        Flag = bodyarray(Pos) : Pos += 1
        HP = bodyarray(Pos) : Pos += 1
        MP = bodyarray(Pos) : Pos += 1
        MaxHP = bodyarray(Pos) : Pos += 1
        MaxMP = bodyarray(Pos) : Pos += 1
        Poison = bodyarray(Pos)

        ChangePlayerHPMP(PlayerID, 0, HP)
        ChangePlayerHPMP(PlayerID, 1, MaxHP)
    End Sub

    ''' <summary>
    ''' Moves the player after a teleport. The body is "file/name", and the header gives the ID in
    ''' nRecog, the target cell in wParam and wTag, and the map light in wSeries. Only a teleport
    ''' for the player's own ID does anything. On the same map file only the position and collision
    ''' tile change. A different file follows ProcessNewMap's path, clearing the map and raising
    ''' StackLoadMap, but keeps the existing PlayerID.
    ''' </summary>
    Public Sub ProcessTeleport(ByVal Packet As String)
        Dim head As EDCode.Header
        Dim body As String
        head = EDCode.DecodePacketHeader(Packet)
        body = EDCode.DecodePacketBody(Packet)
        Dim Mapname As String
        Dim MapFilename As String
        Mapname = GetTok(body, 1, "/")
        MapFilename = GetTok(body, 0, "/")
        If head.nRecog = Actor.PlayerID Then 'Teleport
            ' Maps are compared by file name, not by display name.
            If Actor.MapFileName = MapFilename Then
                Actor.X = head.wParam
                Actor.Y = head.wTag
                Actor.CordX = Actor.X
                Actor.CordY = Actor.Y
                AddTilePlayerCollsion(Actor.X, Actor.Y)
            Else
                ClearMap()
                Actor.X = head.wParam
                Actor.Y = head.wTag
                Actor.CordX = Actor.X
                Actor.CordY = Actor.Y
                AddTilePlayerCollsion(Actor.X, Actor.Y)
                Actor.MapLight = head.wSeries
                Actor.MapFileName = MapFilename
                Actor.MapName = Mapname

                StackLoadMap = True
            End If
        Else
            'Someone else is teleporting
        End If
    End Sub
#End Region

End Module
