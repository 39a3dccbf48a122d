Imports System.Data.SqlClient
Imports Game_Server
Imports Xunit

' The game server as its program starts it (Form1's Load starts StartServer) on GamePort 17200
' of the shipped GameServer.ini, with its seed map, NPC, items and monster; accounts and
' characters as the login and select-char servers leave them.
Public Module GameHost
    Private Started As Boolean
    Public Window As Form1

    Public Sub Start()
        If Started Then Exit Sub
        Started = True
        PrepareFolder()
        Window = New Form1
        Window.Show()
        WaitForLog(Window.lstLog, "::::Game Server started::::")
    End Sub

    Public Function Rows(ByVal Sql As String, ByVal Value As String) As List(Of String)
        Dim Command As New SqlCommand(Sql, SqlConnAcc)
        Command.Parameters.AddWithValue("@Value", Value)
        Dim Reader As SqlDataReader = Command.ExecuteReader()
        Rows = New List(Of String)
        While Reader.Read()
            Rows.Add(CStr(Reader(0)))
        End While
    End Function

    Public Sub Execute(ByVal Sql As String, ByVal Value As String)
        Dim Command As New SqlCommand(Sql, SqlConnAcc)
        Command.Parameters.AddWithValue("@Value", Value)
        Command.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' An account with password pw and certificate 777, and a new character on it, as the login
    ''' and select-char servers leave them.
    ''' </summary>
    Public Sub MakeCharacter(ByVal Login As String, ByVal Name As String, Optional ByVal Gender As Integer = 0)
        Execute("INSERT INTO TBL_Account (Username, Password, Certification) VALUES (@Value, '" & GenerateHash("pw") & "', '777')", Login)
        Execute("INSERT INTO TBL_Chars (LoginID, Character, Class, Gender, Hair, Level) VALUES ('" & Login & "', @Value, 0, " & Gender & ", 1, 0)", Name)
    End Sub

    ''' <summary>
    ''' The next chat line, past the shouts the monsters' wandering sends to everyone.
    ''' </summary>
    Public Function Said(ByVal User As Client) As Reply
        Do
            Said = User.Expect(134)
        Loop While Said.Body.StartsWith("(*)[Server] Monster ")
    End Function

    ''' <summary>
    ''' A character that has played before, standing at X, Y of map 0 with 30 HP.
    ''' </summary>
    Public Sub Place(ByVal Name As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Job As Integer = 0, Optional ByVal Gender As Integer = 0, Optional ByVal Gold As Integer = 0)
        Execute("INSERT INTO TBL_Account (Username, Password, Certification) VALUES (@Value, '" & GenerateHash("pw") & "', '777')", "a" & Name)
        Execute("INSERT INTO TBL_Chars (LoginID, Character, Class, Gender, Level, Map, X, Y, HomeMap, HomeX, HomeY, HP, MP, Gold) VALUES ('a" & Name & "', @Value, " & Job & ", " & Gender & ", 1, '0', " & X & ", " & Y & ", '0', 10, 10, 30, 10, " & Gold & ")", Name)
    End Sub

    ''' <summary>
    ''' A placed character in the world; Id is its object id there.
    ''' </summary>
    Public Function Enter(ByVal Name As String, ByRef Id As Integer) As Client
        Dim User As New Client(17200)
        User.Send(127, "a" & Name & "/" & Name & "/777/20051201/pw")
        User.Expect(125)
        User.Send(130)
        Id = CInt(User.Expect(131).Recog)
        User.Expect(128)
        Return User
    End Function

    ''' <summary>
    ''' Connects as the client does after the select-char server: 127 for the notice, then 130.
    ''' </summary>
    Public Function EnterGame(ByVal Login As String, ByVal Name As String) As Client
        Dim User As New Client(17200)
        User.Send(127, Login & "/" & Name & "/777/20051201/pw")
        User.Expect(125)
        User.Send(130)
        User.Expect(128)
        Return User
    End Function
End Module
