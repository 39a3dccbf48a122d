Imports System.Data.SqlClient
Imports SelChar_Server
Imports Xunit

' The select-char server as its program starts it (Form1's Load), on SelcharPort 17100 of the
' shipped SelCharServer.ini, with accounts as the login server leaves them: a certificate stored.
Public Module SelCharHost
    Private Started As Boolean

    Public Sub Start()
        ' Later test instances return here at once, so only one Form1 starts and listens.
        If Started Then Exit Sub
        Started = True
        PrepareFolder()
        Dim Window As New Form1
        Window.Show()
        ' Tests connect only after the server has logged that it is listening.
        WaitForLog(Window.lstLog, "Listening on Port")
    End Sub

    Public Function Rows(ByVal Sql As String, ByVal Value As String) As List(Of String)
        ' Queries run on the server's own account connection, SqlConnacc.
        Dim Command As New SqlCommand(Sql, SqlConnacc)
        Command.Parameters.AddWithValue("@Value", Value)
        Dim Reader As SqlDataReader = Command.ExecuteReader()
        Rows = New List(Of String)
        While Reader.Read()
            Rows.Add(CStr(Reader(0)))
        End While
    End Function

    ''' <summary>
    ''' An account whose login handed out certificate 4321, queried by a new connection.
    ''' </summary>
    Public Function LoggedIn(ByVal Login As String) As Client
        ' Certificate 4321 is stored the way the login server leaves it; connections then present
        ' it.
        Dim Command As New SqlCommand("INSERT INTO TBL_Account (Username, Certification) VALUES (@Value, '4321')", SqlConnacc)
        Command.Parameters.AddWithValue("@Value", Login)
        Command.ExecuteNonQuery()
        Dim User As New Client(17100)
        ' The login, password and certificate are separated by Chr(3).
        User.Send(115, Login & Chr(3) & "pw" & Chr(3) & "4321")
        ' An accepted certificate is answered with ident 114; WrongCertificateIsRefused shows that
        ' a mismatch gets 113.
        Assert.Equal(114, User.Receive().Ident)
        Return User
    End Function

    Public Function Create(ByVal User As Client, ByVal Login As String, ByVal Name As String) As Reply
        User.Send(118, Login & "/" & Name & "/1/2/1")
        Return User.Receive()
    End Function
End Module

Public Class SelCharTests
    Public Sub New()
        SelCharHost.Start()
    End Sub

    <Fact>
    Public Sub NewCharacterIsWrittenForTheGameServersFirstLogin()
        Using User As Client = LoggedIn("acct1")
            Assert.Equal(116, Create(User, "acct1", "Hero1").Ident)
        End Using
        ' The concatenated row shows the stored account, class, gender and hair, level 0, and
        ' Deleted 0.
        Assert.Equal({"acct1|2|1|1|0|0"}, Rows("SELECT LoginID || '|' || Class || '|' || Gender || '|' || Hair || '|' || Level || '|' || Deleted FROM TBL_Chars WHERE Character = @Value", "Hero1"))
    End Sub

    <Fact>
    Public Sub QueryListsTheAccountsCharacters()
        Using User As Client = LoggedIn("acct2")
            Create(User, "acct2", "Mage22")
            Create(User, "acct2", "Tao22")
        End Using
        Using User As New Client(17100)
            User.Send(115, "acct2" & Chr(3) & "pw" & Chr(3) & "4321")
            Dim List As Reply = User.Receive()
            ' A new connection's query lists both characters: Recog holds the count, and each
            ' entry in the body starts with "*".
            Assert.Equal(2L, List.Recog)
            Assert.Equal("*Mage22/2/1/0/1*Tao22/2/1/0/1", List.Body)
        End Using
    End Sub

    <Fact>
    Public Sub BannedAddressIsDisconnectedAndNotCounted()
        ' Clients from earlier tests may still be counted, so the test waits for the count to fall
        ' to 0 first.
        WaitFor(Function() FrmMain.lblUserCount.Text = "User Count: 0")
        VisitWhileBanned(17100, BannedIPs)
        Assert.Equal("User Count: 0", FrmMain.lblUserCount.Text)
    End Sub

    <Fact>
    Public Sub WrongCertificateIsRefused()
        ' The account is made with certificate 4321; the new connection shows 999 and is refused.
        LoggedIn("acct3").Dispose()
        Using User As New Client(17100)
            User.Send(115, "acct3" & Chr(3) & "pw" & Chr(3) & "999")
            Assert.Equal(113, User.Receive().Ident)
        End Using
    End Sub

    <Fact>
    Public Sub NewCharacterRefusalsCarryTheirReason()
        Using User As Client = LoggedIn("acct4")
            Create(User, "acct4", "First4")
            ' Each refusal carries its reason in Recog: a duplicate name gives 1, and a short name
            ' or one with a space gives 3.
            Assert.Equal(1L, Create(User, "acct4", "First4").Recog)
            Assert.Equal(3L, Create(User, "acct4", "Bad").Recog)
            Assert.Equal(3L, Create(User, "acct4", "Bad name").Recog)
            Create(User, "acct4", "Second4")
            ' With two characters already made, a third gives 2.
            Assert.Equal(2L, Create(User, "acct4", "Third4").Recog)
            ' Disabling creation gives 5, and the Finally turns it back on so later tests can
            ' create characters.
            Config.EnableCreateChar = False
            Try
                Assert.Equal(5L, Create(User, "acct4", "Fifth4").Recog)
            Finally
                Config.EnableCreateChar = True
            End Try
        End Using
        ' A connection that showed no certificate makes no character, whatever account it names.
        Using Stranger As New Client(17100)
            ' The stranger never sent 115, so its request is refused with 5 and no row is written.
            Assert.Equal(5L, Create(Stranger, "acct4", "Sneaky4").Recog)
        End Using
        Assert.Empty(Rows("SELECT Character FROM TBL_Chars WHERE Character = @Value", "Sneaky4"))
    End Sub

    <Fact>
    Public Sub DeleteMarksOnlyTheAccountsOwnCharacter()
        Using Owner As Client = LoggedIn("acct5")
            Create(Owner, "acct5", "Gone5")
        End Using
        Using Other As Client = LoggedIn("acct6")
            ' The account acct6 names a character owned by acct5 and is refused with 120 and Recog
            ' 0.
            Other.Send(121, "Gone5")
            Dim Refused As Reply = Other.Receive()
            Assert.Equal(Of Integer)(120, Refused.Ident)
            Assert.Equal(0L, Refused.Recog)
        End Using
        Using Owner As New Client(17100)
            Owner.Send(115, "acct5" & Chr(3) & "pw" & Chr(3) & "4321")
            Owner.Receive()
            ' With deleting disabled, the owner gets Recog 1. Once it is re-enabled, the same
            ' request is answered with 119.
            Config.EnableDelChar = False
            Owner.Send(121, "Gone5")
            Assert.Equal(1L, Owner.Receive().Recog)
            Config.EnableDelChar = True
            Owner.Send(121, "Gone5")
            Assert.Equal(119, Owner.Receive().Ident)
        End Using
        ' Deletion only sets Deleted to 1; the row stays.
        Assert.Equal({"1"}, Rows("SELECT Deleted FROM TBL_Chars WHERE Character = @Value", "Gone5"))
        ' A deleted name stays taken.
        Using User As Client = LoggedIn("acct7")
            ' The deleted name still counts as a duplicate, with Recog 1.
            Assert.Equal(1L, Create(User, "acct7", "Gone5").Recog)
        End Using
    End Sub

    <Fact>
    Public Sub StartPlayHandsOnTheGameServerForTheOwnCharacterOnly()
        Using User As Client = LoggedIn("acct8")
            Create(User, "acct8", "Player8")
            User.Send(124, "acct8/Player8/4321")
            ' Reply 122 carries the game server's address and port as "address/port".
            Assert.Equal("127.0.0.1/17200", User.Expect(122).Body)
            ' A wrong certificate, or a character of another account (Hero1 belongs to acct1), is
            ' answered with 123.
            User.Send(124, "acct8/Player8/1111")
            Assert.Equal(123, User.Receive().Ident)
            User.Send(124, "acct8/Hero1/4321")
            Assert.Equal(123, User.Receive().Ident)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsOkWritesTheKeysTheServerReads()
        Dim Dialog As New frmSettings
        Dialog.Show()
        ' The checkbox named chkForceUpdateAccount is the one labelled "EnableDelChar:".
        Assert.Equal("EnableDelChar:", Dialog.chkForceUpdateAccount.Text)
        Dialog.chkForceUpdateAccount.Checked = False
        ' The private OK handler is invoked through reflection, as a press of the button would.
        Dialog.GetType().GetMethod("btnOK_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Dialog, New Object() {Dialog, EventArgs.Empty})
        Try
            ' A new Settings reads the saved keys back.
            Dim Saved As New modSettings.Settings
            Assert.False(Saved.EnableDelChar)
            Assert.True(Saved.EnableCreateChar)
            Assert.Equal(17100, Saved.SelChrPort)
            Assert.Equal("Logs\", Saved.LogDir)
        Finally
            ' Only the live Config is restored here.
            Config.EnableDelChar = True
        End Try
    End Sub
End Class
