Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Module modSocket

    ''' <summary>
    ''' Per-connection state passed through the async callbacks; Index is its key in clsList.
    ''' </summary>
    Public Class State
        Public WSocket As Socket = Nothing
        Public Buffer() As Byte
        ''' <summary>
        ''' ReDim Buffer(BufferSize) gives an upper bound of 10240, so the buffer holds 10241 bytes.
        ''' </summary>
        Public BufferSize As Integer = 10240
        Public Tag As String
        Public Index As Integer
        Public CanLogin As Boolean = False
        Public ConnectionTime As String
    End Class

    Public Class WinsockServer
        Public SocketList As New clsList

        Public Event onAccept(ByVal State As State)
        Public Event onDataArrival(ByVal Data() As Byte, ByVal State As State)
        Public Event onSend(ByVal Data As String)
        Public Event onError(ByVal ErrorType As String, ByVal Err As Exception, ByVal State As State)
        Public Event onDisconnect(ByVal State As State, ByVal IP As String)

        ''' <summary>
        ''' Binds to Config.LoginIP on the given port and starts accepting; returns False if binding
        ''' or listening throws.
        ''' </summary>
        Public Function Listen(ByVal Port As Integer) As Boolean
            Dim Socket1 As New Socket(AddressFamily.InterNetwork, _
                                     SocketType.Stream, ProtocolType.Tcp)
            'binds above socket to a local address and port
            Dim ipAd As IPAddress = IPAddress.Parse(Config.LoginIP)
            Dim ipEnd As New IPEndPoint(ipAd, Port)
            'goes ipAd:port

            'creates a new socket, puts it in Socket1
            Socket1 = New Socket(AddressFamily.InterNetwork, _
                                                SocketType.Stream, ProtocolType.Tcp)

            Try
                'binds socket1 to ipEnd
                With Socket1
                    .Bind(ipEnd)

                    'listens to port - ipEnd
                    .Listen(1000)

                    'Accept a new connection
                    .BeginAccept(AddressOf Accept, Socket1)
                End With
                Return True
            Catch e As Exception
                'failed. Possibly because another program is
                'using the same port, or the IP address is invalid
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Data is sent as ASCII, so characters outside it do not arrive unchanged. Send runs
        ''' synchronously on the caller's thread. An index not in the list makes Send fail, and
        ''' onError then gets Nothing as the state.
        ''' </summary>
        Public Sub SendData(ByVal Data As String, ByVal Ind As Integer)
            Dim bytesSend() As Byte
            Dim tState As State
            Try
                'the whole shebang
                bytesSend = ASCIIEncoding.ASCII.GetBytes(Data)
                tState = SocketList.Item(Ind)
                tState.WSocket.Send(bytesSend)
                RaiseEvent onSend(Data)
            Catch ex As Exception
                RaiseEvent onError("SendData", ex, tState)
            End Try
        End Sub

        ''' <summary>
        ''' Each accept re-arms BeginAccept on the same listener, so one call to Listen keeps
        ''' accepting until the socket closes.
        ''' </summary>
        Private Sub Accept(ByVal Ar As IAsyncResult)


            'called when somebody connects
            'ar is the accepted socket
            Dim listener As Socket = Ar.AsyncState
            Dim client As Socket = _
                listener.EndAccept(Ar)

            'appends the user to the socket list "socketlist"
            Dim tState As New State
            tState.WSocket = client
            Dim LIP As String
            LIP = GetTok(client.RemoteEndPoint.ToString, 0, ":")
            ' Add assigns tState.Index, the key every later lookup uses, and stores the address
            ' text used by the ban check and the disconnect event.
            tState = SocketList.Add(tState, LIP)
            ReDim tState.Buffer(tState.BufferSize)

            'continue to listen:
            listener.BeginAccept(AddressOf Accept, listener)

            'get data
            Try
                client.BeginReceive(tState.Buffer, 0, tState.BufferSize, _
                                    SocketFlags.None, AddressOf Recieve, tState)
            Catch ex As Exception
                RaiseEvent onError("Accept", ex, tState)
            End Try
            RaiseEvent onAccept(tState)

        End Sub

        ''' <summary>
        ''' Runs once per completed read and re-arms itself until the client disconnects or is
        ''' banned.
        ''' </summary>
        Private Sub Recieve(ByVal Ar As IAsyncResult)
            Dim tState As State = CType(Ar.AsyncState, State)
            Dim iRx As Integer = 0
            Dim tData() As Byte = Nothing

            ' The ban is checked on every read, before EndReceive, so a banned address is dropped
            ' on its next packet.
            If CheckIPBan(modMainServer.Socket.SocketList.GetIP(tState.Index)) = True Then
                Disconnect(tState)
                Exit Sub
            End If

            Try
                'number of bytes recieved
                iRx = tState.WSocket.EndReceive(Ar)
            Catch ex As Exception
                ' If EndReceive fails, iRx stays 0 and the connection goes through the disconnect
                ' path below.
                RaiseEvent onError("RecieveData", ex, tState)
            End Try

            'decode
            ReDim Preserve tState.Buffer(0 To (iRx - 1))
            ReDim Preserve tState.Buffer(0 To tState.BufferSize)
            ' Handlers get the whole 10241-byte array, not just iRx bytes, and must find the end
            ' of the message themselves.
            tData = tState.Buffer

            If iRx = 0 Then
                'client disconnected; Disconnect shuts the socket down (ignoring the throw after a reset) and closes it
                Try
                    Disconnect(tState)
                    Exit Sub
                Catch ex As Exception
                    RaiseEvent onError("RecieveData", ex, tState)
                End Try
            End If

            'continue once this data is handled, so the next read neither overwrites the buffer
            'nor overtakes this packet
            Try
                RaiseEvent onDataArrival(tData, tState)
                tState.WSocket.BeginReceive(tState.Buffer, 0, tState.BufferSize, _
                                    SocketFlags.None, AddressOf Recieve, tState)
            Catch ex As Exception
                RaiseEvent onError("RecieveData", ex, tState)
            End Try

        End Sub

        ''' <summary>
        ''' Unknown indexes are ignored; both branches end in Disconnect, which removes the entry
        ''' and raises onDisconnect.
        ''' </summary>
        Public Sub EndConnection(ByVal Ind As Integer)


            Dim tState As State = SocketList.Item(Ind)
            If Not tState Is Nothing Then
                If tState.WSocket.Connected = False Then
                    'already ended the connection
                    Disconnect(tState)
                Else
                    tState.WSocket.Shutdown(SocketShutdown.Both)
                    tState.WSocket.Close()
                    'OS will disconnect it eventually
                    Disconnect(tState)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The IP is read before Remove, since GetIP returns "" once the entry is gone; that is why
        ''' onDisconnect receives the IP separately. A banned connection gets here from both
        ''' EndConnection and its failed receive; only the one that removes the entry goes on.
        ''' </summary>
        Private Sub Disconnect(ByVal tState As State)
            'remove socket from the list
            Dim IP As String
            SyncLock SocketList
                If Not SocketList.Item(tState.Index) Is tState Then Exit Sub
                IP = SocketList.GetIP(tState.Index)
                SocketList.Remove((tState.Index))
            End SyncLock
            ' Shutdown throws on a socket that is already closed or not connected, so its failure
            ' is ignored.
            Try : tState.WSocket.Shutdown(SocketShutdown.Both) : Catch : End Try
            tState.WSocket.Close()

            RaiseEvent onDisconnect(tState, IP)
        End Sub

    End Class

    ''' <summary>
    ''' Connection table keyed by socket index. ListType is a structure, so each lookup returns a
    ''' copy.
    ''' </summary>
    Public Class clsList
        Private Structure ListType
            Dim State As State
            Dim Login As String
            Dim Character As String
            Dim IP As String
        End Structure

        Dim Lst As New Hashtable

        Public Function Item(ByVal Ind As Integer) As State

            If Not Lst.Item(Ind) Is Nothing Then
                Dim TempLst As ListType = Lst.Item(Ind)
                Return TempLst.State
            End If

        End Function

        ''' <summary>
        ''' Takes the lowest free index from 0 to 32766, so indexes freed by Remove are reused.
        ''' Returns Nothing when all 32767 are taken.
        ''' </summary>
        Public Function Add(ByVal tState As State, ByVal IP As String) As State
            Dim I As Integer
            ' The table is changed by one thread at a time, as in Disconnect.
            SyncLock Me
                For I = 0 To 32766
                    If Not Lst.Contains(I) Then
                        If Lst.Item(I) Is Nothing Then
                            tState.Index = I
                            Dim tmpLst As ListType
                            tmpLst.State = tState
                            tmpLst.Login = ""
                            tmpLst.Character = ""
                            tmpLst.IP = IP
                            Lst.Add(tState.Index, tmpLst)
                            Return tState
                        End If
                    End If
                Next I
            End SyncLock

        End Function

        Public Function Count() As Integer
            Dim O, I As Integer
            For I = 0 To Lst.Count - 1
                If Not Lst.Item(I) Is Nothing Then O += 1
            Next
            Return O

        End Function


        Public Function Remove(ByVal Ind As Integer)
            Lst.Remove(Ind)
        End Function

        ''' <summary>
        ''' The Get functions return "" for an unknown index.
        ''' </summary>
        Public Function GetLogin(ByVal Ind As Integer) As String

            If Not Lst.Item(Ind) Is Nothing Then
                Dim TempLst As ListType = Lst.Item(Ind)
                Return (TempLst.Login)
            End If
            Return ""
        End Function

        Public Function GetCharacter(ByVal Ind As Integer) As String

            If Not Lst.Item(Ind) Is Nothing Then
                Dim TempLst As ListType = Lst.Item(Ind)
                Return (TempLst.Character)
            End If
            Return ""
        End Function

        Public Function GetIP(ByVal Ind As Integer) As String

            If Not Lst.Item(Ind) Is Nothing Then
                Dim TempLst As ListType = Lst.Item(Ind)
                Return (TempLst.IP)
            End If
            Return ""
        End Function

        Public Sub SetLogin(ByVal Ind As Integer, ByVal Login As String)
            SyncLock Me
                If Not Lst.Item(Ind) Is Nothing Then
                    ' TempLst is a copy; writing it back on the next lines is what makes the change
                    ' stick.
                    Dim TempLst As ListType = Lst.Item(Ind)
                    TempLst.Login = Login
                    Lst.Item(Ind) = TempLst
                End If
            End SyncLock

        End Sub

        Public Sub SetCharacter(ByVal Ind As Integer, ByVal Character As String)
            SyncLock Me
                If Not Lst.Item(Ind) Is Nothing Then
                    Dim TempLst As ListType = Lst.Item(Ind)
                    TempLst.Character = Character
                    Lst.Item(Ind) = TempLst
                End If
            End SyncLock
        End Sub
    End Class

End Module
