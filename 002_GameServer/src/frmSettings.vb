Imports System.IO

''' <summary>
''' Dialog that copies Config into the fields on load and writes them back only on OK; Cancel leaves
''' Config untouched.
''' </summary>
Public Class frmSettings

    ''' <summary>
    ''' Each Config value is copied into its field, and numeric values such as LoginPort become text
    ''' here, which is why the OK handler has to parse them back before storing them.
    ''' </summary>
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

    ''' <summary>
    ''' The order is parse, copy into Config, write the file, close, then log; when parsing fails,
    ''' nothing in Config changes and the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' CInt and CLng throw on empty or non-numeric text, so the numbers are read before Config
        ' is changed.
        Dim nLoginPort, nSelChrPort, nGamePort As Integer
        Dim nClientVersion As Long
        Try
            nLoginPort = CInt(txtLoginPort.Text)
            nClientVersion = CLng(txtClientVersion.Text)
            nSelChrPort = CInt(txtSelCharPort.Text)
            nGamePort = CInt(txtGameServerPort.Text)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            MsgBox("Ports and the client version must be whole numbers.")
            Exit Sub
        End Try
        ' Text fields are stored exactly as typed, so empty strings pass straight into Config and
        ' then into the file.
        Config.ServerName = txtServerName.Text
        Config.LoginIP = txtLoginIP.Text
        Config.LoginPort = nLoginPort
        Config.LogDir = txtLogDir.Text
        Config.ClientVersion = nClientVersion
        Config.SelChrIP = txtSelCharIP.Text
        Config.SelChrPort = nSelChrPort
        Config.GameIP = txtGameServerIP.Text
        Config.GamePort = nGamePort
        Config.SQLIP = txtSQLIP.Text
        Config.SQLLogin = txtSQLLogin.Text
        Config.SQLPass = txtSQLPassword.Text
        Config.EnableLogging = chkEnableLogging.Checked

        ' SaveConfig writes every Config value, including the [Game] settings this dialog never
        ' shows, so those are rewritten from whatever Config currently holds.
        Call SaveConfig()
        ' Closing does not end this handler; both log calls still run.
        Me.Close()
        AddLog("Settings", "Settings Updated")
        Log("Settings", "The servers settings were updated and saved.", 0)
    End Sub

    ''' <summary>
    ''' Cancel closes without touching Config or the config file.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole config file from Config in one write; nothing from the old file is merged
    ''' back in.
    ''' </summary>
    Public Sub SaveConfig()
        ' Kill raises an error when the file is missing, so the config file must already exist.
        Kill(Config.ConfigFile)

        ' File.CreateText opens the file for UTF-8 text.
        Dim writer As TextWriter = File.CreateText(Config.ConfigFile)
        ' Booleans concatenate as "True" or "False" and numbers in their default form, so a
        ' LoginPort of 7000 becomes "LoginPort=7000"; the keys written here, such as SelcharIp,
        ' are what appear in the file rather than the property names, sections are separated by a
        ' blank line, and no newline follows StartItem5.
        Dim sline As String = "[Server]" & vbNewLine & _
            "ServerName=" & Config.ServerName & vbNewLine & _
            "LoginIP=" & Config.LoginIP & vbNewLine & _
            "LoginPort=" & Config.LoginPort & vbNewLine & _
            "ClientVersion=" & Config.ClientVersion & vbNewLine & _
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
            "SqlIp=" & Config.SQLIP & vbNewLine & vbNewLine & _
            "[Game]" & vbNewLine & _
            "MapFolder=" & Config.MapFolder & vbNewLine & _
            "NpcFolder=" & Config.NpcFolder & vbNewLine & _
            "DropItemsFolder=" & Config.DropItemsFolder & vbNewLine & _
            "ShoutLevel=" & Config.ShoutLevel & vbNewLine & _
            "StartMap=" & Config.StartMap & vbNewLine & _
            "StartX=" & Config.StartX & vbNewLine & _
            "StartY=" & Config.StartY & vbNewLine & _
            "StartGold=" & Config.StartGold & vbNewLine & _
            "StartItem1=" & Config.StartItem1 & vbNewLine & _
            "StartItem2=" & Config.StartItem2 & vbNewLine & _
            "StartItem3=" & Config.StartItem3 & vbNewLine & _
            "StartItem4=" & Config.StartItem4 & vbNewLine & _
            "StartItem5=" & Config.StartItem5

        writer.Write(sline)
        ' Close flushes the buffered text and releases the file; without it the contents may never
        ' reach disk.
        writer.Close()
    End Sub

End Class
