Imports Xunit

' The client's jobs from login to the game, each through the client's own code against the three
' servers.
Public Class JourneyTests
    ''' <summary>
    ''' ClientHost.Start installs a Windows Forms synchronization context on every call, before its
    ''' once-only guard, so each test thread gets one for the socket's events while the servers
    ''' start only once.
    ''' </summary>
    Public Sub New()
        ClientHost.Start()
    End Sub

    <Fact>
    Public Sub ConnectingAnswersTheLoginServersTimeRequest()
        AtLogin()
        Assert.Equal(17000, Socket.RemotePort)
        ' A client that answered 109 may log in; an unknown account gets the login refusal.
        MirUnleashed.modClient.Login("nobody1", "secret1")
        ExpectMessage("Incorrect Username or Password.")
    End Sub

    <Fact>
    Public Sub NewAccountIsCreatedAndItsErrorsShown()
        NewAccount("walker01", "secret1")
        ' AccountRows returns the first column of each matching row, so a single "Name" shows the
        ' account row was written once, with the form's fourth field.
        Assert.Equal({"Name"}, AccountRows("SELECT Name FROM TBL_Account WHERE Username = @Value", "walker01"))
        ' The client is still at the login screen after NewAccount, so the same nine fields go to
        ' the server again and meet the existing row.
        SubmitAccountForm("walker01", "secret1", "secret1", "Name", "1990-01-01", "me@example.org", "Question", "Answer", "12345678")
        ExpectMessage("Account already exists.")
    End Sub

    <Fact>
    Public Sub AccountFormRefusesAMismatchAndMissingFields()
        AtLogin()
        ' Each submission breaks one rule in turn, and the client shows one message per
        ' submission: the passwords differ, then the name is empty, then the ID "walk" has 4
        ' characters, under the 6 required.
        SubmitAccountForm("walker02", "secret1", "secret2", "Name", "1990-01-01", "me@example.org", "Question", "Answer", "12345678")
        ExpectMessage("Passwords do not match.")
        SubmitAccountForm("walker02", "secret1", "secret1", "", "1990-01-01", "me@example.org", "Question", "Answer", "12345678")
        ExpectMessage("Please enter your name.")
        SubmitAccountForm("walk", "secret1", "secret1", "Name", "1990-01-01", "me@example.org", "Question", "Answer", "12345678")
        ExpectMessage("Account(ID) must be at least 6 characters long.")
        MirUnleashed.modClient.Login("short", "pw")
        ExpectMessage("Incorrect Username or Password.")
    End Sub

    <Fact>
    Public Sub LoginLeadsToTheCharacterScreen()
        NewAccount("walker03", "secret1")
        LogIn("walker03", "secret1")
        ' LogIn sets CharCount to -1 and waits for it to reach 0 or more, so 0 here means the
        ' server's character list arrived and was empty.
        Assert.Equal(0, Actor.CharCount)
        Assert.Equal(0, Screen)
        Assert.Equal(1, Background)
    End Sub

    <Fact>
    Public Sub ChangePasswordScreenSendsTheNewPassword()
        NewAccount("walker04", "secret1")
        ' The press at 200, 535 only counts while MouseButtonDown is set, and the flag is cleared
        ' again so later mouse checks see no held button.
        MouseButtonDown = True
        CheckMouseOverBack1(200, 535)
        MouseButtonDown = False
        Assert.True(ChangePasswordMode)
        Assert.Equal(CInt(GameScreens.ChangePassword), ChangeBackLink)
        ' Only three fields are given; SubmitAccountForm blanks the other six.
        SubmitAccountForm("walker04", "secret1", "secret9")
        ExpectMessage("Password changed sucessfully.")
        ChangePasswordMode = False
        ' Logging in with the new password is what shows the change was stored.
        LogIn("walker04", "secret9")
    End Sub

    <Fact>
    Public Sub CharacterIsCreatedDeletedAndTakenIntoTheGame()
        NewAccount("walker05", "secret1")
        LogIn("walker05", "secret1")
        CharNewInput = "Runner5"
        CreateNewChar("Runner5", 1, 0, 1)
        WaitFor(Function() Actor.CharCount = 1)
        Assert.Equal("Runner5", Actor.Character1.Name)
        CharNewInput = "Spare55"
        CreateNewChar("Spare55", 1, 1, 0)
        WaitFor(Function() Actor.CharCount = 2)
        CharNewSelect = 1
        MirUnleashed.modClient.DeleteChar(Actor.Character2.Name)
        WaitFor(Function() Actor.CharCount = 1)
        Assert.Equal("", Actor.Character2.Name)
        ' The deleted character keeps its row, with Deleted set to 1.
        Assert.Equal({"1"}, AccountRows("SELECT Deleted FROM TBL_Chars WHERE Character = @Value", "Spare55"))

        CharNewSelect = 0
        StartPlay()
        WaitFor(Function() Background = 3)
        Assert.Equal(17200, Socket.RemotePort)
        Assert.Contains("Welcome to the Village.", Notice)
        MenuButtonClick(14, True)
        WaitFor(Function() Screen = 1)
        Assert.Equal(1, Screen)
        Assert.Equal("0", Actor.MapFileName)
        Assert.Equal("Runner5", Actor.Name)
        WaitFor(Function() Actor.Level = 1)
        Assert.Equal(1, CInt(Actor.Level))
    End Sub

    <Fact>
    Public Sub TextOfMoreThan511CharactersCrossesTheWireWhole()
        ' 60 copies of an 11-character phrase joined by 59 spaces make 719 characters, well past
        ' 511.
        Dim Text As String = String.Join(" ", Enumerable.Repeat("hello there", 60))
        ' Both directions are checked: the server decodes what the client encoded, and the client
        ' decodes what the server encoded.
        Assert.Equal(Text, Game_Server.EDCode.DecodeString(EDCode.EncodeString(Text)))
        Assert.Equal(Text, EDCode.DecodeString(Game_Server.EDCode.EncodeString(Text)))
    End Sub
End Class
