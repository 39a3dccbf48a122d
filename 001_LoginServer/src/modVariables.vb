''' <summary>
''' Holds process-wide shared state: form references, loaded settings, the server thread, the user
''' and ban tables, and the account database connection.
''' </summary>
Module modVariables

    Public FrmMain As Form1
    Public SettingsFrm As frmSettings
    Public Config As New modSettings.Settings
    Public LoadServer As New System.Threading.Thread(AddressOf modMainServer.StartServer)
    Public Certification As Integer
    Public UserCount As Integer
    Public UserList As New Hashtable
    ''' <summary>
    ''' Built when the module initializes, after Config above, so it uses the SQL values read from
    ''' the settings file.
    ''' </summary>
    Public SqlConnacc As New System.Data.SqlClient.SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameAccount;User ID=" & Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")
    Public BannedIPs As New Hashtable

End Module
