''' <summary>
''' The server's window: its log, its user count and the File menu. The login and select-char
''' servers both build this form; Load starts the server's LoadServer thread.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Lets the socket threads update controls without a cross-thread exception.
        CheckForIllegalCrossThreadCalls = False
        FrmMain = Me
        Me.Text = Application.ProductName & " - " & Config.ServerName
        LoadServer.Start()
    End Sub

    Public Sub UpdateUserCount()
        ' Called from the socket threads; the label is drawn on the form's own thread.
        If InvokeRequired Then BeginInvoke(New MethodInvoker(AddressOf UpdateUserCount)) : Exit Sub
        lblUserCount.Text = "User Count: " & UserCount.ToString
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettings.Click
        If SettingsFrm Is Nothing OrElse SettingsFrm.IsDisposed Then SettingsFrm = New frmSettings
        SettingsFrm.ShowDialog()
    End Sub

End Class
