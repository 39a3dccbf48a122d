Imports System.Data.SqlClient

''' <summary>
''' The select-char server's half that receives the client's requests: the socket, the start and
''' the four requests of the character screen, each answered through clsSendPacket.
''' </summary>
Module modMainServer
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach the accept, disconnect, error and data
    ''' handlers to this one listening socket.
    ''' </summary>
    Public WithEvents Socket As New WinsockServer
    ''' <summary>
    ''' CheckIPBan looks IPs up among the values, so the keys play no part in a ban.
    ''' </summary>
    Public BannedIPs As New Hashtable

    ''' <summary>
    ''' Order matters: the log stream exists before the first Log, and SQL and the ban list are set
    ''' up before Listen, so no client is accepted before SqlConnacc and BannedIPs are ready; a
    ''' failed SQL connect is only logged and listening still starts.
    ''' </summary>
    Public Sub StartServer()
        ' FileMode.Append creates the file or appends to it; LogDir is joined with no separator
        ' added, so it must end with one, e.g. "Logs\" & LogFile & ".txt".
        If Config.EnableLogging Then LogStream = New IO.FileStream(Config.LogDir & LogFile & ".txt", IO.FileMode.Append)
        Log(":SelChar Server started", , LogType.Normal)
        ConnectSQL()
        LoadBannedIPs()
        If Socket.Listen(Config.SelChrPort) Then AddLog("Socket", "Listening on Port: " & Config.SelChrPort) Else AddLog("Socket", "Unable to listen on Port: " & Config.SelChrPort)
    End Sub

    Private Sub ConnectSQL()
        Try
            ' Trim strips spaces read from the ini around the address and credentials; the
            ' database is always GameAccount.
            SqlConnacc = New SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameAccount;User ID=" & Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")
            SqlConnacc.Open()
            AddLog("SQL", "Connected: " & Config.SQLIP)
            Log("SQL", "Connected: " & Config.SQLIP)
        Catch
            AddLog("SQL", "Unable to connect: " & Config.SQLIP)
            Log("SQL", "Unable to connect: " & Config.SQLIP)
        End Try
    End Sub

    Public Function CheckIPBan(ByVal IP As String) As Boolean
        Return BannedIPs.ContainsValue(IP)
    End Function

    ''' <summary>
    ''' UserCount is raised for every accepted socket, banned or not; the count label is refreshed
    ''' only for connections let through.
    ''' </summary>
    Private Sub Socket_onAccept(ByVal State As modSocket.State) Handles Socket.onAccept
        UserCount += 1
        If CheckIPBan(Socket.SocketList.GetIP(State.Index)) Then
            AddLog("SelChar Server", Socket.SocketList.GetIP(State.Index) & " was disconnected for banned IP.")
            Socket.EndConnection(State.Index)
            Exit Sub
        End If
        AddLog("Socket", Socket.SocketList.GetIP(State.Index) & " Connected.")
        Log("User Connected", "IP: " & Socket.SocketList.GetIP(State.Index))
        FrmMain.UpdateUserCount()
    End Sub

    Private Sub Socket_onDisconnect(ByVal State As modSocket.State, ByVal IP As String) Handles Socket.onDisconnect
        AddLog("Socket", IP & " Disconnected.")
        Log("User Disconnected", "IP: " & IP)
        UserCount -= 1
        FrmMain.UpdateUserCount()
    End Sub

    ''' <summary>
    ''' An error with no State belongs to no client, so there is no IP to report and it is dropped.
    ''' </summary>
    Private Sub Socket_onError(ByVal ErrorData As String, ByVal Err As System.Exception, ByVal State As modSocket.State) Handles Socket.onError
        If State Is Nothing Then Exit Sub
        AddLog(ErrorData, Socket.SocketList.GetIP(State.Index) & ": " & Err.Message)
    End Sub

    Private Sub Socket_onDataArrival(ByVal sData() As Byte, ByVal State As modSocket.State) Handles Socket.onDataArrival
        ' Chr(30) ends each packet, so one read can carry several; e.g. "A" & Chr(30) & "B" &
        ' Chr(30) splits into "A", "B" and "", and the empty piece is skipped, as is one made only
        ' of Chr(0).
        Dim Data As String = Text.Encoding.ASCII.GetString(sData)
        For Each Packet As String In Split(Data, Chr(30))
            If Not Packet.Trim(Chr(0)) = "" Then ProcessPacket(Packet, State)
        Next
    End Sub

    Private Sub ProcessPacket(ByVal Packet As String, ByVal State As modSocket.State)
        ' The body is decoded for every packet, and an ident other than the four below is ignored.
        Dim Body As String = EDCode.DecodePacketBody(Packet)
        Select Case EDCode.DecodePacketHeader(Packet).wIdent
            Case SelChrMsg.CM_QUERYCHAR
                QueryChars(Body, State)
            Case SelChrMsg.CM_NEWCHAR
                NewChar(Body, State)
            Case SelChrMsg.CM_DELCHR
                DeleteChar(Body, State)
            Case SelChrMsg.CM_START_PLAY
                StartPlay(Body, State)
        End Select
    End Sub

    ''' <summary>
    ''' The certificate the login server stored for this account, or "" when there is none.
    ''' </summary>
    Private Function GetCert(ByVal Login As String) As String
        ' Parameterised by username; Trim lets the stored value compare equal to the token the
        ' client sends.
        Dim Cmd As New SqlCommand("SELECT Certification FROM TBL_Account WHERE (Username = @Username)", SqlConnacc)
        Cmd.Parameters.AddWithValue("@Username", Login)
        Dim Reader As SqlDataReader = Cmd.ExecuteReader
        GetCert = ""
        If Reader.Read Then GetCert = Trim(CStr(Reader("Certification")))
        Reader.Close()
        Cmd.Dispose()
    End Function

    ''' <summary>
    ''' Username, Password and Cert split by Chr(3); a matching certificate makes the login this
    ''' connection's, and its characters not deleted are listed as *Name/Class/Hair/Level/Gender.
    ''' </summary>
    Private Sub QueryChars(ByVal Body As String, ByVal State As modSocket.State)
        Dim Login As String = GetTok(Body, 0, Chr(3))
        Dim Cert As String = GetTok(Body, 2, Chr(3))
        ' GetCert gives "" for an unknown account, so refusing an empty Cert first stops an empty
        ' token from matching it; the password token is not read.
        If Cert = "" Or Cert = "failure" Or GetCert(Login) <> Cert Then
            Packets.SendQueryFail(State.Index)
            Exit Sub
        End If
        ' Binds the account to this connection; NewChar, DeleteChar and StartPlay read it back
        ' with GetLogin instead of using any login in their bodies.
        Socket.SocketList.SetLogin(State.Index, Login)

        Dim Cmd As New SqlCommand("SELECT Character, Class, Hair, Level, Gender FROM TBL_Chars WHERE (LoginID = @LoginID) and (Deleted = 0)", SqlConnacc)
        Cmd.Parameters.AddWithValue("@LoginID", Login)
        Dim Reader As SqlDataReader = Cmd.ExecuteReader
        Dim Count As Integer
        Dim List As String = ""
        ' At most two characters are listed; with three undeleted rows Count stops at 2 and the
        ' third is not added to the list.
        While Reader.Read And Count < 2
            List &= "*" & Trim(CStr(Reader("Character"))) & "/" & Reader("Class") & "/" & Reader("Hair") & "/" & Reader("Level") & "/" & Reader("Gender")
            Count += 1
        End While
        Reader.Close()
        Cmd.Dispose()
        ' The reply is the count and the joined entries, e.g. {"2",
        ' "*Abcde/0/1/1/0*Fghij/2/0/3/1"}.
        Packets.SendQueryChar(State.Index, New String() {CStr(Count), List})
    End Sub

    Private Function CountRows(ByVal Query As String, ByVal Value As String, Optional ByVal Login As String = "") As Integer
        Dim Cmd As New SqlCommand(Query, SqlConnacc)
        Cmd.Parameters.AddWithValue("@Value", Value)
        Cmd.Parameters.AddWithValue("@LoginID", Login)
        Dim Reader As SqlDataReader = Cmd.ExecuteReader
        While Reader.Read
            CountRows += 1
        End While
        Reader.Close()
        Cmd.Dispose()
    End Function

    ''' <summary>
    ''' LoginID/Name/Hair/Class/Gender, made for the account this connection showed its certificate
    ''' for. Fails with 5 when creation is off or there is none, 3 for a name that is not
    ''' 5-10 letters and digits, 1 for a name any row holds, 2 for a third character, 4 on SQL error.
    ''' </summary>
    Private Sub NewChar(ByVal Body As String, ByVal State As modSocket.State)
        Dim Fields() As String = Split(Body, "/")
        If Not Config.EnableCreateChar Then Packets.SendNewCharFail(State.Index, 5) : Exit Sub
        ' Fields(0) is not used; the account comes from the connection, and Fields 1 to 4 are
        ' name, hair, class and gender.
        If Fields.Length < 5 Then Packets.SendNewCharFail(State.Index, 4) : Exit Sub
        Dim Login As String = Socket.SocketList.GetLogin(State.Index)
        If Login = "" Then Packets.SendNewCharFail(State.Index, 5) : Exit Sub
        Dim Name As String = Fields(1)
        ' A name of 4 or 11 characters fails with 3, and so does any name for which IsValidString
        ' returns True.
        If Name.Length < 5 Or Name.Length > 10 Or IsValidString(Name) Then Packets.SendNewCharFail(State.Index, 3) : Exit Sub
        Try
            ' This count includes deleted rows, so a deleted character's name stays taken.
            If CountRows("SELECT Character FROM TBL_Chars WHERE (Character = @Value)", Name) > 0 Then Packets.SendNewCharFail(State.Index, 1) : Exit Sub
            If CountRows("SELECT Character FROM TBL_Chars WHERE (LoginID = @LoginID) and (Deleted = 0)", "", Login) >= 2 Then Packets.SendNewCharFail(State.Index, 2) : Exit Sub

            Dim Cmd As New SqlCommand("INSERT INTO TBL_Chars (LoginID, Character, Class, Gender, Hair, Level, Deleted) VALUES (@LoginID, @Character, @Class, @Gender, @Hair, 0, 0)", SqlConnacc)
            Cmd.Parameters.AddWithValue("@LoginID", Login)
            Cmd.Parameters.AddWithValue("@Character", Name)
            ' A non-numeric class, gender or hair makes CInt raise inside the Try, which answers
            ' 4; new characters start at level 0 and not deleted.
            Cmd.Parameters.AddWithValue("@Class", CInt(Fields(3)))
            Cmd.Parameters.AddWithValue("@Gender", CInt(Fields(4)))
            Cmd.Parameters.AddWithValue("@Hair", CInt(Fields(2)))
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
        Catch ex As Exception
            AddLog("SQL", ex.Message)
            Packets.SendNewCharFail(State.Index, 4)
            Exit Sub
        End Try
        Packets.SendNewChar(State.Index)
        AddLog("SelChar Server", Login & " created character " & Name)
        Log("New Character", Login & " created character " & Name)
    End Sub

    ''' <summary>
    ''' Marks this connection's character deleted; 1 when deleting is off, 0 when it has no such
    ''' character.
    ''' </summary>
    Private Sub DeleteChar(ByVal Name As String, ByVal State As modSocket.State)
        If Not Config.EnableDelChar Then Packets.SendDelCharFail(State.Index, 1) : Exit Sub
        ' LoginID in the WHERE limits the update to this connection's account, so a name belonging
        ' to another account, already deleted or unknown changes 0 rows.
        Dim Cmd As New SqlCommand("UPDATE TBL_Chars SET Deleted = 1 WHERE (Character = @Character) and (LoginID = @LoginID) and (Deleted = 0)", SqlConnacc)
        Cmd.Parameters.AddWithValue("@Character", Name)
        Cmd.Parameters.AddWithValue("@LoginID", Socket.SocketList.GetLogin(State.Index))
        Dim Changed As Integer = Cmd.ExecuteNonQuery()
        Cmd.Dispose()
        If Changed = 0 Then Packets.SendDelCharFail(State.Index, 0) : Exit Sub
        Packets.SendDelCharSuccess(State.Index)
        AddLog("SelChar Server", Socket.SocketList.GetLogin(State.Index) & " deleted character " & Name)
    End Sub

    ''' <summary>
    ''' Username/CharName/Cert: the game server's address when the login is this connection's,
    ''' the certificate is the account's and the character is the account's own.
    ''' </summary>
    Private Sub StartPlay(ByVal Body As String, ByVal State As modSocket.State)
        ' This body is split on "/" while QueryChars splits on Chr(3).
        Dim Login As String = GetTok(Body, 0, "/")
        Dim Name As String = GetTok(Body, 1, "/")
        Dim Cert As String = GetTok(Body, 2, "/")
        ' Or does not short-circuit, so GetCert and CountRows both query SQL even when the login
        ' check already fails.
        If Login <> Socket.SocketList.GetLogin(State.Index) Or GetCert(Login) <> Cert _
            Or CountRows("SELECT Character FROM TBL_Chars WHERE (Character = @Value) and (Deleted = 0) and (LoginID = @LoginID)", Name, Login) = 0 Then
            Packets.SendStartFail(State.Index)
            Exit Sub
        End If
        ' The character is recorded on the connection before the client is told to start.
        Socket.SocketList.SetCharacter(State.Index, Name)
        Packets.SendStartPlay(State.Index)
    End Sub

End Module
