Imports System.Data.SqlClient
Imports Login_Server
Imports Xunit

' The login server as its program starts it: Form1's Load starts StartServer, which listens on
' LoginPort (17000 in the shipped LoginServer.ini) over the stand-in database.
Public Module LoginServerHost
    ''' <summary>
    ''' Set once the host has been built. xUnit makes a new LoginTests for every test, and each
    ''' constructor calls Start, so this flag makes every test after the first share the same
    ''' window, listener and database connection.
    ''' </summary>
    Private Started As Boolean

    ''' <summary>
    ''' Showing Form1 runs its Load, which starts the server. Start then blocks until "[SQL]
    ''' Connected" shows in the window's log, so no test sends or queries before the database
    ''' connection is open.
    ''' </summary>
    Public Sub Start()
        If Started Then Exit Sub
        Started = True
        PrepareFolder()
        Dim Window As New Form1
        Window.Show()
        WaitForLog(Window.lstLog, "[SQL] Connected")
    End Sub

    Public Function Scalar(ByVal Sql As String, ByVal ID As String) As Object
        Dim Command As New SqlCommand(Sql, SqlConnacc)
        Command.Parameters.AddWithValue("@ID", ID)
        Dim Reader As SqlDataReader = Command.ExecuteReader()
        If Not Reader.Read() Then Return Nothing
        Return Reader(0)
    End Function

    Public Sub Execute(ByVal Sql As String, ByVal ID As String)
        Dim Command As New SqlCommand(Sql, SqlConnacc)
        Command.Parameters.AddWithValue("@ID", ID)
        Command.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Connects and answers the server's 109 with its own time, as the client does.
    ''' </summary>
    Public Function Connect() As Client
        Dim User As New Client(17000)
        ' The body of the 109 is sent straight back as 110, so the client's time always matches
        ' the server's. WrongClientTimeCannotLogIn sends a far-off time in its place.
        Dim Request As Reply = User.Expect(109)
        User.Send(110, Request.Body)
        Return User
    End Function

    ''' <summary>
    ''' Only the ID and password vary. The other seven "/" fields are fixed, and the connection is
    ''' closed once the single reply is read.
    ''' </summary>
    Public Function NewAccount(ByVal ID As String, ByVal Password As String) As Reply
        Using User As Client = Connect()
            User.Send(105, ID & "/" & Password & "/Name/mail@example.org/1234/Question/Answer/1990-01-01")
            Return User.Receive()
        End Using
    End Function

    ''' <summary>
    ''' Uses a connection the caller already has open, so repeated attempts in one test all go
    ''' through the same session.
    ''' </summary>
    Public Function Login(ByVal User As Client, ByVal ID As String, ByVal Password As String) As Reply
        User.Send(102, ID & "/" & Password)
        Return User.Receive()
    End Function
End Module

''' <summary>
''' Every test shares one running server and one database, so each test makes accounts under its own
''' names (maker1, player3, …) to keep their rows from colliding.
''' </summary>
Public Class LoginTests
    Public Sub New()
        LoginServerHost.Start()
    End Sub

    <Fact>
    Public Sub ConnectingAsksForTheClientTimeAndCountsTheUser()
        ' The label reads "User Count: N". Splitting it on spaces puts N at index 2, so "User
        ' Count: 4" must become "User Count: 5" once this client connects.
        Dim Before As String = FrmMain.lblUserCount.Text
        Using User As New Client(17000)
            Dim Request As Reply = User.Expect(109)
            Assert.True(IsDate(Request.Body), Request.Body)
            ' The server updates the label on its own time, so the test waits for the change
            ' instead of checking at once.
            WaitFor(Function() FrmMain.lblUserCount.Text <> Before)
            Assert.Equal("User Count: " & (CInt(Before.Split(" "c)(2)) + 1), FrmMain.lblUserCount.Text)
        End Using
        ' Disposing the client closes the connection, and the server must then take the count back
        ' to its starting value.
        WaitFor(Function() FrmMain.lblUserCount.Text = Before)
        Assert.Equal(Before, FrmMain.lblUserCount.Text)
    End Sub

    <Fact>
    Public Sub StartOnATakenPortSaysItCannotListen()
        ' The running server holds the port already.
        StartServer()
        ' FindLast picks the newest line about a port, so the server's earlier log line for its
        ' first listen cannot satisfy the check.
        Assert.Equal("[Socket] Unable to listen on Port: 17000", LogLines(FrmMain.lstLog).FindLast(Function(Line) Line.Contains(" on Port: ")))
    End Sub

    <Fact>
    Public Sub UserWhoseConnectionIsResetIsUncounted()
        Dim Before As String = FrmMain.lblUserCount.Text
        ' A bare TcpClient makes no handshake. Close(0) drops the socket with no linger time, so
        ' the server sees a reset rather than an orderly close.
        Using User As New Net.Sockets.TcpClient("127.0.0.1", 17000)
            WaitFor(Function() FrmMain.lblUserCount.Text <> Before)
            User.Client.Close(0)
        End Using
        WaitFor(Function() FrmMain.lblUserCount.Text = Before)
        Assert.Equal(Before, FrmMain.lblUserCount.Text)
    End Sub

    <Fact>
    Public Sub BannedAddressIsDisconnectedAtOnce()
        ' Waiting for zero first keeps connections left over from earlier tests from hiding an
        ' extra count.
        WaitFor(Function() FrmMain.lblUserCount.Text = "User Count: 0")
        VisitWhileBanned(17000, BannedIPs)
        Assert.Equal("User Count: 0", FrmMain.lblUserCount.Text)
    End Sub

    <Fact>
    Public Sub NewAccountIsStoredWithItsPasswordHash()
        ' Ident 104 is the acceptance reply. The stored password must equal GenerateHash of the
        ' one sent.
        Assert.Equal(104, NewAccount("maker1", "secret1").Ident)
        Assert.Equal(GenerateHash("secret1"), Scalar("SELECT Password FROM TBL_Account WHERE Username = @ID", "maker1"))
        Assert.Equal("Name", Scalar("SELECT Name FROM TBL_Account WHERE Username = @ID", "maker1"))
    End Sub

    <Fact>
    Public Sub NewAccountIsRefusedWhenTakenSwitchedOffOrTooLong()
        NewAccount("maker2", "secret2")
        Dim Taken As Reply = NewAccount("maker2", "other")
        Assert.Equal(Of Integer)(103, Taken.Ident)
        Assert.Equal(0L, Taken.Recog)
        ' This password is 15 characters, and that length alone gets Recog 2.
        Dim TooLong As Reply = NewAccount("maker3", "123456789012345")
        Assert.Equal(2L, TooLong.Recog)
        ' Config is shared with every other test, so Finally switches account making back on even
        ' if the assertion fails.
        Config.EnableMakingID = False
        Try
            Assert.Equal(1L, NewAccount("maker4", "secret4").Recog)
        Finally
            Config.EnableMakingID = True
        End Try
        Assert.Null(Scalar("SELECT Username FROM TBL_Account WHERE Username = @ID", "maker4"))
    End Sub

    <Fact>
    Public Sub LoginStoresTheCertificateAndSelectServerHandsItOn()
        NewAccount("player1", "pass1")
        Using User As Client = Connect()
            Assert.Equal(101, Login(User, "player1", "pass1").Ident)
            User.Send(112, "Unleashed")
            Dim GoSelChar As Reply = User.Expect(111)
            ' The body is the next server's address and port as "host/port". Recog is the
            ' certificate, which must match the account row and lie between 5000 and 30000.
            Assert.Equal("127.0.0.1/17100", GoSelChar.Body)
            ' Both sides go through CStr, so the check does not depend on the column's type
            ' matching Long.
            Assert.Equal(CStr(GoSelChar.Recog), CStr(Scalar("SELECT Certification FROM TBL_Account WHERE Username = @ID", "player1")))
            Assert.InRange(GoSelChar.Recog, 5000, 30000)
        End Using
    End Sub

    <Fact>
    Public Sub SelectingAnotherServerDisconnects()
        NewAccount("player2", "pass2")
        Using User As Client = Connect()
            Login(User, "player2", "pass2")
            User.Send(112, "Elsewhere")
            Assert.True(User.IsClosed())
        End Using
    End Sub

    <Fact>
    Public Sub FourthWrongPasswordLocksTheAccountForTenMinutes()
        NewAccount("player3", "pass3")
        Using User As Client = Connect()
            For Attempt As Integer = 1 To 4
                Dim Wrong As Reply = Login(User, "player3", "nope")
                Assert.Equal(Of Integer)(100, Wrong.Ident)
                Assert.Equal(0L, Wrong.Recog)
            Next
            ' After four wrong passwords even the right one gets Recog 1.
            Dim Locked As Reply = Login(User, "player3", "pass3")
            Assert.Equal(1L, Locked.Recog)
            ' Locked eleven minutes ago: the window has passed.
            Execute("UPDATE TBL_Account SET Locked_Time = datetime('now','localtime','-11 minutes') WHERE Username = @ID", "player3")
            Assert.Equal(101, Login(User, "player3", "pass3").Ident)
        End Using
    End Sub

    <Fact>
    Public Sub BannedAccountAndBadCharactersAreRefused()
        NewAccount("player4", "pass4")
        Execute("UPDATE TBL_Account SET Banned = 1 WHERE Username = @ID", "player4")
        Using User As Client = Connect()
            ' A banned account gets Recog 2 even with the right password. An ID with a space gets
            ' Recog 3.
            Assert.Equal(2L, Login(User, "player4", "pass4").Recog)
            Assert.Equal(3L, Login(User, "play er", "pass4").Recog)
        End Using
    End Sub

    <Fact>
    Public Sub WrongClientTimeCannotLogIn()
        NewAccount("player5", "pass5")
        Using User As New Client(17000)
            User.Expect(109)
            ' A time far from the server's makes the following login close the connection instead
            ' of answering.
            User.Send(110, "1/1/2000 00:00:00")
            User.Send(102, "player5/pass5")
            Assert.True(User.IsClosed())
        End Using
    End Sub

    <Fact>
    Public Sub ChangePasswordNeedsTheOldOneAndAnUnlockedAccount()
        NewAccount("player6", "pass6")
        Using User As Client = Connect()
            ' Password changes use tab-separated fields, where logins use "/".
            User.Send(108, "player6" & vbTab & "wrong" & vbTab & "new6")
            Dim Wrong As Reply = User.Receive()
            Assert.Equal(Of Integer)(106, Wrong.Ident)
            Assert.Equal(0L, Wrong.Recog)
            User.Send(108, "player6" & vbTab & "pass6" & vbTab & "new6")
            Assert.Equal(107, User.Receive().Ident)
            Assert.Equal(GenerateHash("new6"), Scalar("SELECT Password FROM TBL_Account WHERE Username = @ID", "player6"))
            Execute("UPDATE TBL_Account SET Locked = 1, Locked_Time = datetime('now','localtime') WHERE Username = @ID", "player6")
            User.Send(108, "player6" & vbTab & "new6" & vbTab & "newer6")
            Assert.Equal(1L, User.Receive().Recog)
            ' Wrong old passwords count towards the lock, as wrong logins do: the fourth locks.
            Execute("UPDATE TBL_Account SET Locked = 0, Locked_Count = 0 WHERE Username = @ID", "player6")
            For Guess As Integer = 1 To 4
                User.Send(108, "player6" & vbTab & "guess" & Guess & vbTab & "newer6")
                Assert.Equal(0L, User.Receive().Recog)
            Next
            ' After the fourth wrong guess, the right old password is refused with Recog 1.
            User.Send(108, "player6" & vbTab & "new6" & vbTab & "newer6")
            Assert.Equal(1L, User.Receive().Recog)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsOkWritesTheIniFile()
        Dim Dialog As New frmSettings
        Dialog.Show()
        Dialog.txtLoginPort.Text = "17001"
        ' btnOK_Click is private, so it is called by reflection, as a click would call it.
        Dialog.GetType().GetMethod("btnOK_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Dialog, New Object() {Dialog, EventArgs.Empty})
        Try
            ' The ini file is read from the working directory.
            Dim Saved As String = IO.File.ReadAllText("LoginServer.ini")
            Assert.Contains("LoginPort=17001", Saved)
            Assert.Contains("ServerName=Unleashed", Saved)
            ' A new Settings reads the file again, which shows the written port is the one loaded.
            Assert.Equal(17001, New modSettings.Settings().LoginPort)
        Finally
            ' Sets the shared port back so later tests still find the server on 17000.
            Config.LoginPort = 17000
        End Try
    End Sub
End Class
