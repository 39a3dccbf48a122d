Imports Microsoft
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Module modExtraFunctions

    Private ASCIIString As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
    Private Generator As New Random()
    Public LogStream As FileStream
    ''' <summary>
    ''' The name is built from the day, month and year with no zero padding, for example 5-3-2024.
    ''' </summary>
    Public LogFile As String = Date.Now.Day & "-" & Date.Now.Month & "-" & Date.Now.Year

    Public Sub AddLog(ByVal Title As String, ByVal Message As String)
        FrmMain.lstLog.Items.Add("[" & Title & "] " & Message)
        ' Selecting the newest entry keeps the list scrolled to the latest message.
        FrmMain.lstLog.SetSelected(FrmMain.lstLog.Items.Count - 1, True)
    End Sub

    ''' <summary>
    ''' When the index is past the last token, the function returns the text "failure" instead of
    ''' raising an error. DecodeHeader depends on this behaviour.
    ''' </summary>
    Function GetTok(ByVal Data As String, ByVal I As Integer, ByVal Delim As String) As String
        Dim TT() As String

        TT = Split(Data, Delim)

        If I < TT.Length Then
            GetTok = TT(I)
        Else
            GetTok = "failure"
        End If
    End Function
    ''' <summary>
    ''' The function returns True as soon as one character is not a letter or digit. An empty string
    ''' returns False.
    ''' </summary>
    Public Function IsValidString(ByVal str As String) As Boolean
        For Counter = 0 To str.Length - 1
            If ASCIIString.IndexOf(str.Substring(Counter, 1)) < 0 Then
                Return True
            End If
        Next Counter
        Return False
    End Function
    Public Function Rand(ByVal min As Integer, ByVal max As Integer) As Integer
        ' The lock serializes access to the shared Random instance across threads. The max value
        ' is exclusive.
        SyncLock Generator
            Rand = Generator.Next(min, max)
        End SyncLock
    End Function
    Public Sub Log(ByVal Title As String, ByVal Message As String, Optional ByVal NewStart As Integer = 0)
        ' LogStream must already be open whenever logging is enabled. Any character that is not
        ' ASCII is written as "?".
        If Config.EnableLogging Then
            Dim Str As String
            Dim Bytes As Byte()

            If NewStart = 1 Then
                Str = vbCrLf & vbCrLf
                Bytes = Encoding.ASCII.GetBytes(Str)
                LogStream.Write(Bytes, 0, Bytes.Length)
                ' Each write is flushed at once so the file stays current if the process stops.
                LogStream.Flush()
                Str = ""
            End If

            Str = "[" & Date.Now & "] " & Title & ": " & Message & vbCrLf
            Bytes = Encoding.ASCII.GetBytes(Str)
            LogStream.Write(Bytes, 0, Bytes.Length)
            LogStream.Flush()
            Str = ""
        End If
    End Sub
End Module
