Imports System.IO

''' <summary>
''' Dialog that copies Config into the fields on load and writes them back only on OK; Cancel leaves
''' Config untouched.
''' </summary>
Public Class frmSettings

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtServerName.Text = Config.ServerName
        txtLoginIP.Text = Config.LoginIP
        txtLoginPort.Text = Config.LoginPort
        txtLogDir.Text = Config.LogDir
        txtClientVersion.Text = Config.ClientVersion
        txtSelCharIP.Text = Config.SelChrIP
        txtSelCharPort.Text = Config.SelChrPort
        txtGameServerIP.Text = Config.GameIP
        txtGameServerPort.Text = Config.GamePort
        txtSQLIP.Text = Config.SQLIP
        txtSQLLogin.Text = Config.SQLLogin
        txtSQLPassword.Text = Config.SQLPass
        chkEnableLogging.Checked = Config.EnableLogging
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Config.ServerName = txtServerName.Text
        Config.LoginIP = txtLoginIP.Text
        ' CInt throws on empty or non-numeric text, so fields assigned above stay changed in
        ' Config while nothing is saved.
        Config.LoginPort = CInt(txtLoginPort.Text)
        Config.LogDir = txtLogDir.Text
        Config.ClientVersion = CLng(txtClientVersion.Text)
        Config.SelChrIP = txtSelCharIP.Text
        Config.SelChrPort = CInt(txtSelCharPort.Text)
        Config.GameIP = txtGameServerIP.Text
        Config.GamePort = CInt(txtGameServerPort.Text)
        Config.SQLIP = txtSQLIP.Text
        Config.SQLLogin = txtSQLLogin.Text
        Config.SQLPass = txtSQLPassword.Text
        Config.EnableLogging = chkEnableLogging.Checked

        Call SaveConfig()
        ' Closing does not end this handler; both log calls still run.
        Me.Close()
        AddLog("Settings", "Settings Updated")
        Log("Settings", "The servers settings were updated and saved.", 0)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Public Sub SaveConfig()
        ' Kill raises an error when the file is missing, so the config file must already exist.
        Kill(Config.ConfigFile)

        Dim writer As TextWriter = File.CreateText(Config.ConfigFile)
        Dim sline As String

        writer.Write(sline)
        writer.Close()
    End Sub

End Class
