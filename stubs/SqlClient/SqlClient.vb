' Stand-in for SQL Server's System.Data.SqlClient, which can't be had here. It keeps only the
' members the servers call and hands their SQL on to SQLite (Mono.Data.Sqlite): each Initial
' Catalog is the file <catalog>.db in the working folder, made from <catalog>.sql when it is
' missing. The SQL goes through as written, less the ODBC time escapes SQLite can't read.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlClient

    Public Class SqlConnection
        Friend ReadOnly Connection As SqliteConnection
        Private ReadOnly Catalog As String

        Public Sub New(ByVal ConnectionString As String)
            Dim Found As Match = Regex.Match(ConnectionString, "Initial Catalog=([^;]*)", RegexOptions.IgnoreCase)
            Catalog = Found.Groups(1).Value.Trim()
            Connection = New SqliteConnection("Data Source=" & Path.Combine(Environment.CurrentDirectory, Catalog & ".db"))
        End Sub

        ''' <summary>
        ''' Opens the catalog's file; a catalog met for the first time is built from its script.
        ''' </summary>
        Public Sub Open()
            SyncLock Connection
                Dim IsNew As Boolean = Not File.Exists(Path.Combine(Environment.CurrentDirectory, Catalog & ".db"))
                Connection.Open()
                If IsNew Then
                    Using Script As New SqliteCommand(File.ReadAllText(Path.Combine(Environment.CurrentDirectory, Catalog & ".sql")), Connection)
                        Script.ExecuteNonQuery()
                    End Using
                End If
            End SyncLock
        End Sub

        Public Sub Close()
            SyncLock Connection
                Connection.Close()
            End SyncLock
        End Sub
    End Class

    Public Class SqlParameterCollection
        Friend ReadOnly Values As New List(Of KeyValuePair(Of String, Object))

        Public Sub AddWithValue(ByVal ParameterName As String, ByVal Value As Object)
            Values.Add(New KeyValuePair(Of String, Object)(ParameterName, Value))
        End Sub
    End Class

    Public Class SqlCommand
        Implements IDisposable

        Private ReadOnly Sql As String
        Private ReadOnly Owner As SqlConnection
        Public ReadOnly Parameters As New SqlParameterCollection

        Public Sub New(ByVal CommandText As String, ByVal Connection As SqlConnection)
            Sql = CommandText
            Owner = Connection
        End Sub

        ''' <summary>
        ''' { fn now() } is the local time now; "{ fn now() } - 'hh:mm:ss'" is that long before.
        ''' </summary>
        Private Shared Function Translate(ByVal Text As String) As String
            Text = Regex.Replace(Text, "\{\s*fn\s+now\(\s*\)\s*\}\s*-\s*'(\d+):(\d+):(\d+)'", "datetime('now','localtime','-$1 hours','-$2 minutes','-$3 seconds')", RegexOptions.IgnoreCase)
            Return Regex.Replace(Text, "\{\s*fn\s+now\(\s*\)\s*\}", "datetime('now','localtime')", RegexOptions.IgnoreCase)
        End Function

        Private Function Prepare() As SqliteCommand
            Dim Command As New SqliteCommand(Translate(Sql), Owner.Connection)
            For Each Pair As KeyValuePair(Of String, Object) In Parameters.Values
                Command.Parameters.AddWithValue(Pair.Key, Pair.Value)
            Next
            Return Command
        End Function

        ''' <summary>
        ''' Runs the statement under the connection's lock and reads every row at once, so socket
        ''' threads that share one connection never interleave.
        ''' </summary>
        Public Function ExecuteReader() As SqlDataReader
            SyncLock Owner.Connection
                Using Command As SqliteCommand = Prepare()
                    Using Reader As SqliteDataReader = Command.ExecuteReader()
                        Return New SqlDataReader(Reader)
                    End Using
                End Using
            End SyncLock
        End Function

        Public Function ExecuteNonQuery() As Integer
            SyncLock Owner.Connection
                Using Command As SqliteCommand = Prepare()
                    Return Command.ExecuteNonQuery()
                End Using
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlDataReader
        Private ReadOnly Columns As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly Rows As New List(Of Object())
        Private Position As Integer = -1

        Friend Sub New(ByVal Reader As SqliteDataReader)
            For I As Integer = 0 To Reader.FieldCount - 1
                If Not Columns.ContainsKey(Reader.GetName(I)) Then Columns.Add(Reader.GetName(I), I)
            Next
            While Reader.Read()
                Dim Row(Reader.FieldCount - 1) As Object
                Reader.GetValues(Row)
                Rows.Add(Row)
            End While
        End Sub

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return Rows.Count > 0
            End Get
        End Property

        Public Function Read() As Boolean
            Position += 1
            Return Position < Rows.Count
        End Function

        Default Public ReadOnly Property Item(ByVal Name As String) As Object
            Get
                Return Rows(Position)(Columns(Name))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
            Get
                Return Rows(Position)(Index)
            End Get
        End Property

        Public Sub Close()
        End Sub
    End Class

End Namespace
