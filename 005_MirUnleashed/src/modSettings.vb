''' <summary>
''' Holds the login, character-select and game server addresses, ports and server name with local
''' defaults. When the class is constructed, some of these are replaced from key=value lines in
''' Game.ini.
''' </summary>
Module modSettings
    Public Class Settings
        Public ServerName As String = "Test"
        Public LoginIP As String = "127.0.0.1"
        Public LoginPort As Integer = 17000
        Public SelChrIP As String = "127.0.0.1"
        Public SelChrPort As Integer = 17100
        Public GameIP As String = "127.0.0.1"
        Public GamePort As Integer = 17200

        Public ConfigFile As String = "Game.ini"

        Public Sub New()
            ' Without the file, the message is shown and every field keeps its default.
            If System.IO.File.Exists(ConfigFile) = False Then
                ShowMessage("Configuration file not found.", MessageStyle.OkOnly)
                Exit Sub
            End If

            Dim tr As System.IO.TextReader
            Dim tmpName As String
            Dim tr_Line() As String
            tr = System.IO.File.OpenText(ConfigFile)
            tmpName = tr.ReadLine
            ' At end of file ReadLine returns Nothing, so the next IndexOf call raises an error
            ' that jumps to L0, where the reader is closed. Reading also stops at the sentinel
            ' line in the loop condition.
            On Error GoTo L0
            Do Until tmpName = "sajfahfoaso"
                If tmpName.IndexOf("=") = -1 Then
                    tmpName = tr.ReadLine
                    Continue Do
                End If
                ' Only the text between the first and second '=' is used as the value. Only
                ' ServerName and IP are read, and IP sets LoginIP alone.
                tr_Line = tmpName.Split("=")
                Select Case tr_Line(0)
                    Case "ServerName"
                        ServerName = tr_Line(1)
                    Case "IP"
                        LoginIP = tr_Line(1)
                End Select
                tmpName = tr.ReadLine
            Loop
L0:
            tr.Close()
        End Sub
    End Class
End Module
