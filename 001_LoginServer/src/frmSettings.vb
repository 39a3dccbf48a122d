' Shows the server's Config values in a settings form and writes edits back. On load, each Config
' field is copied into its text box or check box. OK first converts the three port fields to
' integers, and only then overwrites Config, rewrites the config file through SaveConfig, closes
' the form and logs the change. Cancel closes without touching Config. SaveConfig rebuilds the
' whole file from Config as [Server], [SelChar], [GameServer] and [SQL] sections of key=value
' lines.
Imports System.IO

Public Class frmSettings

#Region "Form Events"
    ''' <summary>
    ''' Ports are Integers in Config, so CStr turns them into text; the other fields map straight
    ''' across.
    ''' </summary>
    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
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
        chkEnableMakingID.Checked = Config.EnableMakingID
        chkForceUpdateAccount.Checked = Config.ForceUpdateAccount
        chkEnableLogging.Checked = Config.EnableLogging
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' CInt raises an error on empty or non-numeric text, so the ports are read before Config
        ' is changed. It rounds decimals, so "6900.5" becomes 6900.
        Dim nLoginPort, nSelChrPort, nGamePort As Integer
        Try
            nLoginPort = CInt(txtLoginPort.Text)
            nSelChrPort = CInt(txtSelCharPort.Text)
            nGamePort = CInt(txtGameServerPort.Text)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            MsgBox("Ports must be whole numbers.")
            Exit Sub
        End Try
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
        Config.EnableMakingID = chkEnableMakingID.Checked
        Config.ForceUpdateAccount = chkForceUpdateAccount.Checked
        Config.EnableLogging = chkEnableLogging.Checked

        ' Saving runs before Close, so if writing the file throws, the form stays open while
        ' Config already holds the new values. Close does not end this method, so both log calls
        ' after it still run.
        Call SaveConfig()
        Me.Close()
        Call AddLog("Settings", "Settings Updated")
        Log("Settings", "The servers settings were updated and saved.", LogColor.Debug)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
#End Region

#Region "Save Config"
    ''' <summary>
    ''' Every Config field is written, not only those shown in the form, so values set elsewhere in
    ''' Config are saved as well.
    ''' </summary>
    Public Sub SaveConfig()

        Dim SaveString As String
        Dim FileX As TextWriter

        ' Booleans concatenate as "True" or "False" and ports as plain decimal digits, for example
        ' "LoginPort=6900".
        SaveString = "[Server]" & vbNewLine & _
            "ServerName=" & Config.ServerName & vbNewLine & _
            "LoginIP=" & Config.LoginIP & vbNewLine & _
            "LoginPort=" & Config.LoginPort & vbNewLine & _
            "EnableMakingID=" & Config.EnableMakingID & vbNewLine & _
            "EnableLogging=" & Config.EnableLogging & vbNewLine & _
            "ForceUpdateAccount=" & Config.ForceUpdateAccount & vbNewLine & _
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
            "SqlIp=" & Config.SQLIP

        ' Kill raises an error when the file does not exist, so this needs an existing config
        ' file; the old file is removed before CreateText writes the new one.
        Kill(Config.ConfigFile)
        FileX = File.CreateText(Config.ConfigFile)
        FileX.Write(SaveString)
        FileX.Close()

    End Sub
#End Region

End Class
