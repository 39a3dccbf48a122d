Option Explicit On

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.IO

''' <summary>
''' Holds the socket server, the session table and the per-connection state.
''' </summary>
Module modSocket

    ''' <summary>
    ''' Accepts TCP clients and reports everything through events. The async callbacks run on
    ''' thread-pool threads, so event handlers cannot assume they are on the UI thread.
    ''' </summary>
    Public Class WinsockServer

        Public Event onDataArrival(ByVal Data() As Byte, ByVal State As State)
        Public Event onAccept(ByVal State As State)
        Public Event onError(ByVal Err As String, ByVal State As State)
        Public Event onDisconnect(ByVal State As State)
        Public Event onSend(ByVal Data As String)
        Public Event onSendComplete(ByVal State As State)

        ''' <summary>
        ''' Counts live connections. It starts at -1, goes up on each accept, and goes down on a
        ''' rejected accept or a zero-byte receive.
        ''' </summary>
        Private Index As Integer = -1

        Public Lst As New List 'Makes the list object

        ''' <summary>
        ''' Returns False when the game-server address cannot be bound or listened on.
        ''' </summary>
        Function Listen(ByVal Port As Integer) As Boolean

            'Set the game-server ip
            Dim GameServer As New System.Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            Dim GSIP As String = Config.GameIP
            ' IPAddress.Parse throws on a malformed Config.GameIP. This sits outside the Try, so
            ' the exception reaches the caller.
            Dim GSIPa As System.Net.IPAddress = System.Net.IPAddress.Parse(GSIP)
            Dim GSEP As New System.Net.IPEndPoint(GSIPa, Port)

            'Set the failover
            Dim FailOver As Net.Sockets.Socket
            Dim FIPa As System.Net.IPAddress
            Dim FIP As System.Net.IPEndPoint

            'Listen for game-server and accept a connection
            GameServer = New System.Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            Try
                With GameServer
                    ' Lets a restarted server bind while the last run's connections wait out.
                    .SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.ReuseAddress, True)
                    .Bind(GSEP)
                    ' Allows up to 1000 pending connections; the OS may cap this lower.
                    .Listen(1000)
                    ' Passing the listener as state lets Accept re-arm whichever socket fired, so
                    ' one callback serves both listeners.
                    .BeginAccept(AddressOf Accept, GameServer)
                End With
            Catch ex As Exception
                Return False
            End Try

            'Listen for fail-over's and accept connection
            If Config.GameIP = "127.0.0.1" Then Return True
            FIPa = System.Net.IPAddress.Parse("127.0.0.1")
            FIP = New System.Net.IPEndPoint(FIPa, Port)
            FailOver = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            Try
                With FailOver
                    .Bind(FIP)
                    .Listen(1000)
                    .BeginAccept(AddressOf Accept, FailOver)
                End With
            Catch ex As Exception
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Starts an asynchronous send to slot Ind. Sending stays True until SendComplete, and
        ''' ProcessQueue waits on that flag. ASCII encoding turns characters above 127 into '?'.
        ''' </summary>
        Public Sub SendData(ByVal Data As String, ByVal Ind As Long)
            Dim State As State
            Try
                Dim MyData() As Byte = Encoding.ASCII.GetBytes(Data)
                'Checks packet size: a longer packet is reported and still sent, as the client joins
                'what it reads until the packet's end mark.
                If MyData.Length - 1 > MaxPacketSize Then RaiseEvent onError("Packet of " & MyData.Length & " bytes is larger than MaxPacketSize", State)

                'Sets socket to send data to it
                State = Lst.Item(Ind)
                State.Sending = True
                State.WSocket.Blocking = False
                State.WSocket.BeginSend(MyData, 0, MyData.Length, Net.Sockets.SocketFlags.None, AddressOf SendComplete, State)
                RaiseEvent onSend(Data)
            Catch e As Exception
                ' State is still Nothing if the failure came before Lst.Item returned, so onError
                ' handlers must accept a null State.
                RaiseEvent onError(e.ToString, State)
            End Try
        End Sub


        ''' <summary>
        ''' Same as SendData but leaves the socket's blocking mode unchanged; ProcessQueue drains
        ''' queued items through this.
        ''' </summary>
        Public Sub SendDataNow(ByVal Data As String, ByVal Ind As Long)
            Dim State As State
            Try
                Dim MyData() As Byte = Encoding.ASCII.GetBytes(Data)
                'Checks packet size: a longer packet is reported and still sent, as the client joins
                'what it reads until the packet's end mark.
                If MyData.Length - 1 > MaxPacketSize Then RaiseEvent onError("Packet of " & MyData.Length & " bytes is larger than MaxPacketSize", State)

                'Send data out now
                State = Lst.Item(Ind)

                State.Sending = True

                State.WSocket.BeginSend(MyData, 0, MyData.Length, Net.Sockets.SocketFlags.None, AddressOf SendComplete, State)
                RaiseEvent onSend(Data)

            Catch e As Exception
                RaiseEvent onError(e.ToString, State)
            End Try
        End Sub

        ''' <summary>
        ''' Completes one accept and stores the socket in the session table. The listener is
        ''' re-armed first, so neither a failed accept nor a full table stops further accepts.
        ''' </summary>
        Private Sub Accept(ByVal ar As IAsyncResult)

            Dim ListenSock As Net.Sockets.Socket = ar.AsyncState
            Dim State As New State
            Dim ReceiveSock As Net.Sockets.Socket

            Try
                ListenSock.BeginAccept(AddressOf Accept, ListenSock)

                Index += 1
                ReceiveSock = ListenSock.EndAccept(ar)
                State.WSocket = ReceiveSock
                ' Lst.Add returns -1 when all 32768 slots are taken. Otherwise it returns the slot
                ' number, which becomes the Ind used by SendData and EndConn.
                State.Index = Lst.Add(State, GetTok(ReceiveSock.RemoteEndPoint.ToString, 0, ":"))

                If State.Index = -1 Then
                    'No free slot in the session table
                    Index -= 1
                    ReceiveSock.Close()
                    Exit Sub
                End If

                ' ReDim takes an upper bound, so the buffer holds MaxPacketSize + 1 bytes.
                ReDim State.Buffer(MaxPacketSize)

                ReceiveSock.BeginReceive(State.Buffer, 0, MaxPacketSize, Net.Sockets.SocketFlags.None, AddressOf Recieve, State)
            Catch e As Exception
                RaiseEvent onError(e.ToString, State)
            End Try
            ' Also raised after an exception, so handlers may get a State with no socket or slot.
            RaiseEvent onAccept(State)
        End Sub

        ''' <summary>
        ''' A zero-byte read closes the socket and raises onDisconnect. Otherwise the next receive
        ''' is posted after onDataArrival runs.
        ''' </summary>
        Private Sub Recieve(ByVal ar As IAsyncResult)

            Dim State As State = ar.AsyncState
            Dim NumBytes As Integer = 0
            Dim Data() As Byte = Nothing

            Try
                ' If EndReceive fails, NumBytes stays 0, so the disconnect path below is taken.
                NumBytes = State.WSocket.EndReceive(ar)
            Catch e As Exception
                RaiseEvent onError(e.ToString, State)
            End Try

            ' Shrinking then regrowing zeroes everything past this read. For example, 12 bytes
            ' read leaves indices 12 to MaxPacketSize at 0.
            ReDim Preserve State.Buffer(NumBytes - 1)
            ReDim Preserve State.Buffer(MaxPacketSize)
            Data = State.Buffer

            If NumBytes = 0 Then
                ' A connection the server closed itself has had its onDisconnect already.
                If Lst.Item(State.Index) IsNot State Then Exit Sub
                Try
                    State.WSocket.Shutdown(Net.Sockets.SocketShutdown.Both)
                Catch e As Exception
                    RaiseEvent onError(e.ToString, State)
                End Try
                State.WSocket.Close()
                Index -= 1
                ' This method does not call Lst.Remove, so the slot stays occupied.
                RaiseEvent onDisconnect(State)
                Exit Sub
            End If

            ' Handled before the next receive is posted, so that read can neither overwrite this
            ' buffer nor overtake this packet.
            RaiseEvent onDataArrival(Data, State)

            Try
                'Continue to recieve data
                State.WSocket.BeginReceive(State.Buffer, 0, MaxPacketSize, Net.Sockets.SocketFlags.None, AddressOf Recieve, State)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Appends at QueueCount. QueueItem has 32768 entries, so QueueCount must stay below that.
        ''' </summary>
        Private Sub AddToQueue(ByVal Data As String, ByVal State As State)
            State.QueueCount += 1 'Queue number is increased
            State.QueueItem(State.QueueCount - 1) = Data 'Item is added to array
        End Sub

        ''' <summary>
        ''' Loops until UserCount goes negative, so it never returns to its caller before then. Each
        ''' pass starts at most one queued send per idle session. With the 200 ms sleep that is at
        ''' most 5 queued packets per second per session.
        ''' </summary>
        Sub ProcessQueue()
            Dim i As Integer
            Dim State As State

            While UserCount >= 0
                If UserCount <> 0 Then
                    ' Scans every slot rather than Lst.Count, because freed slots can sit below
                    ' the highest used one. Slot 32767 is not visited.
                    For i = 0 To 32766
                        State = Lst.Item(i)
                        If Not State Is Nothing Then
                            If State.QueueCount <> 0 Then
                                If State.Sending = False Then
                                    ' Sends QueueItem(0), the oldest entry, which UpdateQueue
                                    ' then removes.
                                    SendDataNow(State.QueueItem(0), State.Index)
                                    UpdateQueue(State)
                                End If
                            End If
                        End If
                    Next
                End If
                Thread.Sleep(200)
            End While
        End Sub

        ''' <summary>
        ''' Lowers QueueCount by one and copies each non-empty entry down one place.
        ''' </summary>
        Private Sub UpdateQueue(ByVal State As State)
            Dim i As Integer

            State.QueueCount -= 1
            For i = 0 To 32766
                If Not State.QueueItem(i + 1) Is Nothing Then State.QueueItem(i) = State.QueueItem(i + 1)
            Next i
        End Sub

        ''' <summary>
        ''' Clearing Sending lets ProcessQueue start this session's next send.
        ''' </summary>
        Private Sub SendComplete(ByVal ar As IAsyncResult)

            Dim NumBytes As Integer
            Dim State As State = ar.AsyncState
            ' A socket closed while the send was under way ends it here too.
            Try : NumBytes = State.WSocket.EndSend(ar) : Catch : End Try
            State.Sending = False

            RaiseEvent onSendComplete(State)

        End Sub

        ''' <summary>
        ''' Graceful shutdown, then close. Empty slots and already-disconnected sockets are ignored.
        ''' Neither Index nor the table slot changes.
        ''' </summary>
        Public Sub EndConn(ByVal Ind As Long)
            Dim State As State
            State = Lst.Item(Ind)

            If State Is Nothing OrElse State.WSocket.Connected = False Then Exit Sub

            RaiseEvent onDisconnect(State)
            State.WSocket.Shutdown(Net.Sockets.SocketShutdown.Both)
            State.WSocket.Close()

        End Sub

        ''' <summary>
        ''' Closes without Shutdown, and raises onDisconnect even if the socket was already closed.
        ''' </summary>
        Public Sub DisconnectUser(ByVal Ind As Long)
            Dim State As State
            State = Lst.Item(Ind)

            If State Is Nothing Then Exit Sub

            ' Raised before the close, so the failed receive that follows finds the slot freed; a
            ' send under way (the status socket's user count) is let finish first.
            SpinWait.SpinUntil(Function() Not State.Sending, 1000)
            RaiseEvent onDisconnect(State)

            State.WSocket.Close()

        End Sub
        ''' <summary>
        ''' Raises no event itself. The pending receive then fails and can still reach the
        ''' disconnect path in Recieve.
        ''' </summary>
        Public Sub DisconnectBannedUser(ByVal Ind As Long)
            Dim State As State
            State = Lst.Item(Ind)

            If State Is Nothing Then Exit Sub

            State.WSocket.Close()

        End Sub

        ''' <summary>
        ''' Feeds a string back through onDataArrival as if this client had sent it.
        ''' </summary>
        Public Sub SplitDataSend(ByVal Packet As String, ByVal State As State)
            RaiseEvent onDataArrival(Encoding.ASCII.GetBytes(Packet), State)
        End Sub
    End Class

    ''' <summary>
    ''' Fixed table of 32768 session slots; a slot is free when its State is Nothing.
    ''' </summary>
    Public Class List
        Private Structure ListType 'used for user lists
            Dim State As State
            Dim Login As String
            Dim Character As String
            Dim IP As String
        End Structure
        Private Lst(32767) As ListType
        ''' <summary>
        ''' Starts at -1 for an empty table; Add raises it only when no slot up to Index is free.
        ''' </summary>
        Private Index As Integer = -1

        Public Function Add(ByVal value As State, Optional ByVal ip As String = "") As Long 'Main function that creates a list item
            Dim L As Integer

            ' Both listeners' accepts and the disconnects change the table, one at a time.
            SyncLock Me
                If Index = -1 Then  'First to be added
                    Index += 1
                    Lst(Index).State = value
                    Lst(Index).Login = ""
                    Lst(Index).Character = ""
                    Lst(Index).IP = ip
                    Add = Index
                Else
                    Dim FreeIndex As Integer = -1

                    ' Reuses the lowest free slot before growing the table.
                    For L = 0 To Index
                        If Lst(L).State Is Nothing Then
                            FreeIndex = L
                            Exit For
                        End If
                    Next

                    If FreeIndex = -1 Then
                        ' Index is already at 32767, so -1 tells Accept to close the socket.
                        If Index >= Lst.Length - 1 Then Return -1
                        Index += 1
                        Lst(Index).State = value
                        Lst(Index).Login = ""
                        Lst(Index).Character = ""
                        Lst(Index).IP = ip
                        Add = Index
                    Else
                        Lst(FreeIndex).State = value
                        Lst(FreeIndex).Login = ""
                        Lst(FreeIndex).Character = ""
                        Lst(FreeIndex).IP = ip
                        Add = FreeIndex
                    End If
                End If
            End SyncLock

        End Function

        Public Function Count() As Long 'Counts the number of items in the class
            Return Index + 1
        End Function

        ''' <summary>
        ''' Clears the slot so Add can reuse it. Index drops by one only when the highest slot is
        ''' freed, so slots above a freed one stay in the table.
        ''' </summary>
        Public Function Remove(ByVal Index2 As Integer) As Long 'Removes an item at the specified index
            SyncLock Me
                Lst(Index2).State = Nothing
                Lst(Index2).Login = ""
                Lst(Index2).Character = ""
                Lst(Index2).IP = ""

                If Index2 = Index Then Index -= 1
            End SyncLock
        End Function

        Public Function Item(ByVal Index2 As Integer) As State 'Gets a socket at a certain index
            Item = Lst(Index2).State
        End Function

        Public Function GetLogin(ByVal Index2 As Integer) As String
            GetLogin = Lst(Index2).Login
        End Function
        Public Function GetCharacter(ByVal Index2 As Integer) As String
            GetCharacter = Lst(Index2).Character
        End Function
        Public Function GetIP(ByVal Index2 As Integer) As String
            GetIP = Lst(Index2).IP
        End Function

        Public Sub SetLogin(ByVal Index2 As Integer, ByVal login As String)
            Lst(Index2).Login = login
        End Sub
        Public Sub SetCharacter(ByVal Index2 As Integer, ByVal character As String)
            Lst(Index2).Character = character
        End Sub
    End Class

    ''' <summary>
    ''' One per connection. Index is its List slot, and Sending is True while a BeginSend is
    ''' outstanding.
    ''' </summary>
    Public Class State ' State object to manage socket info per connection
        Public WSocket As System.Net.Sockets.Socket = Nothing
        Public Buffer() As Byte
        Public Tag As String
        Public Index As Integer
        Public CanLogin As Boolean = False
        Public ConnectionTime As String
        Public Sending As Boolean = False
        ''' <summary>
        ''' 32768 references per connection; in a 64-bit process that is 256 KB per session.
        ''' </summary>
        Public QueueItem(32767) As String
        Public QueueCount As Integer = 0
    End Class

    Public QueueThread As System.Threading.Thread

    Private MaxPacketSize As Integer = 10240

End Module
