Imports System.Data.SqlClient
Imports System.Threading
Imports Xunit

' The three servers as their programs start them, in this process, and the client joined as its
' game window's Load joins it (LoadDefaults, then StartClient), less the render loop: the test
' thread pumps the window messages that carry the socket's events, as the loop's DoEvents does.
Public Module ClientHost
    Private Started As Boolean

    Public Sub Start()
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        If Started Then Exit Sub
        Started = True
        PrepareFolder()
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Game.ini"), "Game.ini")
        Dim LoginWindow As New Login_Server.Form1
        LoginWindow.Show()
        WaitForLog(LoginWindow.lstLog, "[SQL] Connected")
        Dim SelCharWindow As New SelChar_Server.Form1
        SelCharWindow.Show()
        WaitForLog(SelCharWindow.lstLog, "Listening on Port")
        Dim GameWindow As New Game_Server.Form1
        GameWindow.Show()
        WaitForLog(GameWindow.lstLog, "::::Game Server started::::")
        ' As the game window's Load begins: the actor's own light takes the first light slot.
        LoadDefaults()
    End Sub

    ''' <summary>
    ''' The client back at the login server, as it starts.
    ''' </summary>
    Public Sub AtLogin()
        Socket.Disconnect()
        WaitFor(Function() LoginConnections().Count = 0)
        LoadDefaults()
        InfoBoxText = ""
        StartClient()
        ' Connected, and the login server's time request (109) answered: its one connection may
        ' log in.
        WaitFor(Function() LoginConnections().Count = 1 AndAlso LoginConnections()(0).CanLogin)
    End Sub

    Friend Function LoginConnections() As List(Of Login_Server.modSocket.State)
        LoginConnections = New List(Of Login_Server.modSocket.State)
        For Index As Integer = 0 To 50
            Dim State As Login_Server.modSocket.State = Login_Server.modMainServer.Socket.SocketList.Item(Index)
            If State IsNot Nothing Then LoginConnections.Add(State)
        Next
    End Function

    ''' <summary>
    ''' Pumps the window's messages until the client shows Text in its message box.
    ''' </summary>
    Public Sub ExpectMessage(ByVal Text As String)
        WaitFor(Function() InfoBoxText = Text)
        Assert.Equal(Text, InfoBoxText)
        InfoBoxText = ""
    End Sub

    Public Function AccountRows(ByVal Sql As String, ByVal Value As String) As List(Of String)
        Dim Connection As New SqlConnection("Initial Catalog=GameAccount")
        Connection.Open()
        Dim Command As New SqlCommand(Sql, Connection)
        Command.Parameters.AddWithValue("@Value", Value)
        Dim Reader As SqlDataReader = Command.ExecuteReader()
        AccountRows = New List(Of String)
        While Reader.Read()
            AccountRows.Add(CStr(Reader(0)))
        End While
        Connection.Close()
    End Function

    ''' <summary>
    ''' Fills the account form's nine fields and presses its first button, as the player does.
    ''' </summary>
    Public Sub SubmitAccountForm(ByVal ParamArray Fields() As String)
        For Index As Integer = 0 To 8
            AccountInput(Index) = If(Index < Fields.Length, Fields(Index), "")
        Next
        MenuButtonClick(0, True)
    End Sub

    Public Sub NewAccount(ByVal Login As String, ByVal Password As String)
        AtLogin()
        SubmitAccountForm(Login, Password, Password, "Name", "1990-01-01", "me@example.org", "Question", "Answer", "12345678")
        ExpectMessage("Account successfully created, you can now log in.")
    End Sub

    ''' <summary>
    ''' Logs in and follows the login server's hand-over to the character screen.
    ''' </summary>
    Public Sub LogIn(ByVal Login As String, ByVal Password As String)
        AtLogin()
        ' A fresh client's character slots, which an account with no characters leaves as they are.
        Actor.Character1.Name = ""
        Actor.Character2.Name = ""
        Actor.CharCount = -1
        MirUnleashed.modClient.Login(Login, Password)
        WaitFor(Function() Actor.CharCount >= 0)
        Assert.Equal(CLng(Config.SelChrPort), CLng(Socket.RemotePort))
    End Sub
End Module
