' Keeps the server's shared state in module-level fields that any code in the project can reach.
' This covers the forms, the settings object, the thread that runs StartServer, the lookup tables
' held as Hashtables, and the two SQL Server connections.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Threading

Module modVariables

    Public FrmMain As Form1
    Public SettingsFrm As frmSettings

    ''' <summary>
    ''' Declared before the connection strings, since module fields are initialised in declaration
    ''' order and those strings read its SQL fields.
    ''' </summary>
    Public Config As New modSettings.Settings
    Public LoadServer As New System.Threading.Thread(AddressOf StartServer)

    Public gspw As String = "YOUR_GAME_SERVER_PASSWORD"

    Public MyServer As Boolean = True

    Public Certification As Integer
    ''' <summary>
    ''' ProcessQueue keeps polling while this is zero or more, and it skips the session scan when
    ''' this is zero.
    ''' </summary>
    Public UserCount As Integer

    Public Notice As String = "Welcome to Unleashed Mir" & vbNewLine & vbNewLine & vbNewLine & "Created by Greywolf & Ember"

    '=================
    'Window Messages
    '=================
    Public WelcomeMessage = "Welcome to Unleashed Mir by Greywolf & Ember"

    '=======================
    'Player List
    '=======================
    Public PlayerList As New Hashtable

    '=======================
    'NPC / Monster Lists
    '=======================
    Public NpcList As New Hashtable
    Public MonsterList As New Hashtable
    Public MonsterStatsList As New Hashtable
    Public MonsterDropItemList As New Hashtable

    '=======================
    'Stats / Exp List
    '=======================

    Public MaxExpList(50) As Long

    '=======================
    'Items Lists
    '=======================
    Public ItemList As New Hashtable
    Public ItemStatList As New Hashtable
    Public PlayerItemList As New Hashtable
    Public ObjectList As New Hashtable
    Public Maps As New Hashtable

    '=============
    'Game Masters
    '=============
    Public GameMasterList As New Hashtable

    ''' <summary>
    ''' Both strings take the server, login and password from Config, trimmed; only the catalog
    ''' differs, GameAccount here and GameDB below.
    ''' </summary>
    Public SqlConnAcc As New SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameAccount;User ID=" & Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")
    Public SqlConnDB As New SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameDB;User ID=" & Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")

End Module
