' Shared server helpers: logging to the main form's list and to a file stream, splitting text by a
' delimiter, random numbers, and joining two bytes into a 16-bit value. GetTok is what the packet
' code splits with. Log writes only when Config.EnableLogging is set and expects LogStream to be
' open already.
Imports System.Text

Module modExtraFunctions
    Private ASCIIString As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
    ''' <summary>
    ''' The tick count is reduced modulo Int32.MaxValue so it fits the Integer seed.
    ''' </summary>
    Private RandomGen As New Random(CInt(Date.Now.Ticks Mod 2147483647))

    Public LogStream As IO.FileStream
    Public LogFile As String = Date.Now.Day & "-" & Date.Now.Month & "-" & Date.Now.Year

    Public Sub AddLog(ByVal Title As String, ByVal Message As String)
        ' Touches a form control, so this must run on the thread that owns FrmMain: a socket
        ' thread hands the line over to it.
        If FrmMain.InvokeRequired Then FrmMain.BeginInvoke(New Action(Of String, String)(AddressOf AddLog), Title, Message) : Exit Sub
        FrmMain.lstLog.Items.Add("[" & Title & "] " & Message)
        FrmMain.lstLog.SetSelected(FrmMain.lstLog.Items.Count - 1, True) 'Autoscroll
    End Sub

    Public Function GetTok(ByVal Data As String, ByVal I As Integer, ByVal Delim As String) As String
        Dim sStr() As String = Split(Data, Delim)
        ' An index past the last piece returns the text "failure" rather than throwing, e.g.
        ' GetTok("a)b", 2, ")"), and callers cannot tell it from a real piece with that text.
        If I < sStr.Length Then
            Return sStr(I)
        Else
            Return "failure"
        End If
    End Function

    Public Function IsValidString(ByVal str As String) As Boolean
        '//Checks if the string contains invalid characters
        Dim i As Int32
        For i = 0 To str.Length - 1
            ' Returns True as soon as one character is not an ASCII letter or digit; an empty
            ' string gives False.
            If ASCIIString.IndexOf(str.Substring(i, 1)) < 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function GetBetween(ByVal Str As String, ByVal sStart As String, ByVal sEnd As String) As String
        '//Gets a string that is enclosed between sStart and sEnd
        Str = GetTok(Str, 1, sStart)
        Str = GetTok(Str, 0, sEnd)

        Return Str
    End Function

    Public Function ToByte(ByVal Value As Boolean) As Byte
        Select Case Value
            Case True
                Return 1
            Case False
                Return 0
        End Select
    End Function

    Public Function Rand(ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' Max is exclusive, so Rand(1, 6) gives 1 to 5.
        Return RandomGen.Next(Min, Max)
    End Function

    ''' <summary>
    ''' What a log line is, passed as Log's NewStart: Normal opens a run (the server's start line).
    ''' </summary>
    Public Enum LogType
        Normal = 1
    End Enum

    ''' <summary>
    ''' A plain line, passed as Log's NewStart.
    ''' </summary>
    Public Enum LogColor
        Debug = 0
    End Enum

    Public Sub Log(ByVal [Title] As String, Optional ByVal Message As String = "", Optional ByVal NewStart As Integer = 0)
        If Config.EnableLogging Then
            Dim Str As String
            Dim Bytes(), b2() As Byte

            ' NewStart 1 (LogType.Normal) puts two blank lines before the entry.
            If NewStart = 1 Then
                Str = vbNewLine & vbNewLine
                b2 = Encoding.ASCII.GetBytes(Str)
                LogStream.Write(b2, 0, b2.Length)
                LogStream.Flush()
                Str = ""
            End If
            Str = "[" & Date.Now & "] " & Title & ": " & Message & vbNewLine
            ' ASCII encoding turns non-ASCII characters into '?'.
            Bytes = Encoding.ASCII.GetBytes(Str)
            LogStream.Write(Bytes, 0, Bytes.Length)
            LogStream.Flush()
            Str = ""
        End If
    End Sub

    Public Function MakeInt16(ByVal LoByte As Byte, ByVal HiByte As Byte) As Short
        Dim Result As Integer = (HiByte * &H100) + LoByte

        ' Reads the pair as signed: lo 255 and hi 255 give 65535, which becomes -1.
        If Result > 32767 Then Result = -1 * (65536 - Result)

        Return Result
    End Function
    Public Function Make1Int16(ByVal LoByte As Byte, ByVal HiByte As Byte) As Int64
        Dim Result As Int64 = (HiByte * &H100) + LoByte
        Return Result
    End Function

    Public Function GetByteCount(ByVal Bytes() As Byte) As Integer
        Dim i, n As Integer
        If Bytes.Length = 0 Then Exit Function
        ' Scans down from index 10240, so the array needs at least 10241 bytes, and returns the
        ' index of the last nonzero byte. An all-zero buffer gives 0, the same as one whose only
        ' nonzero byte is at index 0.
        i = 10241
        For n = 0 To 10240
            i = i - 1
            If Bytes(i) <> 0 Then
                GetByteCount = i
                Exit For
            End If
        Next
    End Function

End Module
