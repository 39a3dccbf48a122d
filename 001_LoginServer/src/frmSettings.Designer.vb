<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents txtLoginIP As System.Windows.Forms.TextBox
    Friend WithEvents txtLoginPort As System.Windows.Forms.TextBox
    Friend WithEvents txtLogDir As System.Windows.Forms.TextBox
    Friend WithEvents txtSelCharIP As System.Windows.Forms.TextBox
    Friend WithEvents txtSelCharPort As System.Windows.Forms.TextBox
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblLoginIP As System.Windows.Forms.Label
    Friend WithEvents lblLoginPort As System.Windows.Forms.Label
    Friend WithEvents lblLogDir As System.Windows.Forms.Label
    Friend WithEvents lblSelCharIP As System.Windows.Forms.Label
    Friend WithEvents lblSelCharPort As System.Windows.Forms.Label
    Friend WithEvents chkEnableLogging As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnableMakingID As System.Windows.Forms.CheckBox
    Friend WithEvents chkForceUpdateAccount As System.Windows.Forms.CheckBox
    Friend WithEvents lblGameServerPort As System.Windows.Forms.Label
    Friend WithEvents lblGameServerIP As System.Windows.Forms.Label
    Friend WithEvents txtGameServerPort As System.Windows.Forms.TextBox
    Friend WithEvents txtGameServerIP As System.Windows.Forms.TextBox
    Friend WithEvents lblSQLIP As System.Windows.Forms.Label
    Friend WithEvents txtSQLIP As System.Windows.Forms.TextBox
    Friend WithEvents lblSQLPassword As System.Windows.Forms.Label
    Friend WithEvents txtSQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblLoginServer As System.Windows.Forms.Label
    Friend WithEvents lblSelCharServer As System.Windows.Forms.Label
    Friend WithEvents lblGameServer As System.Windows.Forms.Label
    Friend WithEvents lblSQL As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSQLLogin As System.Windows.Forms.Label
    Friend WithEvents txtSQLLogin As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.txtLoginIP = New System.Windows.Forms.TextBox
        Me.txtLoginPort = New System.Windows.Forms.TextBox
        Me.txtLogDir = New System.Windows.Forms.TextBox
        Me.txtSelCharIP = New System.Windows.Forms.TextBox
        Me.txtSelCharPort = New System.Windows.Forms.TextBox
        Me.lblServerName = New System.Windows.Forms.Label
        Me.lblLoginIP = New System.Windows.Forms.Label
        Me.lblLoginPort = New System.Windows.Forms.Label
        Me.lblLogDir = New System.Windows.Forms.Label
        Me.lblSelCharIP = New System.Windows.Forms.Label
        Me.lblSelCharPort = New System.Windows.Forms.Label
        Me.chkEnableLogging = New System.Windows.Forms.CheckBox
        Me.chkEnableMakingID = New System.Windows.Forms.CheckBox
        Me.chkForceUpdateAccount = New System.Windows.Forms.CheckBox
        Me.lblGameServerPort = New System.Windows.Forms.Label
        Me.lblGameServerIP = New System.Windows.Forms.Label
        Me.txtGameServerPort = New System.Windows.Forms.TextBox
        Me.txtGameServerIP = New System.Windows.Forms.TextBox
        Me.lblSQLLogin = New System.Windows.Forms.Label
        Me.lblSQLIP = New System.Windows.Forms.Label
        Me.txtSQLLogin = New System.Windows.Forms.TextBox
        Me.txtSQLIP = New System.Windows.Forms.TextBox
        Me.lblSQLPassword = New System.Windows.Forms.Label
        Me.txtSQLPassword = New System.Windows.Forms.TextBox
        Me.lblLoginServer = New System.Windows.Forms.Label
        Me.lblSelCharServer = New System.Windows.Forms.Label
        Me.lblGameServer = New System.Windows.Forms.Label
        Me.lblSQL = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(120, 48)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(104, 20)
        Me.txtServerName.TabIndex = 0
        Me.txtServerName.Text = ""
        '
        'txtLoginIP
        '
        Me.txtLoginIP.Location = New System.Drawing.Point(120, 80)
        Me.txtLoginIP.Name = "txtLoginIP"
        Me.txtLoginIP.Size = New System.Drawing.Size(104, 20)
        Me.txtLoginIP.TabIndex = 1
        Me.txtLoginIP.Text = ""
        '
        'txtLoginPort
        '
        Me.txtLoginPort.Location = New System.Drawing.Point(120, 104)
        Me.txtLoginPort.Name = "txtLoginPort"
        Me.txtLoginPort.Size = New System.Drawing.Size(104, 20)
        Me.txtLoginPort.TabIndex = 2
        Me.txtLoginPort.Text = ""
        '
        'txtLogDir
        '
        Me.txtLogDir.Location = New System.Drawing.Point(120, 176)
        Me.txtLogDir.Name = "txtLogDir"
        Me.txtLogDir.Size = New System.Drawing.Size(104, 20)
        Me.txtLogDir.TabIndex = 3
        Me.txtLogDir.Text = ""
        '
        'txtSelCharIP
        '
        Me.txtSelCharIP.Location = New System.Drawing.Point(120, 248)
        Me.txtSelCharIP.Name = "txtSelCharIP"
        Me.txtSelCharIP.Size = New System.Drawing.Size(104, 20)
        Me.txtSelCharIP.TabIndex = 4
        Me.txtSelCharIP.Text = ""
        '
        'txtSelCharPort
        '
        Me.txtSelCharPort.Location = New System.Drawing.Point(120, 272)
        Me.txtSelCharPort.Name = "txtSelCharPort"
        Me.txtSelCharPort.Size = New System.Drawing.Size(104, 20)
        Me.txtSelCharPort.TabIndex = 5
        Me.txtSelCharPort.Text = ""
        '
        'lblServerName
        '
        Me.lblServerName.BackColor = System.Drawing.Color.Transparent
        Me.lblServerName.Location = New System.Drawing.Point(24, 48)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(80, 16)
        Me.lblServerName.TabIndex = 6
        Me.lblServerName.Text = "Server Name:"
        '
        'lblLoginIP
        '
        Me.lblLoginIP.BackColor = System.Drawing.Color.Transparent
        Me.lblLoginIP.Location = New System.Drawing.Point(24, 80)
        Me.lblLoginIP.Name = "lblLoginIP"
        Me.lblLoginIP.Size = New System.Drawing.Size(80, 16)
        Me.lblLoginIP.TabIndex = 7
        Me.lblLoginIP.Text = "Login IP:"
        '
        'lblLoginPort
        '
        Me.lblLoginPort.BackColor = System.Drawing.Color.Transparent
        Me.lblLoginPort.Location = New System.Drawing.Point(24, 104)
        Me.lblLoginPort.Name = "lblLoginPort"
        Me.lblLoginPort.Size = New System.Drawing.Size(80, 16)
        Me.lblLoginPort.TabIndex = 8
        Me.lblLoginPort.Text = "Login Port:"
        '
        'lblLogDir
        '
        Me.lblLogDir.BackColor = System.Drawing.Color.Transparent
        Me.lblLogDir.Location = New System.Drawing.Point(24, 184)
        Me.lblLogDir.Name = "lblLogDir"
        Me.lblLogDir.Size = New System.Drawing.Size(80, 16)
        Me.lblLogDir.TabIndex = 9
        Me.lblLogDir.Text = "Log Directory:"
        '
        'lblSelCharIP
        '
        Me.lblSelCharIP.BackColor = System.Drawing.Color.Transparent
        Me.lblSelCharIP.Location = New System.Drawing.Point(24, 256)
        Me.lblSelCharIP.Name = "lblSelCharIP"
        Me.lblSelCharIP.Size = New System.Drawing.Size(80, 16)
        Me.lblSelCharIP.TabIndex = 10
        Me.lblSelCharIP.Text = "SelChar IP:"
        '
        'lblSelCharPort
        '
        Me.lblSelCharPort.BackColor = System.Drawing.Color.Transparent
        Me.lblSelCharPort.Location = New System.Drawing.Point(24, 280)
        Me.lblSelCharPort.Name = "lblSelCharPort"
        Me.lblSelCharPort.Size = New System.Drawing.Size(80, 16)
        Me.lblSelCharPort.TabIndex = 11
        Me.lblSelCharPort.Text = "SelCharPort"
        '
        'chkEnableLogging
        '
        Me.chkEnableLogging.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnableLogging.Location = New System.Drawing.Point(24, 160)
        Me.chkEnableLogging.Name = "chkEnableLogging"
        Me.chkEnableLogging.Size = New System.Drawing.Size(200, 16)
        Me.chkEnableLogging.TabIndex = 12
        Me.chkEnableLogging.Text = "Enable Logging:"
        '
        'chkEnableMakingID
        '
        Me.chkEnableMakingID.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnableMakingID.Location = New System.Drawing.Point(24, 128)
        Me.chkEnableMakingID.Name = "chkEnableMakingID"
        Me.chkEnableMakingID.Size = New System.Drawing.Size(200, 16)
        Me.chkEnableMakingID.TabIndex = 13
        Me.chkEnableMakingID.Text = "EnableMakingID:"
        '
        'chkForceUpdateAccount
        '
        Me.chkForceUpdateAccount.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkForceUpdateAccount.Location = New System.Drawing.Point(24, 144)
        Me.chkForceUpdateAccount.Name = "chkForceUpdateAccount"
        Me.chkForceUpdateAccount.Size = New System.Drawing.Size(200, 16)
        Me.chkForceUpdateAccount.TabIndex = 14
        Me.chkForceUpdateAccount.Text = "ForceUpdateAccount:"
        '
        'lblGameServerPort
        '
        Me.lblGameServerPort.BackColor = System.Drawing.Color.Transparent
        Me.lblGameServerPort.Location = New System.Drawing.Point(272, 72)
        Me.lblGameServerPort.Name = "lblGameServerPort"
        Me.lblGameServerPort.Size = New System.Drawing.Size(96, 16)
        Me.lblGameServerPort.TabIndex = 18
        Me.lblGameServerPort.Text = "GameServer Port:"
        '
        'lblGameServerIP
        '
        Me.lblGameServerIP.BackColor = System.Drawing.Color.Transparent
        Me.lblGameServerIP.Location = New System.Drawing.Point(272, 48)
        Me.lblGameServerIP.Name = "lblGameServerIP"
        Me.lblGameServerIP.Size = New System.Drawing.Size(88, 16)
        Me.lblGameServerIP.TabIndex = 17
        Me.lblGameServerIP.Text = "GameServer IP:"
        '
        'txtGameServerPort
        '
        Me.txtGameServerPort.Location = New System.Drawing.Point(368, 64)
        Me.txtGameServerPort.Name = "txtGameServerPort"
        Me.txtGameServerPort.Size = New System.Drawing.Size(104, 20)
        Me.txtGameServerPort.TabIndex = 16
        Me.txtGameServerPort.Text = ""
        '
        'txtGameServerIP
        '
        Me.txtGameServerIP.Location = New System.Drawing.Point(368, 40)
        Me.txtGameServerIP.Name = "txtGameServerIP"
        Me.txtGameServerIP.Size = New System.Drawing.Size(104, 20)
        Me.txtGameServerIP.TabIndex = 15
        Me.txtGameServerIP.Text = ""
        '
        'lblSQLLogin
        '
        Me.lblSQLLogin.BackColor = System.Drawing.Color.Transparent
        Me.lblSQLLogin.Location = New System.Drawing.Point(272, 168)
        Me.lblSQLLogin.Name = "lblSQLLogin"
        Me.lblSQLLogin.Size = New System.Drawing.Size(80, 16)
        Me.lblSQLLogin.TabIndex = 22
        Me.lblSQLLogin.Text = "SQL Login:"
        '
        'lblSQLIP
        '
        Me.lblSQLIP.BackColor = System.Drawing.Color.Transparent
        Me.lblSQLIP.Location = New System.Drawing.Point(272, 144)
        Me.lblSQLIP.Name = "lblSQLIP"
        Me.lblSQLIP.Size = New System.Drawing.Size(80, 16)
        Me.lblSQLIP.TabIndex = 21
        Me.lblSQLIP.Text = "SQL IP:"
        '
        'txtSQLLogin
        '
        Me.txtSQLLogin.Location = New System.Drawing.Point(368, 160)
        Me.txtSQLLogin.Name = "txtSQLLogin"
        Me.txtSQLLogin.Size = New System.Drawing.Size(104, 20)
        Me.txtSQLLogin.TabIndex = 20
        Me.txtSQLLogin.Text = ""
        '
        'txtSQLIP
        '
        Me.txtSQLIP.Location = New System.Drawing.Point(368, 136)
        Me.txtSQLIP.Name = "txtSQLIP"
        Me.txtSQLIP.Size = New System.Drawing.Size(104, 20)
        Me.txtSQLIP.TabIndex = 19
        Me.txtSQLIP.Text = ""
        '
        'lblSQLPassword
        '
        Me.lblSQLPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblSQLPassword.Location = New System.Drawing.Point(272, 192)
        Me.lblSQLPassword.Name = "lblSQLPassword"
        Me.lblSQLPassword.Size = New System.Drawing.Size(88, 16)
        Me.lblSQLPassword.TabIndex = 24
        Me.lblSQLPassword.Text = "SQL Password:"
        '
        'txtSQLPassword
        '
        Me.txtSQLPassword.Location = New System.Drawing.Point(368, 184)
        Me.txtSQLPassword.Name = "txtSQLPassword"
        Me.txtSQLPassword.Size = New System.Drawing.Size(104, 20)
        Me.txtSQLPassword.TabIndex = 23
        Me.txtSQLPassword.Text = ""
        '
        'lblLoginServer
        '
        Me.lblLoginServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoginServer.Location = New System.Drawing.Point(24, 8)
        Me.lblLoginServer.Name = "lblLoginServer"
        Me.lblLoginServer.Size = New System.Drawing.Size(200, 24)
        Me.lblLoginServer.TabIndex = 25
        Me.lblLoginServer.Text = "Login Server"
        Me.lblLoginServer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSelCharServer
        '
        Me.lblSelCharServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelCharServer.Location = New System.Drawing.Point(24, 216)
        Me.lblSelCharServer.Name = "lblSelCharServer"
        Me.lblSelCharServer.Size = New System.Drawing.Size(200, 24)
        Me.lblSelCharServer.TabIndex = 26
        Me.lblSelCharServer.Text = "SelChar Server"
        Me.lblSelCharServer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGameServer
        '
        Me.lblGameServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGameServer.Location = New System.Drawing.Point(272, 8)
        Me.lblGameServer.Name = "lblGameServer"
        Me.lblGameServer.Size = New System.Drawing.Size(200, 24)
        Me.lblGameServer.TabIndex = 27
        Me.lblGameServer.Text = "Game Server"
        Me.lblGameServer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSQL
        '
        Me.lblSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQL.Location = New System.Drawing.Point(272, 104)
        Me.lblSQL.Name = "lblSQL"
        Me.lblSQL.Size = New System.Drawing.Size(200, 24)
        Me.lblSQL.TabIndex = 28
        Me.lblSQL.Text = "SQL"
        Me.lblSQL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(288, 256)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 32)
        Me.btnOK.TabIndex = 29
        Me.btnOK.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(392, 256)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 32)
        Me.btnCancel.TabIndex = 30
        Me.btnCancel.Text = "&Cancel"
        '
        'frmSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(490, 312)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblSQL)
        Me.Controls.Add(Me.lblGameServer)
        Me.Controls.Add(Me.lblSelCharServer)
        Me.Controls.Add(Me.lblLoginServer)
        Me.Controls.Add(Me.lblSQLPassword)
        Me.Controls.Add(Me.txtSQLPassword)
        Me.Controls.Add(Me.lblSQLLogin)
        Me.Controls.Add(Me.lblSQLIP)
        Me.Controls.Add(Me.txtSQLLogin)
        Me.Controls.Add(Me.txtSQLIP)
        Me.Controls.Add(Me.lblGameServerPort)
        Me.Controls.Add(Me.lblGameServerIP)
        Me.Controls.Add(Me.txtGameServerPort)
        Me.Controls.Add(Me.txtGameServerIP)
        Me.Controls.Add(Me.chkForceUpdateAccount)
        Me.Controls.Add(Me.chkEnableMakingID)
        Me.Controls.Add(Me.chkEnableLogging)
        Me.Controls.Add(Me.lblSelCharPort)
        Me.Controls.Add(Me.lblSelCharIP)
        Me.Controls.Add(Me.lblLogDir)
        Me.Controls.Add(Me.lblLoginPort)
        Me.Controls.Add(Me.lblLoginIP)
        Me.Controls.Add(Me.lblServerName)
        Me.Controls.Add(Me.txtSelCharPort)
        Me.Controls.Add(Me.txtSelCharIP)
        Me.Controls.Add(Me.txtLogDir)
        Me.Controls.Add(Me.txtLoginPort)
        Me.Controls.Add(Me.txtLoginIP)
        Me.Controls.Add(Me.txtServerName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.ResumeLayout(False)

    End Sub
End Class
