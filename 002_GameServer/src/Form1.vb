''' <summary>
''' Main window of the game server: on load it starts LoadServer directly when MyServer is set, or
''' asks for a password and starts it only on a match, otherwise exiting. Socket threads update the
''' user count label and player list through UpdateUserCount and ListPlayer, which hand the work to
''' the form's thread with BeginInvoke. On close, a started server shouts a shutdown notice,
''' disconnects players found by their listed names and calls SaveItemID. Menu items open settings,
''' restart the process, exit or broadcast a typed announcement.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Set only after a correct password, so closing an unstarted, non-MyServer window skips the
    ''' shutdown work.
    ''' </summary>
    Dim LoggedIn As Boolean = False

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If LoggedIn = True Or MyServer = True Then
            GMCommands.GMShout("", "##### Server Shutting Down ##### [](*)")
            Dim i As Integer
            For i = 0 To lstPlayers.Items.Count - 1
                Socket.DisconnectUser(PlayerList.Item(lstPlayers.Items.Item(0)))
            Next
            SaveItemID()
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckForIllegalCrossThreadCalls = False
        ' Publishes this instance so other code, such as the log clearing below, can reach the
        ' form's controls.
        FrmMain = Me
        If MyServer = True Then
            LoadServer.Start()
            Me.Text = "Game Server - " & Config.ServerName & " - " & Config.GameIP
        Else
            Me.Show()
            AddLog("Server", "Enter the password and press enter.")
            Dim LoginPW As String = InputBox("Please enter the password to start the Game Server", "Game Server Login", "", 9999, 9999)
            ' A wrong or cancelled entry closes the window without LoggedIn set, so FormClosing
            ' does no shutdown.
            If LoginPW = gspw Then
                LoggedIn = True
                ' Clears the password prompt line before the server starts logging.
                FrmMain.lstLog.Items.Clear()
                LoadServer.Start()
            Else
                Me.Close()
                Application.Exit()
            End If
            Me.Text = "Game Server - " & Config.ServerName & " - " & Config.GameIP
        End If
    End Sub

    Public Sub UpdateUserCount()
        ' Called from the socket threads; the label is drawn on the form's own thread.
        If InvokeRequired Then BeginInvoke(New MethodInvoker(AddressOf UpdateUserCount)) : Exit Sub
        lblUserCount.Text = "User Count: " & UserCount.ToString
    End Sub

    ''' <summary>
    ''' Adds or removes a player's name in the list; a socket thread hands the change to the
    ''' form's thread.
    ''' </summary>
    Public Sub ListPlayer(ByVal Name As String, ByVal Present As Boolean)
        If InvokeRequired Then BeginInvoke(New Action(Of String, Boolean)(AddressOf ListPlayer), Name, Present) : Exit Sub
        ' Removing a name that is not in the list leaves the list unchanged.
        If Present Then lstPlayers.Items.Add(Name) Else lstPlayers.Items.Remove(Name)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettings.Click
        ' Created on first use and reused for later openings.
        If SettingsFrm Is Nothing Then SettingsFrm = New frmSettings
        SettingsFrm.ShowDialog()
    End Sub

    Private Sub mnuRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRestart.Click
        Log(":Server Restarted", "", 0)
        Me.Close()
        ' Quoted so an executable path with spaces still starts the new instance.
        Shell("""" & Application.ExecutablePath & """")
    End Sub

    Private Sub mnuSendGlobalMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSendGlobalMessage.Click
        Dim s As String = ""
        s = InputBox("Please type the message you would like to be announced.", "Server Announcment")
        ' An empty entry, which Cancel also gives, sends nothing.
        If s = "" Then
        Else
            GMCommands.GMShout("Server", s)
        End If
    End Sub

End Class
