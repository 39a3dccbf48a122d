' Loads server settings from a key=value text file into public fields, which start at built-in
' defaults. The constructor reads the file line by line and copies each recognised key into its
' field. Ports are converted with CInt and flags with CBool, while unknown keys and lines without
' '=' are ignored. If the file is missing, a message box is shown and every field keeps its
' default.
Option Explicit On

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

        Public EnableCreateChar As Boolean
        Public EnableDelChar As Boolean
        Public EnableLogging As Boolean
        Public LogDir As String

        Public ConfigFile As String = "SelCharServer.ini"

        Public Sub New()
            MyBase.New()
            If IO.File.Exists(ConfigFile) = False Then

                MsgBox("Error: Configuration file missing", , "Error")
                Exit Sub
            End If

            Dim Reader As IO.TextReader
            Reader = IO.File.OpenText(ConfigFile)
            Dim Tmp As String = Reader.ReadLine
            ' This is set after the first read. At end of file ReadLine returns Nothing, so
            ' IndexOf raises an error that jumps to EXIT_SUB. A failed CInt or CBool jumps there
            ' too, which leaves every later key at its default.
            On Error GoTo EXIT_SUB
            Do Until Tmp = "sajfahfoaso"

                If Tmp.IndexOf("=") <> -1 Then
                    ' Only the text between the first and second '=' is kept as the value, so
                    ' SqlPass=a=b stores a.
                    Dim Tmps() As String = Tmp.Split(CChar("="))
                    Select Case Tmps(0)
                        Case "ServerName" : ServerName = Tmps(1)
                        Case "LoginIP" : LoginIP = Tmps(1)
                        Case "LoginPort" : LoginPort = CInt(Tmps(1))
                        Case "EnableCreateChar" : EnableCreateChar = CBool(Tmps(1))
                        Case "EnableDelChar" : EnableDelChar = CBool(Tmps(1))
                        Case "EnableLogging" : EnableLogging = CBool(Tmps(1))
                        Case "LogDir" : LogDir = Tmps(1)
                        Case "SelcharIp" : SelChrIP = Tmps(1)
                        Case "SelcharPort" : SelChrPort = CInt(Tmps(1))
                        Case "GameServerIP" : GameIP = Tmps(1)
                        Case "GameServerPort" : GamePort = CInt(Tmps(1))
                        Case "SqlLogin" : SQLLogin = Tmps(1)
                        Case "SqlPass" : SQLPass = Tmps(1)
                        Case "SqlIp" : SQLIP = Tmps(1)
                    End Select
                End If
                Tmp = Reader.ReadLine
            Loop
EXIT_SUB:
            Reader.Close()
            ' A trailing backslash is added when missing, so C:\Logs becomes C:\Logs\. A LogDir
            ' never set by the file stays Nothing.
            If LogDir IsNot Nothing AndAlso LogDir.EndsWith("\") = False Then
                LogDir &= "\"
            End If
        End Sub

    End Class
End Module
