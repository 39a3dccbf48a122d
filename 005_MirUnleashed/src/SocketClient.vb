Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The client's TCP connection to one server at a time (login, then select-char, then game).
''' Connect is synchronous; what arrives is read on a background thread and raised on the thread
''' that connected (the game window's, whose loop runs DoEvents), in the order it came. A
''' Disconnect of the client's own, on its way to the next server, raises no onDisconnect.
''' </summary>
Public Class SocketClient
    Public RemoteHost As String
    Public RemotePort As Integer

    Public Event onDataArrival(ByVal Data() As Byte, ByVal TotalBytes As Integer, ByVal sNow As String)
    Public Event onConnect(ByVal sNow As String)
    Public Event onDisconnect(ByVal sNow As String)
    Public Event onTimeOut(ByVal sNow As String)

    Private Client As TcpClient
    Private Context As SynchronizationContext

    Public ReadOnly Property Connected() As Boolean
        Get
            Dim Current As TcpClient = Client
            Return Current IsNot Nothing AndAlso Current.Connected
        End Get
    End Property

    Public Sub Connect()
        Context = SynchronizationContext.Current
        Dim Attempt As New TcpClient
        Try
            Attempt.Connect(RemoteHost, RemotePort)
        Catch ex As SocketException
            Raise(Sub() RaiseEvent onTimeOut(CStr(Now)))
            Exit Sub
        End Try
        Client = Attempt
        Dim Reader As New Thread(AddressOf Receive)
        Reader.IsBackground = True
        Reader.Start(Attempt)
        Raise(Sub() RaiseEvent onConnect(CStr(Now)))
    End Sub

    Public Sub Disconnect()
        Dim Current As TcpClient = Client
        Client = Nothing
        If Current IsNot Nothing Then Current.Close()
    End Sub

    ''' <summary>
    ''' Sends the packet's characters as ASCII bytes, as the servers read them.
    ''' </summary>
    Public Sub SendData(ByVal Data As String)
        Dim Current As TcpClient = Client
        If Current Is Nothing Then Exit Sub
        Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(Data)
        Try
            Current.GetStream().Write(Bytes, 0, Bytes.Length)
        Catch ex As Exception When TypeOf ex Is IO.IOException Or TypeOf ex Is ObjectDisposedException
        End Try
    End Sub

    Private Sub Receive(ByVal State As Object)
        Dim Own As TcpClient = CType(State, TcpClient)
        Dim Buffer(10239) As Byte
        Dim Count As Integer
        Do
            Try
                Count = Own.GetStream().Read(Buffer, 0, Buffer.Length)
            Catch ex As Exception When TypeOf ex Is IO.IOException Or TypeOf ex Is ObjectDisposedException Or TypeOf ex Is InvalidOperationException
                Count = 0
            End Try
            If Count = 0 Then Exit Do
            Dim Data(Count - 1) As Byte
            Array.Copy(Buffer, Data, Count)
            Dim Total As Integer = Count
            Raise(Sub() RaiseEvent onDataArrival(Data, Total, CStr(Now)))
        Loop
        ' Closed by the server, not by a Disconnect of the client's own.
        If Client Is Own Then
            Client = Nothing
            Raise(Sub() RaiseEvent onDisconnect(CStr(Now)))
        End If
    End Sub

    Private Sub Raise(ByVal Handler As Action)
        If Context Is Nothing Then
            Handler()
        Else
            Context.Post(Sub(Ignored) Handler(), Nothing)
        End If
    End Sub
End Class
