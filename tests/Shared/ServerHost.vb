Imports System.IO
Imports System.Net.Sockets
Imports System.Text

' Shared by the server test projects: a working folder laid out as the servers' run folder, and a
' client that speaks the servers' EDCode framing over loopback.
Public Module ServerHost

    ''' <summary>
    ''' Copies the shipped run folder to a fresh folder and makes it the working folder, where the
    ''' servers read their settings and the SQL stand-in keeps its databases.
    ''' </summary>
    Public Function PrepareFolder() As String
        Dim Source As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "run"))
        Dim Target As String = Path.Combine(Path.GetTempPath(), "servers" & Guid.NewGuid().ToString("N"))
        For Each Folder As String In Directory.GetDirectories(Source, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(Folder.Replace(Source, Target))
        Next
        Directory.CreateDirectory(Target)
        For Each FileName As String In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
            If Not FileName.EndsWith(".db") Then File.Copy(FileName, FileName.Replace(Source, Target))
        Next
        Directory.CreateDirectory(Path.Combine(Target, "Logs"))
        Environment.CurrentDirectory = Target
        Return Target
    End Function

    ''' <summary>
    ''' Waits until the form's log shows a line containing Text.
    ''' </summary>
    Public Sub WaitForLog(ByVal Log As ListBox, ByVal Text As String)
        Dim Until As Date = Now.AddSeconds(20)
        Do While Now < Until
            For Index As Integer = Log.Items.Count - 1 To 0 Step -1
                If CStr(Log.Items(Index)).Contains(Text) Then Exit Sub
            Next
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Throw New TimeoutException("No log line with " & Text & ":" & vbLf & String.Join(vbLf, LogLines(Log)))
    End Sub

    Public Function LogLines(ByVal Log As ListBox) As List(Of String)
        LogLines = New List(Of String)
        For Index As Integer = 0 To Log.Items.Count - 1
            LogLines.Add(CStr(Log.Items(Index)))
        Next
    End Function

    ''' <summary>
    ''' Connects to Port 20 times from this machine's address while it stands in the server's banned
    ''' list, and asserts that the server drops each connection.
    ''' </summary>
    Public Sub VisitWhileBanned(ByVal Port As Integer, ByVal BannedIPs As Hashtable)
        BannedIPs.Add("test", "127.0.0.1")
        Try
            For Visit As Integer = 1 To 20
                Using User As New Client(Port)
                    Xunit.Assert.True(User.IsClosed())
                End Using
            Next
        Finally
            BannedIPs.Remove("test")
        End Try
        Threading.Thread.Sleep(200)
        Application.DoEvents()
    End Sub

    Public Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim Until As Date = Now.AddSeconds(10)
        Do Until Condition() OrElse Now > Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
End Module

Public Class Reply
    Public Ident As Integer
    Public Recog As Long
    Public Param As Integer
    Public Tag As Integer
    Public Series As Integer
    Public Body As String
End Class

Public Class Client
    Implements IDisposable

    Private ReadOnly Tcp As New TcpClient
    Private ReadOnly Stream As NetworkStream
    Private Pending As String = ""

    Public Sub New(ByVal Port As Integer)
        Tcp.Connect("127.0.0.1", Port)
        Stream = Tcp.GetStream()
        Stream.ReadTimeout = 10000
    End Sub

    Public Sub Send(ByVal Ident As Integer, Optional ByVal Body As String = "", Optional ByVal Recog As Long = 0, Optional ByVal Param As Integer = 0, Optional ByVal Tag As Integer = 0, Optional ByVal Series As Integer = 0)
        Dim Packet As String = EDCode.MakeOutPacket(EDCode.MakeHeader(Ident, Recog, Param, Tag, Series), CStr(EDCode.EncodeString(Body)))
        Dim Bytes() As Byte = Encoding.ASCII.GetBytes(Packet)
        Stream.Write(Bytes, 0, Bytes.Length)
    End Sub

    ''' <summary>
    ''' The next packet, or Nothing once the server has closed the connection.
    ''' </summary>
    Public Function Receive() As Reply
        Do While Pending.IndexOf(Chr(30)) < 0
            Dim Buffer(10239) As Byte
            Dim Count As Integer
            Try
                Count = Stream.Read(Buffer, 0, Buffer.Length)
            Catch ex As IOException
                Return Nothing
            End Try
            If Count = 0 Then Return Nothing
            Pending &= Encoding.ASCII.GetString(Buffer, 0, Count).Replace(Chr(0), "")
        Loop
        Dim Packet As String = Pending.Substring(0, Pending.IndexOf(Chr(30)) + 1)
        Pending = Pending.Substring(Packet.Length)
        Dim Header = EDCode.DecodePacketHeader(Packet)
        Return New Reply With {.Ident = Header.wIdent, .Recog = Header.nRecog, .Param = Header.wParam, .Tag = Header.wTag, .Series = Header.wSeries, .Body = CStr(EDCode.DecodePacketBody(Packet))}
    End Function

    ''' <summary>
    ''' Skips other packets until one with this ident arrives.
    ''' </summary>
    Public Function Expect(ByVal Ident As Integer) As Reply
        Dim Until As Date = Now.AddSeconds(15)
        Do
            If Now > Until Then Throw New Xunit.Sdk.XunitException("No packet " & Ident & " within 15 seconds")
            Dim Got As Reply = Receive()
            If Got Is Nothing Then Throw New Xunit.Sdk.XunitException("Closed before packet " & Ident)
            If Got.Ident = Ident Then Return Got
        Loop
    End Function

    Public Function IsClosed() As Boolean
        Dim Until As Date = Now.AddSeconds(15)
        Do Until Now > Until
            Dim Got As Reply = Receive()
            If Got Is Nothing Then Return True
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Tcp.Close()
    End Sub
End Class
