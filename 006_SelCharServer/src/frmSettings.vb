Imports System.IO

''' <summary>
''' The select-char server's settings dialog. It shares the login server's designer file: the
''' two switches there are this server's EnableCreateChar and EnableDelChar.
''' </summary>
Public Class frmSettings

    ''' <summary>
    ''' Fills every control from the live Config, so reopening the dialog shows the values last
    ''' saved or loaded, not what was typed before a Cancel.
    ''' </summary>
    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkEnableMakingID.Text = "EnableCreateChar:"
        chkForceUpdateAccount.Text = "EnableDelChar:"
        txtServerName.Text = Config.ServerName
        txtLoginIP.Text = Config.LoginIP
        txtLoginPort.Text = CStr(Config.LoginPort)
        txtLogDir.Text = Config.LogDir
        txtSelCharIP.Text = Config.SelChrIP
        txtSelCharPort.Text = CStr(Config.SelChrPort)
        txtGameServerIP.Text = Config.GameIP
        txtGameServerPort.Text = CStr(Config.GamePort)
        txtSQLIP.Text = Config.SQLIP
        txtSQLLogin.Text = Config.SQLLogin
        txtSQLPassword.Text = Config.SQLPass
        chkEnableMakingID.Checked = Config.EnableCreateChar
        chkForceUpdateAccount.Checked = Config.EnableDelChar
        chkEnableLogging.Checked = Config.EnableLogging
    End Sub

    ''' <summary>
    ''' Ports are the only fields converted, so they are the only ones that can make OK fail.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' CInt throws on empty or non-numeric text, so the ports are read before Config is changed.
        Dim nLoginPort, nSelChrPort, nGamePort As Integer
        ' Only the two conversion errors are caught: text such as "abc" raises
        ' InvalidCastException and "99999999999" raises OverflowException; either way Config is
        ' left untouched.
        Try
            nLoginPort = CInt(txtLoginPort.Text)
            nSelChrPort = CInt(txtSelCharPort.Text)
            nGamePort = CInt(txtGameServerPort.Text)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            MsgBox("Ports must be whole numbers.")
            Exit Sub
        End Try
        ' Text fields are copied as typed, empty strings included.
        Config.ServerName = txtServerName.Text
        Config.LoginIP = txtLoginIP.Text
        Config.LoginPort = nLoginPort
        Config.LogDir = txtLogDir.Text
        Config.SelChrIP = txtSelCharIP.Text
        Config.SelChrPort = nSelChrPort
        Config.GameIP = txtGameServerIP.Text
        Config.GamePort = nGamePort
        Config.SQLIP = txtSQLIP.Text
        Config.SQLLogin = txtSQLLogin.Text
        Config.SQLPass = txtSQLPassword.Text
        Config.EnableCreateChar = chkEnableMakingID.Checked
        Config.EnableDelChar = chkForceUpdateAccount.Checked
        Config.EnableLogging = chkEnableLogging.Checked

        ' The file is written from Config after it is updated, so it mirrors what the running
        ' server now holds; this method does not call StartServer or Listen, so a changed port or
        ' SQL address is only in Config and the file.
        Call SaveConfig()
        Me.Close()
        Call AddLog("Settings", "Settings Updated")
        Log("Settings", "The servers settings were updated and saved.", LogColor.Debug)
    End Sub

    ''' <summary>
    ''' Closes without touching Config or the file, dropping every edit.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes SelCharServer.ini with the keys modSettings reads.
    ''' </summary>
    Public Sub SaveConfig()
        ' WriteAllText replaces the whole file, so any key or comment line not written here is
        ' lost on save; Booleans concatenate as "True" or "False", which CBool reads back, and the
        ' bracketed section lines hold no "=".
        File.WriteAllText(Config.ConfigFile, "[Server]" & vbNewLine & _
            "ServerName=" & Config.ServerName & vbNewLine & _
            "LoginIP=" & Config.LoginIP & vbNewLine & _
            "LoginPort=" & Config.LoginPort & vbNewLine & _
            "EnableCreateChar=" & Config.EnableCreateChar & vbNewLine & _
            "EnableDelChar=" & Config.EnableDelChar & vbNewLine & _
            "EnableLogging=" & Config.EnableLogging & vbNewLine & _
            "LogDir=" & Config.LogDir & vbNewLine & vbNewLine & _
            "[SelChar]" & vbNewLine & _
            "SelcharIp=" & Config.SelChrIP & vbNewLine & _
            "SelcharPort=" & Config.SelChrPort & vbNewLine & vbNewLine & _
            "[GameServer]" & vbNewLine & _
            "GameServerIP=" & Config.GameIP & vbNewLine & _
            "GameServerPort=" & Config.GamePort & vbNewLine & vbNewLine & _
            "[SQL]" & vbNewLine & _
            "SqlLogin=" & Config.SQLLogin & vbNewLine & _
            "SqlPass=" & Config.SQLPass & vbNewLine & _
            "SqlIp=" & Config.SQLIP)
    End Sub

End Class
