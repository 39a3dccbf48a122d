' Shared state for the character-select server: forms, settings, the server thread, a user tally
' and list, and the game-account database connection.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Threading.Thread

Module modVariables

    Public FrmMain As Form1
    Public SettingsFrm As frmSettings

    Public Config As New Settings
    Public LoadServer As New Thread(AddressOf StartServer)

    Public Certification As Integer
    Public UserCount As Integer
    Public UserList As New Hashtable

    ''' <summary>
    ''' Built once during module initialization from Config, which is declared above it, so later
    ''' changes to Config's SQL values do not reach this connection.
    ''' </summary>
    Public SqlConnacc As New SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameAccount;User ID=" & _
        Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")

End Module
