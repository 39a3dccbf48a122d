Imports Game_Server
Imports Xunit

Public Class EnterTests
    Public Sub New()
        ' GameHost.Start returns at once after its first call, so whichever test class is built
        ' first starts the one server that every class shares, and waits for its started log line.
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub StartLoadsTheWorldAndAnswersTheStatusPort()
        Assert.Contains("[Server] Npcs Loaded.", LogLines(Window.lstLog))
        Assert.True(Maps.Contains("0"))
        Assert.IsType(Of clsMonster)(ObjectList(40000L))
        ' The status port answers with the user count as ASCII text; the test waits for zero users
        ' so that the expected reply is known, and reads at most 16 bytes.
        WaitFor(Function() UserCount = 0)
        Using Status As New Net.Sockets.TcpClient("127.0.0.1", 25000)
            Dim Buffer(15) As Byte
            Dim Count As Integer = Status.GetStream().Read(Buffer, 0, 16)
            Assert.Equal("0", Text.Encoding.ASCII.GetString(Buffer, 0, Count))
        End Using
        ' A port another program holds cannot be listened on.
        Assert.Contains("[Socket] Listening on Port: 17200", LogLines(Window.lstLog))
        ' Port 0 lets the operating system pick a free port; while Taken holds it, Listen on that
        ' port is expected to return False rather than throw.
        Dim Taken As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Taken.Start()
        Assert.False(New WinsockServer().Listen(CType(Taken.LocalEndpoint, Net.IPEndPoint).Port))
        Taken.Stop()
    End Sub
End Class

''' <summary>
''' Logins and names differ in every test because all tests share one server and one database, and
''' MakeCharacter inserts fresh rows.
''' </summary>
Public Class EnterGameTests
    Public Sub New()
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub FirstLoginPlacesTheCharacterWithItsStartKit()
        MakeCharacter("enter1", "Walker1")
        Using User As New Client(17200)
            ' Packet 127 carries login/character/certificate/client version/password; 125 answers
            ' with the notice, and 130 then asks to enter the world.
            User.Send(127, "enter1/Walker1/777/20051201/pw")
            Assert.Contains("Welcome to the Village.", User.Expect(125).Body)
            User.Send(130)
            Dim NewMap As Reply = User.Expect(131)
            Assert.Equal("0/Village", NewMap.Body)
            ' A random free cell within 6 of StartX, StartY, with full HP.
            Assert.InRange(NewMap.Param, 4, 16)
            Assert.InRange(NewMap.Tag, 4, 16)
            ' Recog of 131 is the player's object id in ObjectList.
            Dim Player As clsPlayer = ObjectList(CInt(NewMap.Recog))
            Assert.Equal(Player.MaxHP, Player.HP)
            Assert.StartsWith("Walker1/", User.Expect(132).Body)
            ' The start kit comes as 172 packets, one per item, each with its name first; the
            ' first other packet ends the list and must be 133 with the 100 starting gold, then
            ' 134 and 128 follow.
            Dim Items As New List(Of String)
            Dim Got As Reply = User.Receive()
            Do While Got.Ident = 172
                Items.Add(Got.Body.Split("/"c)(0))
                Got = User.Receive()
            Loop
            Assert.Equal({"WoodenSword", "BaseDress(M)", "Candle"}, Items)
            Assert.Equal(133, Got.Ident)
            Assert.Equal(100, Got.Param)
            Assert.Equal(134, User.Receive().Ident)
            User.Expect(128)
            ' The guide at 12,12 is always near the start; the hen wanders.
            Dim Appear As Reply = User.Expect(146)
            ' 146 packets are read until one with Param 2, which the test expects to be the
            ' guide's; others, such as the hen's, are skipped.
            Do Until Appear.Param = 2
                Appear = User.Expect(146)
            Loop
            Assert.Equal("9000/Guide/0/12/12/1", Appear.Body)
        End Using
    End Sub

    <Fact>
    Public Sub NoticeIsRefusedForAWrongPasswordVersionCertificateOrCharacter()
        MakeCharacter("enter2", "Walker2")
        MakeCharacter("enter3", "Walker3")
        ' Each request differs from the good one in one field: the password, client version
        ' 20040101, certificate 778, and a character that belongs to another account; each must
        ' get 126.
        For Each Request As String In {"enter2/Walker2/777/20051201/bad", "enter2/Walker2/777/20040101/pw", "enter2/Walker2/778/20051201/pw", "enter2/Walker3/777/20051201/pw"}
            Using User As New Client(17200)
                User.Send(127, Request)
                Assert.Equal(126, User.Receive().Ident)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ANoticeLongerThanAPacketArrivesWhole()
        MakeCharacter("enter5", "Walker5")
        ' Notice is shared server state, so it is restored in Finally even when the assertion
        ' fails; 9000 characters is more than one packet holds, so the body must arrive joined
        ' from several reads.
        Dim Shipped As String = Notice
        Notice = New String("n"c, 9000)
        Try
            Using User As New Client(17200)
                User.Send(127, "enter5/Walker5/777/20051201/pw")
                Assert.Equal(Notice, User.Expect(125).Body)
            End Using
        Finally
            Notice = Shipped
        End Try
    End Sub

    <Fact>
    Public Sub LeavingSavesTheCharacterAndItsItemsForTheNextLogin()
        ' Gender 1 makes the start kit's dress BaseDress(F), which the second login checks.
        MakeCharacter("enter4", "Walker4", 1)
        Dim X, Y As Integer
        Using User As New Client(17200)
            User.Send(127, "enter4/Walker4/777/20051201/pw")
            User.Expect(125)
            User.Send(130)
            Dim NewMap As Reply = User.Expect(131)
            X = NewMap.Param
            Y = NewMap.Tag
            User.Expect(128)
        End Using
        ' The server notices the departure and saves on its own; the test waits until the name
        ' leaves PlayerList before it reads the rows.
        WaitFor(Function() Not PlayerList.Contains("Walker4"))
        ' The first login raised Level from 0 to 1 and gave 100 gold, and the saved position is
        ' the random start cell seen above.
        Assert.Equal({"1|0|" & X & "|" & Y & "|100"}, Rows("SELECT Level || '|' || Map || '|' || X || '|' || Y || '|' || Gold FROM TBL_Chars WHERE Character = @Value", "Walker4"))
        Assert.Equal(3, Rows("SELECT ItemID FROM TBL_PlayerItems WHERE Character = @Value", "Walker4").Count)

        Using User As New Client(17200)
            User.Send(127, "enter4/Walker4/777/20051201/pw")
            User.Expect(125)
            User.Send(130)
            Dim NewMap As Reply = User.Expect(131)
            ' A later login starts at the saved cell, not at a new random one.
            Assert.Equal(X, NewMap.Param)
            Assert.Equal(Y, NewMap.Tag)
            User.Expect(132)
            Dim Items As New List(Of String)
            Dim Got As Reply = User.Receive()
            Do While Got.Ident = 172
                Items.Add(Got.Body.Split("/"c)(0))
                Got = User.Receive()
            Loop
            Assert.Equal({"WoodenSword", "BaseDress(F)", "Candle"}, Items)
        End Using

        ' One who left dead comes back near home with a fifth of the HP.
        Place("Fallen", 30, 30)
        ' HP 0 is how the test marks a character that left dead.
        Execute("UPDATE TBL_Chars SET HP = 0 WHERE Character = @Value", "Fallen")
        Dim Id As Integer
        Using User As Client = Enter("Fallen", Id)
            Dim Player As clsPlayer = ObjectList(Id)
            ' Integer division: with MaxHP 33 the expected HP is 6.
            Assert.Equal(Player.MaxHP \ 5, Player.HP)
            ' Place sets home to 10,10, so near home means an X from 4 to 16.
            Assert.InRange(Player.X, 4, 16)
        End Using
    End Sub
End Class

''' <summary>
''' Drives the main window's private handlers directly, as a click or a close would.
''' </summary>
Public Class GameFormTests
    Public Sub New()
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub SettingsOkWritesEveryKeyTheServerReads()
        Dim Dialog As New frmSettings
        Dialog.Show()
        Dialog.txtClientVersion.Text = "20051202"
        ' btnOK_Click is private, so it is called by reflection with the dialog as sender; a new
        ' Settings then reads back what the handler wrote.
        Dialog.GetType().GetMethod("btnOK_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Dialog, New Object() {Dialog, EventArgs.Empty})
        Try
            Dim Saved As New modSettings.Settings
            Assert.Equal(20051202L, Saved.ClientVersion)
            Assert.Equal("Maps/", Saved.MapFolder)
            Assert.Equal("WoodenSword", Saved.StartItem1)
            Assert.Equal(17200, Saved.GamePort)
            Assert.Equal(2, Saved.ShoutLevel)
        Finally
            ' The other tests log in with version 20051201, so the server's setting is put back.
            Config.ClientVersion = 20051201
        End Try
    End Sub

    <Fact>
    Public Sub ExitShoutsDisconnectsThePlayersAndSavesTheItemId()
        MakeCharacter("closer1", "Closer1")
        Using User As Client = EnterGame("closer1", "Closer1")
            WaitFor(Function() Window.lstPlayers.Items.Contains("Closer1"))
            ' LastID is raised so that the file must hold its value at closing, not one read
            ' earlier.
            LastID += 5
            ' FormClosing is called by reflection with a user close; it must shout, disconnect
            ' every player and write GameData.dat.
            Window.GetType().GetMethod("Form1_FormClosing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Window, New Object() {Window, New FormClosingEventArgs(CloseReason.UserClosing, False)})
            Dim Shout As Reply = Said(User)
            Assert.Equal("(*)[] ##### Server Shutting Down ##### [](*)", Shout.Body)
            Assert.True(User.IsClosed())
            Assert.Empty(Window.lstPlayers.Items)
            Assert.Equal("I" & LastID, IO.File.ReadAllText("GameData.dat"))
        End Using
    End Sub
End Class
