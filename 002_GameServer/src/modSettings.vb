Option Explicit On

Module modSettings

    ''' <summary>
    ''' The game server's settings, read from GameServer.ini as "key=value" lines. Fields keep these
    ''' defaults for any key the file lacks; keys match case-sensitively.
    ''' </summary>
    Public Class Settings

        ''' <summary>
        ''' Defaults used when GameServer.ini is missing or lacks the key: every address is the
        ''' local loopback, and the login, select-char and game ports are 7000, 7100 and 7200.
        ''' </summary>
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

        ''' <summary>
        ''' EnableLogging stays False and LogDir stays Nothing when their keys are absent; the
        ''' constructor's last step only touches LogDir when it was read.
        ''' </summary>
        Public EnableLogging As Boolean
        Public LogDir As String

        Public ClientVersion As Long
        ''' <summary>
        ''' Path prefixes: a map file is MapFolder & Filename & ".Map", a script NpcFolder & name.
        ''' </summary>
        Public MapFolder As String = ""
        Public NpcFolder As String = ""
        Public DropItemsFolder As String = ""
        Public ShoutLevel As Integer
        ''' <summary>
        ''' Where a character's first login puts it (a map Filename and a cell), with its gold and
        ''' up to five start items by name.
        ''' </summary>
        Public StartMap As String = "0"
        Public StartX As Integer
        Public StartY As Integer
        Public StartGold As Integer
        Public StartItem1 As String = ""
        Public StartItem2 As String = ""
        Public StartItem3 As String = ""
        Public StartItem4 As String = ""
        Public StartItem5 As String = ""

        ''' <summary>
        ''' A relative name, so it is looked for in the process's current directory, not necessarily
        ''' beside the executable.
        ''' </summary>
        Public ConfigFile As String = "GameServer.ini"

        Public Sub New()
            MyBase.New()
            If IO.File.Exists(ConfigFile) = False Then
                MsgBox("Error: Configuration file missing", , "Error")
                ' Leaving here also skips the LogDir fix-up below, so every field keeps its
                ' initializer value.
                Exit Sub
            End If

            Dim Reader As IO.TextReader
            Reader = IO.File.OpenText(ConfigFile)
            Dim Tmp As String = Reader.ReadLine
            ' Any error, a failed conversion or the end of the file, stops reading.
            On Error GoTo EXIT_SUB
            ' The loop ends only by a jump: at the end of the file ReadLine returns Nothing,
            ' Tmp.IndexOf then raises, and control lands on EXIT_SUB; a conversion error partway
            ' leaves keys on later lines at their defaults while earlier ones keep what was read.
            Do Until Tmp = "sajfahfoaso"

                ' Lines with no "=", such as a blank line or a "[Section]" heading, are passed
                ' over.
                If Tmp.IndexOf("=") <> -1 Then
                    Dim Tmps() As String = Tmp.Split(CChar("="))
                    ' Tmps(0) must equal the key exactly, so "LoginPort =7000" with a space
                    ' matches nothing; some ini names differ from their fields, e.g. "SelcharIp"
                    ' fills SelChrIP and "GameServerPort" fills GamePort.
                    Select Case Tmps(0)
                        Case "ServerName" : ServerName = Tmps(1)
                        Case "LoginIP" : LoginIP = Tmps(1)
                        Case "LoginPort" : LoginPort = CInt(Tmps(1))
                        ' CBool takes "True" or "False"; other non-numeric text raises and stops
                        ' reading here.
                        Case "EnableLogging" : EnableLogging = CBool(Tmps(1))
                        Case "LogDir" : LogDir = Tmps(1)
                        Case "SelcharIp" : SelChrIP = Tmps(1)
                        Case "SelcharPort" : SelChrPort = CInt(Tmps(1))
                        Case "GameServerIP" : GameIP = Tmps(1)
                        Case "GameServerPort" : GamePort = CInt(Tmps(1))
                        Case "SqlLogin" : SQLLogin = Tmps(1)
                        Case "SqlPass" : SQLPass = Tmps(1)
                        Case "SqlIp" : SQLIP = Tmps(1)
                        Case "ClientVersion" : ClientVersion = CLng(Tmps(1))
                        Case "MapFolder" : MapFolder = Tmps(1)
                        Case "NpcFolder" : NpcFolder = Tmps(1)
                        Case "DropItemsFolder" : DropItemsFolder = Tmps(1)
                        Case "ShoutLevel" : ShoutLevel = CInt(Tmps(1))
                        Case "StartMap" : StartMap = Tmps(1)
                        Case "StartX" : StartX = CInt(Tmps(1))
                        Case "StartY" : StartY = CInt(Tmps(1))
                        Case "StartGold" : StartGold = CInt(Tmps(1))
                        Case "StartItem1" : StartItem1 = Tmps(1)
                        Case "StartItem2" : StartItem2 = Tmps(1)
                        Case "StartItem3" : StartItem3 = Tmps(1)
                        Case "StartItem4" : StartItem4 = Tmps(1)
                        Case "StartItem5" : StartItem5 = Tmps(1)
                    End Select
                End If
                Tmp = Reader.ReadLine
            Loop
EXIT_SUB:
            Reader.Close()
            ' Ensures a trailing backslash so a file name can be appended directly, e.g. "C:\Logs"
            ' becomes "C:\Logs\".
            If LogDir IsNot Nothing AndAlso LogDir.EndsWith("\") = False Then
                LogDir &= "\"
            End If
        End Sub

    End Class
End Module
