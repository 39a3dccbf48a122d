''' <summary>
''' Runs the client's side of a three-stage network conversation (login server, character-select
''' server, game server) over one shared SocketClient. Incoming bytes are read as ASCII text. A
''' buffer holding ":/" is cut into pieces that go back to the socket one by one. Any other buffer
''' has its header decoded and is dispatched by wIdent to a Process* handler, which updates the
''' shared Actor, Config and screen globals. The public macros check user input locally and send
''' requests through Packets. Moving between servers depends on call order: a handler sets a scene
''' flag, disconnects, points the socket at a new host and port, and reconnects, and
''' Socket_onConnect then reads that flag to decide what to send next.
''' </summary>
Module modClient

#Region " Socket Client "
    ''' <summary>
    ''' One socket object serves all three servers: its RemoteHost and RemotePort are changed in
    ''' place between connections. WithEvents is what lets the Handles clauses below receive its
    ''' events.
    ''' </summary>
    Public WithEvents Socket As New SocketClient
    ' Socket Event Handlers
    Private Sub Socket_onDataArrival(ByVal sData() As Byte, ByVal iTotalBytes As Integer, ByVal sNow As String) Handles Socket.onDataArrival

        ' ASCII decoding turns every byte above 127 into "?", so all parsing below works on 7-bit
        ' text.
        Dim sPacket As String = System.Text.Encoding.ASCII.GetString(sData)

        ' A buffer containing ":/" is treated as several packets joined together and is not
        ' dispatched here. Only the pieces handed to Socket.SplitDataSend move on.
        If sPacket.Contains(":/") Then
            Dim tret As Integer = 0
            Dim tSplitData As String
            ' Pieces are split out of the buffer one by one until a "failure" token ends the
            ' loop.
            Do
                ' The loop's only exit is the "failure" token, so it relies on GetTok returning
                ' that value once tret passes the last piece.
                tSplitData = LoadTextures.GetTok(sPacket, tret, ":/")
                If tSplitData = "failure" Then
                    Exit Sub
                Else
                    ' Splitting removes the delimiter, so a ":" is put back on every piece. For
                    ' example, pieces "X" and "Y" go out as "X:" and "Y:".
                    tSplitData = tSplitData + ":"
                    Socket.SplitDataSend(tSplitData)
                    tret += 1
                End If
            Loop
        Else
            ' The header's wIdent picks the handler. For the failure idents, nRecog carries the
            ' reason code. An ident with no Case is dropped with no message.
            Dim Msg As EDCode.Header = EDCode.DecodePacketHeader(sPacket)

            Select Case Msg.wIdent
                Case 109
                    ProcessClientVersion(sPacket)

                Case 101
                    ProcessLogin()

                Case 100
                    ProcessLoginFail(Msg.nRecog)

                Case 103
                    ProcessNewAcountFail(Msg.nRecog)

                Case 104
                    ShowMessage("Account successfully created, you can now log in.", MessageStyle.OkOnly)
                    ChangeBackMode = True
                    ChangeBackLink = 0

                Case 107
                    ShowMessage("Password changed sucessfully.", MessageStyle.OkOnly)

                Case 106
                    ProcessChangePasswordFail(Msg.nRecog)

                Case 111
                    ProcessGoSelChar(sPacket)

                Case 114
                    ProcessGotChars(sPacket)

                Case 113
                    ShowMessage("Failed to retrive characters.", MessageStyle.OkOnly)

                Case 116
                    ProcessNewChr()

                Case 117
                    ProcessNewChrFail(Msg.nRecog)

                Case 119
                    ProcessDelChar()

                Case 120
                    ProcessDelCharFail(Msg.nRecog)

                Case 122
                    ProcessStartPlay(sPacket)

                Case 123
                    ShowMessage("Failed to enter server.", MessageStyle.OkOnly)

                Case 125
                    ProcessNotice(sPacket)

                Case 126
                    ProcessNoticeFail()

                Case 131
                    ProcessNewMap(sPacket)

                Case 132
                    ProcessCharStatus(sPacket)

                Case 133
                    ProcessCharStats(sPacket)

                Case 134
                    ProcessChatMessage(sPacket)

                Case 128
                    ProcessGoGame(sPacket)

                Case 147
                    ProcessMove(sPacket)

                Case 141
                    ProcessTurn()

                Case 142
                    ProcessTurnFail()

                Case 146
                    ProcessPlayerAppear(sPacket)

                Case 145
                    ProcessPlayerDisappear(sPacket)

                Case 148
                    ProcessMoveFail(sPacket)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only a message is shown. Connected and the scene flags keep their values.
    ''' </summary>
    Private Sub Socket_onDisconnect(ByVal sNow As String) Handles Socket.onDisconnect
        ShowMessage("Connection Closed...", MessageStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' The branches are tested in order. LoginScene starts True, so the first connection takes the
    ''' login branch. Each branch clears its own flag, and ProcessGoSelChar or ProcessStartPlay sets
    ''' the next flag just before reconnecting. If no flag is set, a connect sends nothing.
    ''' </summary>
    Private Sub Socket_onConnect(ByVal sNow As String) Handles Socket.onConnect
        ' If this is the login scene being connected to then play the music
        If LoginScene = True Then
            Connected = True
            LoadMusic(MusicWhich.Login, "Log-in-long2")
            Background = 0
            LoginScene = False
        ElseIf SelCharScene = True Then
            SelCharScene = False
            ' Login Successful! Lets go to the server etc..
            Screen = 0
            Background = 1
            ' Set up music
            StopMusic(MusicWhich.Login)
            LoadMusic(MusicWhich.SelChar, "sellect-loop2")
            ShowMessage("Welcome to MIR Unleashed! MIR Unleashed was created by Jamie Sample and" & vbNewLine _
                        & "Robin Example. You are currently playing on server: '" & Config.ServerName & "'.", MessageStyle.OkOnly)
            ' This sends the Username and Password stored by Login together with the certification
            ' that ProcessGoSelChar took from the login server's nRecog. Login must therefore have
            ' run on this session before this point.
            Packets.SendQueryChar(Actor.Username, Actor.Password, Actor.Certification)
        ElseIf PlayScene = True Then
            ' The reply to the notice request is dispatched as ident 125 (ProcessNotice) or 126
            ' (ProcessNoticeFail).
            PlayScene = False
            StopMusic(MusicWhich.SelChar)
            ' goes to GoGame
            Packets.SendRequestNotice()
        End If
    End Sub

    Private Sub Socket_onTimeOut(ByVal sNow As String) Handles Socket.onTimeOut
        ShowMessage("Connection Closed...", MessageStyle.OkOnly)
    End Sub

    ' Variables
    Private LoginScene As Boolean = True
    ''' <summary>
    ''' Set by ProcessGoSelChar just before reconnecting, and cleared again by Socket_onConnect.
    ''' </summary>
    Private SelCharScene As Boolean
    ''' <summary>
    ''' Set by ProcessStartPlay just before reconnecting, and cleared again by Socket_onConnect.
    ''' </summary>
    Private PlayScene As Boolean

    ''' <summary>
    ''' This is the entry point for the whole chain. LoginScene is already True, so the connect
    ''' event that follows takes the login branch.
    ''' </summary>
    Public Sub StartClient()
        Socket.RemoteHost = Config.LoginIP
        Socket.RemotePort = Config.LoginPort
        Socket.Connect()
    End Sub

#End Region

#Region " Connection Macros "

    ''' <summary>
    ''' Both fields must be non-empty and at least 6 characters long. The checks are done locally
    ''' before anything is sent. A too-short value gets the same text the server's code 0 produces.
    ''' The credentials are saved on Actor before sending because Socket_onConnect and CreateNewChar
    ''' reuse them later.
    ''' </summary>
    Public Sub Login(ByVal LoginID As String, ByVal Password As String)
        ' Send the server a login request
        If LoginID = "" Or Password = "" Then
            ShowMessage("Please enter a Username and Password.", MessageStyle.OkOnly)
            Exit Sub
        Else
            ' Example: ID "player" and password "secret" (6 characters each) are sent. ID "playr"
            ' (5 characters) stops here and sends nothing.
            If Len(LoginID) < 6 Or Len(Password) < 6 Then
                ShowMessage("Incorrect Username or Password.", MessageStyle.OkOnly)
                Exit Sub
            Else
                Actor.Username = LoginID
                Actor.Password = Password
                Packets.SendLogin(LoginID, Password)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order and stop at the first failure, so the user sees one message
    ''' at a time. Nothing is sent unless every check passes. The server replies with ident 104 on
    ''' success, or 103, which goes to ProcessNewAcountFail.
    ''' </summary>
    Public Sub CreateAccount(ByVal LoginID As String, ByVal Password As String, ByVal UserName As String, ByVal SecretNumber As String, ByVal Question1 As String, ByVal Answer1 As String, ByVal Email As String, ByVal Birthday As String)
        ' This will create a new account on the server
        Dim BlankText As String = ""
        ' Check that the login name has no spaces
        If LoginID.Contains(" ") Then
            ShowMessage("Your Account(ID) cannot contain spaces", MessageStyle.OkOnly)
            Exit Sub
        End If
        ' Check for valid login name
        If Len(LoginID) <= 5 Then
            ShowMessage("Account(ID) must be at least 6 characters long.", MessageStyle.OkOnly)
            Exit Sub
        End If
        ' Check for valid Password
        If Len(Password) <= 5 Then
            ShowMessage("Password must be at least 6 characters long.", MessageStyle.OkOnly)
            Exit Sub
        End If

        ' Check if something was put in for user name, secret number... etc...
        If BlankText = UserName Then
            ShowMessage("Please enter your name.", MessageStyle.OkOnly)
            Exit Sub
        End If
        If BlankText = SecretNumber Then
            ShowMessage("Please enter a secret number.", MessageStyle.OkOnly)
            Exit Sub
        End If
        If BlankText = Question1 Then
            ShowMessage("Please enter a secret question.", MessageStyle.OkOnly)
            Exit Sub
        End If
        If BlankText = Answer1 Then
            ShowMessage("Please enter a the answer to your secret question.", MessageStyle.OkOnly)
            Exit Sub
        End If
        If BlankText = Email Then
            ShowMessage("Please enter your Email address.", MessageStyle.OkOnly)
            Exit Sub
        End If
        If BlankText = Birthday Then
            ShowMessage("Please enter your birthday.", MessageStyle.OkOnly)
            Exit Sub
        End If

        ' Check If the email address contains an @ sign... and at least 6 chars long
        If Not Email.Contains("@") Or Len(Email) < 6 Then
            ShowMessage("Please enter a valid e-mail address.", MessageStyle.OkOnly)
            Exit Sub
        End If

        ' Check the secret number only contains numbers (if all are numbers or not)
        If Not IsNumeric(SecretNumber) Then
            ShowMessage("Secret number can only contain numbers not letters.", MessageStyle.OkOnly)
            Exit Sub
        End If

        ' Check secret number is at least 8 numbers
        If Len(SecretNumber) < 8 Then
            ShowMessage("Secret number must be 8 numbers long.", MessageStyle.OkOnly)
            Exit Sub
        End If

        ' Make sure that the / or \ doesn't mess up the birthday (can effect some messaging things)
        Birthday = Replace(Birthday, "/", "-")
        Birthday = Replace(Birthday, "\", "-")
        Birthday = Replace(Birthday, ".", "-")

        ' At this point everything should be fine for sending the packet.
        Packets.SendCreateAccount(LoginID, Password, UserName, SecretNumber, Question1, Answer1, Email, Birthday)
    End Sub

    ''' <summary>
    ''' No local checks are made. The reply is ident 107 (success message) or 106
    ''' (ProcessChangePasswordFail).
    ''' </summary>
    Public Sub ChangePassword(ByVal LoginID As String, ByVal OldPassword As String, ByVal NewPassword As String)
        Packets.SendChangePassword(LoginID, OldPassword, NewPassword)
    End Sub

    ''' <summary>
    ''' Called from ProcessLogin with Config.ServerName once the login succeeds.
    ''' </summary>
    Public Sub SelectServer(ByVal ServerName As String)
        Packets.SendSelectServer(ServerName)
    End Sub

    ''' <summary>
    ''' Names from 5 to 10 characters inclusive are sent. For example, "Abcd" (4) is refused,
    ''' "Abcdefghij" (10) is sent, and 11 characters is refused. The request also carries
    ''' Actor.Username, which Login set earlier.
    ''' </summary>
    Public Sub CreateNewChar(ByVal Name As String, ByVal Hair As Integer, ByVal Class1 As Integer, ByVal Gender As Integer)
        ' This will create a new character to play with
        If Len(Name) < 5 Then
            ShowMessage("Your characters name must be at least 5 characters in length.", MessageStyle.OkOnly)
        ElseIf Len(Name) > 10 Then
            ShowMessage("Your characters name must be shorter than 10 characters.", MessageStyle.OkOnly)
        Else
            Packets.SendCreateChar(Actor.Username, Name, Hair, Class1, Gender)
        End If
    End Sub

    Public Sub DeleteChar(ByVal Name As String)
        ' This will delete a character permanently
        Packets.SendDeleteChar(Name)
    End Sub

    ''' <summary>
    ''' Nothing is sent while CharCount is 0. CharNewSelect 0 or 1 copies that slot's name into
    ''' Actor.Name. Any other value leaves Actor.Name as it was but still sends the request. The
    ''' reply is ident 122 (ProcessStartPlay) or 123 (failure message).
    ''' </summary>
    Public Sub StartPlay()
        ' This will start the game with the selected player
        If Actor.CharCount = 0 Then
            Exit Sub
        Else
            ' Select the correct player
            Select Case CharNewSelect
                Case 0
                    Actor.Name = Actor.Character1.Name
                Case 1
                    Actor.Name = Actor.Character2.Name
            End Select
            Packets.SendStartPlay()
        End If
    End Sub

    ''' <summary>
    ''' Background is set before the request goes out. ProcessGoGame sets it to the same value
    ''' again, together with Screen = 1.
    ''' </summary>
    Public Sub GoGame()
        ' This will let you go into the game, loading the client
        Background = 4
        Packets.SendGoGame()
    End Sub

    ''' <summary>
    ''' The decoded body is sent straight back as the client version string, with no comparison made
    ''' on this side.
    ''' </summary>
    Public Sub ProcessClientVersion(ByVal Packet As String)
        Dim TheirVersion As String = EDCode.DecodePacketBody(Packet)
        Packets.SendClientVersion(TheirVersion)
    End Sub

    Public Sub ProcessLogin()
        ' Get the account to select a character from
        SelectServer(Config.ServerName)
    End Sub

    ''' <summary>
    ''' Codes outside 0 to 3 show no message.
    ''' </summary>
    Public Sub ProcessLoginFail(ByVal ErrorNumber As Integer)
        'Login Fail header Recog numbers
        'This will be set automatically by the server
        'Do not send out recog numbers manually ingame!
        Select Case ErrorNumber
            Case 0 : ShowMessage("Incorrect Username or Password.", MessageStyle.OkOnly) 'password wrong as well
            Case 1 : ShowMessage("Account Locked.", MessageStyle.OkOnly)
            Case 2 : ShowMessage("Account Banned.", MessageStyle.OkOnly)
            Case 3 : ShowMessage("Unknown Error", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' Codes outside 0 to 2 show no message.
    ''' </summary>
    Public Sub ProcessNewAcountFail(ByVal ErrorNumber As Integer)
        'New Account Fail header Recog numbers
        'This will be set automatically by the server
        'Do not send out recog numbers manually ingame!
        Select Case ErrorNumber
            Case 0 : ShowMessage("Account already exists.", MessageStyle.OkOnly)
            Case 1 : ShowMessage("Account creation blocked.", MessageStyle.OkOnly)
            Case 2 : ShowMessage("Unknown Error", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' Only codes 0 and 1 show a message.
    ''' </summary>
    Public Sub ProcessChangePasswordFail(ByVal ErrorNumber As Integer)
        Select Case ErrorNumber
            Case 0 : ShowMessage("Incorrect Username or Password.", MessageStyle.OkOnly)
            Case 1 : ShowMessage("Account Locked.", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' The body is "host/port" for the character-select server. The header's nRecog becomes
    ''' Actor.Certification, which Socket_onConnect sends with the character query after the
    ''' reconnect.
    ''' </summary>
    Public Sub ProcessGoSelChar(ByVal Packet As String)
        Dim listOfServers As String = EDCode.DecodePacketBody(Packet)
        Dim Msg As EDCode.Header = EDCode.DecodePacketHeader(Packet)

        ' Certification number
        Actor.Certification = Msg.nRecog

        ' Select ip & port & set them up on the config
        SelChrIP = LoadTextures.GetTok(listOfServers, 0, "/")
        SelChrPort = LoadTextures.GetTok(listOfServers, 1, "/")
        ' The address is stored both in module variables and on Config. The module variables are
        ' what the socket is pointed at below.
        Config.SelChrIP = SelChrIP
        Config.SelChrPort = SelChrPort

        ' Close the login scene socket and connect to the main server
        Socket.Disconnect()
        Socket.RemoteHost = SelChrIP
        Socket.RemotePort = SelChrPort
        ' The character query is sent from Socket_onConnect once the connection is made.
        SelCharScene = True
        ' SelCharScene was set before this call. That is what makes the coming connect event take
        ' the select branch and send SendQueryChar.
        Socket.Connect()
    End Sub

    ''' <summary>
    ''' The header's nRecog is the character count. The body holds one record per character, each
    ''' "name/job/hair/level/gender", with records separated by "*". Counts other than 1 or 2 return
    ''' without storing anything. Example: "*Aaa/1/2/10/0*Bbb/0/1/5/1" is trimmed to
    ''' "Aaa/1/2/10/0*Bbb/0/1/5/1". Slot 1 then gets Aaa with job 1 and level 10, and slot 2 gets
    ''' Bbb.
    ''' </summary>
    Public Sub ProcessGotChars(ByVal Packet As String)
        Dim tmpData1 As String
        Dim tmpData2 As String
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Actor.CharCount = Header.nRecog

        ' Check if no character count
        If Actor.CharCount = 0 Then Exit Sub

        ' Save the character info
        Packet = EDCode.DecodePacketBody(Packet)
        ' Only leading "*" characters are removed, so token 0 is the first record instead of an
        ' empty string.
        Packet = Packet.TrimStart("*"c)
        Select Case Actor.CharCount
            Case 1
                ' Get old character's info
                Actor.Character1.Name = GetTok(Packet, 0, "/")
                Actor.Character1.Job = GetTok(Packet, 1, "/")
                Actor.Character1.Hair = GetTok(Packet, 2, "/")
                Actor.Character1.Level = GetTok(Packet, 3, "/")
                Actor.Character1.Gender = GetTok(Packet, 4, "/")

                ' Do we have a character?
                If Not Actor.Character1.Name = "" Then
                    ' The third argument is the slot index: 0 for Character1 and 1 for Character2,
                    ' the same numbering CharNewSelect uses.
                    UpdateNewChar(Actor.Character1.Job, Actor.Character1.Gender, 0, True)
                End If
            Case 2
                ' Get old character's info
                tmpData1 = LoadTextures.GetTok(Packet, 0, "*")
                tmpData2 = LoadTextures.GetTok(Packet, 1, "*")
                Actor.Character1.Name = LoadTextures.GetTok(tmpData1, 0, "/")
                Actor.Character1.Job = LoadTextures.GetTok(tmpData1, 1, "/")
                Actor.Character1.Hair = LoadTextures.GetTok(tmpData1, 2, "/")
                Actor.Character1.Level = LoadTextures.GetTok(tmpData1, 3, "/")
                Actor.Character1.Gender = LoadTextures.GetTok(tmpData1, 4, "/")

                ' Do we have a character in slot 1?
                If Not Actor.Character1.Name = "" Then
                    UpdateNewChar(Actor.Character1.Job, Actor.Character1.Gender, 0, True)
                End If

                ' Get second character's info
                Actor.Character2.Name = LoadTextures.GetTok(tmpData2, 0, "/")
                Actor.Character2.Job = LoadTextures.GetTok(tmpData2, 1, "/")
                Actor.Character2.Hair = LoadTextures.GetTok(tmpData2, 2, "/")
                Actor.Character2.Level = LoadTextures.GetTok(tmpData2, 3, "/")
                Actor.Character2.Gender = LoadTextures.GetTok(tmpData2, 4, "/")

                ' Do we have a character in slot 2
                If Not Actor.Character2.Name = "" Then
                    UpdateNewChar(Actor.Character2.Job, Actor.Character2.Gender, 1, True)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs after the server accepts a creation. The pending name, sex and class from the creation
    ''' screen go into the first slot with an empty name, with level set to 0. Hair is not stored
    ''' here. CharNewSelect moves to the new slot and CharCount grows by one. If both slots already
    ''' have names, nothing is stored, but the creation UI is still closed below.
    ''' </summary>
    Public Sub ProcessNewChr()
        ' Do we have a second character
        If Actor.Character1.Name = "" Then
            Actor.Character1.Name = CharNewInput
            Actor.Character1.Gender = CharNewSex
            Actor.Character1.Level = 0
            Actor.Character1.Job = CharNewClass
            CharNewInput = ""
            CharNewSelect = 0
            Actor.CharCount += 1
            ' Do we have a character
            If Not Actor.Character1.Name = "" Then
                UpdateNewChar(Actor.Character1.Job, Actor.Character1.Gender, 0, True)
            End If
            ShowMessage("Player successfully created.", MessageStyle.OkOnly)
        ElseIf Actor.Character2.Name = "" Then
            Actor.Character2.Name = CharNewInput
            Actor.Character2.Gender = CharNewSex
            Actor.Character2.Level = 0
            Actor.Character2.Job = CharNewClass
            CharNewInput = ""
            CharNewSelect = 1
            Actor.CharCount += 1
            ShowMessage("Player successfully created.", MessageStyle.OkOnly)
            ' Do we have a character
            If Not Actor.Character2.Name = "" Then
                UpdateNewChar(Actor.Character2.Job, Actor.Character2.Gender, 1, True)
            End If
        End If
        ' Every path ends here, so the creation screen closes even when no slot was free.
        CharNewShow = False
        GUI(4).Visible = False
        If Actor.Character1.Name = "" Then CharNewShow1 = False
        If Actor.Character2.Name = "" Then CharNewShow2 = False
    End Sub

    ''' <summary>
    ''' Codes start at 1, so a code of 0 or one above 5 shows no message.
    ''' </summary>
    Public Sub ProcessNewChrFail(ByVal ErrorNumber As Integer)
        'New Character Fail header Recog numbers
        'This will be set automatically by the server
        'Do not send out recog numbers manually ingame!
        Select Case ErrorNumber
            Case 1 : ShowMessage("Character name already taken.", MessageStyle.OkOnly)
            Case 2 : ShowMessage("You can only have 2 characters per account.", MessageStyle.OkOnly)
            Case 3 : ShowMessage("Too many letters in character name.", MessageStyle.OkOnly)
            Case 4 : ShowMessage("SQL Error", MessageStyle.OkOnly)
            Case 5 : ShowMessage("Character creation has been blocked.", MessageStyle.OkOnly)
        End Select
    End Sub

    ''' <summary>
    ''' The deleted character is assumed to be the one in slot CharNewSelect. Only its name is
    ''' cleared, and the selection moves to the other slot. Example: with CharNewSelect = 0,
    ''' Character1.Name becomes "", CharNewSelect becomes 1, and CharCount drops by one. If
    ''' CharNewSelect is neither 0 nor 1, only CharCount changes.
    ''' </summary>
    Public Sub ProcessDelChar()
        ShowMessage("Player successfully deleted.", MessageStyle.OkOnly)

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
        Actor.CharCount -= 1
    End Sub

    ''' <summary>
    ''' Only codes 0 and 1 show a message.
    ''' </summary>
    Public Sub ProcessDelCharFail(ByVal ErrorNumber As Integer)
        Select Case ErrorNumber
            Case 0 : ShowMessage("Failed to delete character.", MessageStyle.OkOnly)
            Case 1 : ShowMessage("Character deletion has been blocked.", MessageStyle.OkOnly)
        End Select
    End Sub

    Public Sub ProcessStartPlay(ByVal Packet As String)
        ' The body is "ip/port" for the game server, and it is reached with the same
        ' reconnect steps as ProcessGoSelChar.
        Packet = EDCode.DecodePacketBody(Packet)
        ' Gets the info
        Config.GameIP = LoadTextures.GetTok(Packet, 0, "/")
        ' Config keeps the game address, and the module variables GameIP and GamePort copy it for
        ' the reconnect below.
        Config.GamePort = LoadTextures.GetTok(Packet, 1, "/")
        GameIP = Config.GameIP
        GamePort = Config.GamePort

        ' Close the character select socket and connect to the game server
        Socket.Disconnect()
        Socket.RemoteHost = GameIP
        Socket.RemotePort = GamePort
        ' The notice is requested from Socket_onConnect once the connection is made.
        PlayScene = True
        ' PlayScene was set before this call, so the connect event takes the play branch, stops
        ' the select music and requests the notice.
        Socket.Connect()
    End Sub

    ''' <summary>
    ''' Notice is assigned before ShowNotice runs, so the notice display has the new text available.
    ''' </summary>
    Public Sub ProcessNotice(ByVal Packet As String)
        Notice = EDCode.DecodePacketBody(Packet)
        ShowNotice()
    End Sub

    ''' <summary>
    ''' The only effect is clearing the shared Running flag. No message is shown.
    ''' </summary>
    Public Sub ProcessNoticeFail()
        Running = False
    End Sub

    ''' <summary>
    ''' The header fields carry the player ID (nRecog), start X (wParam), start Y (wTag) and map
    ''' light (wSeries). The body is "mapfile/mapname". ProcessCharStatus compares against the
    ''' PlayerID stored here, so status packets that arrive before this one do not match.
    ''' </summary>
    Public Sub ProcessNewMap(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim Body As String = EDCode.DecodePacketBody(Packet)
        Actor.PlayerID = Header.nRecog
        Actor.X = Header.wParam
        Actor.Y = Header.wTag
        Actor.CordX = Actor.X
        Actor.CordY = Actor.Y
        ' The tile collision is registered at the start position received from the server.
        Engine.AddTilePlayerCollsion(Actor.X, Actor.Y)
        Actor.MapLight = Header.wSeries
        ' Get the string
        Actor.MapFileName = LoadTextures.GetTok(Body, 0, "/")
        Actor.MapName = LoadTextures.GetTok(Body, 1, "/")
    End Sub

    Public Sub ProcessCharStatus(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim Body As String = EDCode.DecodePacketBody(Packet)
        ' A status packet whose nRecog is not this player's ID is ignored entirely.
        If Actor.PlayerID = Header.nRecog Then
            Actor.Light = Header.wParam
            Actor.Reved = Trim(Header.wTag)
            Actor.IsDead = Trim(Header.wSeries)
            Actor.Name = LoadTextures.GetTok(Body, 0, "/")
            Actor.NameColour = LoadTextures.GetTok(Body, 1, "/")
        End If
    End Sub

    ''' <summary>
    ''' Gold and class come from the header. The body is first split on "a" into seven groups, then
    ''' each group is split on "/". Fields run across group boundaries: DC is the fifth value of
    ''' group 1, and MaxDC is the first value of group 2. Example: group 1 "10/20/5/8/3" gives AC
    ''' 10, MaxAC 20, AMC 5, MaxAMC 8 and DC 3. Because "a" is a delimiter, no value may contain
    ''' that letter.
    ''' </summary>
    Public Sub ProcessCharStats(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim Body As String = EDCode.DecodePacketBody(Packet)
        ' Set information not in the body, gold, class
        Actor.Gold = Header.wParam
        Actor.Class1 = Header.wTag

        ' Get the string
        Dim tmpData1 As String
        Dim tmpData2 As String
        Dim tmpData3 As String
        Dim tmpData4 As String
        Dim tmpData5 As String
        Dim tmpData6 As String
        Dim tmpData7 As String

        tmpData1 = LoadTextures.GetTok(Body, 0, "a")
        tmpData2 = LoadTextures.GetTok(Body, 1, "a")
        tmpData3 = LoadTextures.GetTok(Body, 2, "a")
        tmpData4 = LoadTextures.GetTok(Body, 3, "a")
        tmpData5 = LoadTextures.GetTok(Body, 4, "a")
        tmpData6 = LoadTextures.GetTok(Body, 5, "a")
        tmpData7 = LoadTextures.GetTok(Body, 6, "a")

        Actor.AC = LoadTextures.GetTok(tmpData1, 0, "/")
        Actor.MaxAC = LoadTextures.GetTok(tmpData1, 1, "/")
        Actor.AMC = LoadTextures.GetTok(tmpData1, 2, "/")
        Actor.MaxAMC = LoadTextures.GetTok(tmpData1, 3, "/")

        Actor.DC = LoadTextures.GetTok(tmpData1, 4, "/")
        Actor.MaxDC = LoadTextures.GetTok(tmpData2, 0, "/")
        Actor.MC = LoadTextures.GetTok(tmpData2, 1, "/")
        Actor.MaxMC = LoadTextures.GetTok(tmpData2, 2, "/")
        Actor.SC = LoadTextures.GetTok(tmpData2, 3, "/")
        Actor.MaxSC = LoadTextures.GetTok(tmpData2, 4, "/")

        Actor.HP = LoadTextures.GetTok(tmpData3, 0, "/")
        Actor.MaxHP = LoadTextures.GetTok(tmpData3, 1, "/")
        Actor.MP = LoadTextures.GetTok(tmpData3, 2, "/")
        Actor.MaxMP = LoadTextures.GetTok(tmpData3, 3, "/")
        Actor.Exp = LoadTextures.GetTok(tmpData3, 4, "/")
        Actor.MaxExp = LoadTextures.GetTok(tmpData4, 0, "/")

        Actor.Accuracy = LoadTextures.GetTok(tmpData4, 1, "/")
        Actor.Agility = LoadTextures.GetTok(tmpData4, 2, "/")
        Actor.AntiMagic = LoadTextures.GetTok(tmpData4, 3, "/")
        Actor.AntiPoison = LoadTextures.GetTok(tmpData4, 4, "/")

        Actor.HandWeight = LoadTextures.GetTok(tmpData5, 0, "/")
        Actor.MaxHandWeight = LoadTextures.GetTok(tmpData5, 1, "/")
        Actor.WearWeight = LoadTextures.GetTok(tmpData5, 2, "/")
        Actor.MaxWearWeight = LoadTextures.GetTok(tmpData5, 3, "/")
        Actor.Weight = LoadTextures.GetTok(tmpData5, 4, "/")
        Actor.MaxWeight = LoadTextures.GetTok(tmpData6, 0, "/")
        Actor.Speed = LoadTextures.GetTok(tmpData6, 1, "/")
        Actor.Holy = LoadTextures.GetTok(tmpData6, 2, "/")
        Actor.PoisonRecov = LoadTextures.GetTok(tmpData6, 3, "/")
        Actor.MPRecov = LoadTextures.GetTok(tmpData6, 4, "/")

        Actor.HPRecov = LoadTextures.GetTok(tmpData7, 0, "/")
        Actor.Level = LoadTextures.GetTok(tmpData7, 1, "/")
        Actor.Look = LoadTextures.GetTok(tmpData7, 2, "/")
    End Sub

    ''' <summary>
    ''' The decoded body is the chat text. The header's wParam is passed to AddChat with it.
    ''' </summary>
    Public Sub ProcessChatMessage(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim Body As String = EDCode.DecodePacketBody(Packet)
        AddChat(Body, Header.wParam)
    End Sub

    ''' <summary>
    ''' The header carries the group settings and attack mode, and the body is the facing direction.
    ''' Screen = 1 with Background = 4 switches to the in-game view.
    ''' </summary>
    Public Sub ProcessGoGame(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim Body As String = EDCode.DecodePacketBody(Packet)
        Actor.AllowGroup = Trim(Header.wParam)
        Actor.AllowGroupRecall = Trim(Header.wTag)
        Actor.AttackMode = Header.wSeries
        Actor.Dir = Body
        Screen = 1
        Background = 4
    End Sub

    ''' <summary>
    ''' The header's nRecog is the ID of the player who appeared. The body has five "£"-separated
    ''' groups, each split on "/". Example: the fourth group "12/34/0/False" gives X2 12, Y2 34,
    ''' Action1 0 and Reset False. Each token is converted implicitly to the declared type, so a
    ''' non-numeric token in a numeric field raises a conversion error before AddPlayer is reached.
    ''' </summary>
    Public Sub ProcessPlayerAppear(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim tPacket As String = EDCode.DecodePacketBody(Packet)

        Dim Actor1 As String = GetTok(tPacket, 0, "£")
        Dim Player1 As String = GetTok(tPacket, 1, "£")
        Dim Player1Look As String = GetTok(tPacket, 2, "£")
        Dim Player1Dest As String = GetTok(tPacket, 3, "£")
        Dim Player1Info As String = GetTok(tPacket, 4, "£")

        Dim ItemID As Long = Header.nRecog

        Dim Name As String = GetTok(Actor1, 0, "/")
        Dim NameColour As Modenums.NameColours = GetTok(Actor1, 1, "/")
        Dim Guildname As String = GetTok(Actor1, 2, "/")
        Dim ArmourID As Short = GetTok(Actor1, 3, "/")

        Dim Y1 As Short = GetTok(Player1, 0, "/")
        Dim Dir1 As Byte = GetTok(Player1, 1, "/")
        ' The Boolean fields accept "True"/"False" or numeric text: "0" gives False and any other
        ' number gives True.
        Dim Sex As Boolean = Trim(GetTok(Player1, 2, "/"))
        Dim WeaponID As Byte = GetTok(Player1, 3, "/")

        Dim Level As Integer = GetTok(Player1Look, 0, "/")
        Dim Gender As Modenums.Genders = GetTok(Player1Look, 1, "/")
        Dim Hair As Integer = GetTok(Player1Look, 2, "/")
        Dim Job As Integer = GetTok(Player1Look, 3, "/")

        Dim X2 As Integer = GetTok(Player1Dest, 0, "/")
        Dim Y2 As Integer = GetTok(Player1Dest, 1, "/")
        Dim Action1 As Integer = GetTok(Player1Dest, 2, "/")
        Dim Reset As Boolean = Trim(GetTok(Player1Dest, 3, "/"))

        Dim Speed As Byte = GetTok(Player1Info, 0, "/")
        Dim Poisoned As Boolean = Trim(GetTok(Player1Info, 1, "/"))
        Dim Hp As Integer = GetTok(Player1Info, 2, "/")

        AddPlayer(ItemID, Name, NameColour, Guildname, ArmourID, Y1, Dir1, Sex, WeaponID, Level, Gender, Hair, Job, X2, Y2, Action1, Reset, Speed, Poisoned, Hp)

    End Sub

    ''' <summary>
    ''' Only the header's nRecog is read. It gives the ID passed to RemovePlayer.
    ''' </summary>
    Public Sub ProcessPlayerDisappear(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim ItemID As Integer = Header.nRecog
        RemovePlayer(ItemID)
    End Sub

    ''' <summary>
    ''' The header gives the mover's ID (nRecog), direction (wTag) and step (wParam). The body gives
    ''' the target "x/y". Only these five values are passed on to ProcessPlayerMove.
    ''' </summary>
    Public Sub ProcessMove(ByVal Packet As String)
        Dim tX, tY As Short
        Dim tDir As Byte

        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim tPacket As String = EDCode.DecodePacketBody(Packet)
        Dim ID As Long = Header.nRecog
        tDir = Header.wTag
        Dim Step1 As Byte = Header.wParam
        Dim jumping As Boolean

        jumping = Not (Header.wSeries = 0)
        tX = GetTok(tPacket, 0, "/")
        tY = GetTok(tPacket, 1, "/")
        ProcessPlayerMove(ID, tDir, Step1, tX, tY)
    End Sub

    ''' <summary>
    ''' Ident 141 lands here, and no state is changed.
    ''' </summary>
    Public Sub ProcessTurn()
        ' Player successfully turned
    End Sub

    Public Sub ProcessTurnFail()
    End Sub

    ''' <summary>
    ''' The header's nRecog and wParam give the position the server holds for this player, and the
    ''' player is put back there. Example: nRecog 50 and wParam 60 place the actor at (50, 60). The
    ''' direction reverts to LastDir, the action goes back to Standing, and stack slots 0 to 5 are
    ''' cleared together with StackItems.
    ''' </summary>
    Public Sub ProcessMoveFail(ByVal Packet As String)
        Dim Header As EDCode.Header = EDCode.DecodePacketHeader(Packet)
        Dim Body As String = EDCode.DecodePacketBody(Packet)
        Dim tX As Short = Header.nRecog
        Dim tY As Short = Header.wParam
        Actor.X = tX
        Actor.Y = tY
        Actor.Dir = Actor.LastDir
        Actor.ActionState = ActorActionState.Standing
        For i As Integer = 0 To 5
            Actor.StackExist(i) = False
            Actor.StackItems = 0
        Next
    End Sub
#End Region
End Module
