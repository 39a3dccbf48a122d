''' <summary>
''' Loads server configuration from a key=value text file into a Settings object and keeps the field
''' defaults wherever a key is absent. The constructor does all the work. It checks that the file
''' exists, then reads the file line by line and matches each key against a fixed list. It stops at
''' a marker line, at end of file or at the first error.
''' </summary>
Module modSettings
    Public Class Settings
        Public ServerName As String = "Test"
        Public LoginIP As String = "127.0.0.1"
        Public LoginPort As Integer = 7000
        Public SelChrIP As String = "127.0.0.1"
        Public SelChrPort As Integer = 7100
        Public GameIP As String = "127.0.0.1"
        Public GamePort As Integer = 7200
        Public SQLLogin As String
        Public SQLPass As String
        Public SQLIP As String
        Public EnableMakingID As Boolean
        Public EnableLogging As Boolean
        Public ForceUpdateAccount As Boolean
        Public LogDir As String
        Public ConfigFile As String = "LoginServer.ini"

		Public Sub New()
			'verifies if config file exists
            If System.IO.File.Exists(ConfigFile) = False Then
                ' Without the file the constructor returns early, so every field keeps its
                ' initializer value and the SQL, logging and flag fields stay unset.
                MsgBox("Error: Configuration file missing", MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, "Error")
                Exit Sub
			End If

			'starts reading from start of file
			Dim s As String
            Dim t As IO.TextReader = IO.File.OpenText(ConfigFile)
            s = t.ReadLine

			'if nothing read and not encountered end marker, skip this
			'loop, else, loop until end
            On Error GoTo ende
            ' At end of file ReadLine gives Nothing, and this comparison does not stop on it.
            ' s.IndexOf then throws and On Error jumps to ende, which is how a file without the
            ' marker finishes.
            Do Until s = "sajfahfoaso"

                If s.IndexOf("=") <> -1 Then
                    Dim KeyAndValue() As String
                    ' Only the text between the first and second '=' is used as the value, so a
                    ' value that itself contains '=' is cut short.
                    KeyAndValue = s.Split("="c)
                    Select Case KeyAndValue.GetValue(0)
                        Case "ServerName"
                            ServerName = KeyAndValue.GetValue(1)
                        Case "LoginIP"
                            LoginIP = KeyAndValue.GetValue(1)
                        Case "LoginPort"
                            ' Numeric and Boolean fields convert the text implicitly. Text that
                            ' does not convert raises an error, which also jumps to ende and skips
                            ' every later line of the file.
                            LoginPort = KeyAndValue.GetValue(1)
                        Case "EnableMakingID"
                            EnableMakingID = KeyAndValue.GetValue(1)
                        Case "EnableLogging"
                            EnableLogging = KeyAndValue.GetValue(1)
                        Case "ForceUpdateAccount"
                            ForceUpdateAccount = KeyAndValue.GetValue(1)
                        Case "LogDir"
                            LogDir = KeyAndValue.GetValue(1)
                        Case "SelcharIp"
                            SelChrIP = KeyAndValue.GetValue(1)
                        Case "SelcharPort"
                            SelChrPort = KeyAndValue.GetValue(1)
                        Case "GameServerIP"
                            GameIP = KeyAndValue.GetValue(1)
                        Case "GameServerPort"
                            GamePort = KeyAndValue.GetValue(1)
                        Case "SqlLogin"
                            SQLLogin = KeyAndValue.GetValue(1)
                        Case "SqlPass"
                            SQLPass = KeyAndValue.GetValue(1)
                        Case "SqlIp"
                            SQLIP = KeyAndValue.GetValue(1)
                    End Select
				End If

				'read again
				s = t.ReadLine
            Loop
ende:
            t.Close()
			'end marker found, we have to be done or error occured, continue
            If LogDir IsNot Nothing AndAlso Not LogDir.EndsWith("\") Then LogDir &= "\"
        End Sub
    End Class
End Module
