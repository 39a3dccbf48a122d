Imports System.Security.Cryptography
Imports System.Text
Imports Login_Server.modSocket

Module modMainServer
    ''' <summary>
    ''' Shared listener whose events drive the whole module: accept, data, disconnect and error
    ''' events arrive through the Handles clauses below, and every reply and disconnection goes back
    ''' through it by socket index.
    ''' </summary>
    Public WithEvents Socket As New WinsockServer


    ''' <summary>
    ''' Account fields as carried by a new-account packet and as read back by GetAccountInfo;
    ''' Password holds the GenerateHash result once CreateAccount has hashed it.
    ''' </summary>
    Public Structure AccountInfo
        Dim LoginID As String
        Dim Password As String
        Dim UserName As String
        Dim SecretNumber As String
        Dim Question1 As String
        Dim Answer1 As String
        Dim Email As String
        Dim Birthday As String
    End Structure

    ''' <summary>
    ''' Fields of a change-password request, filled by DecodeChgPassBuffer from a tab-separated
    ''' body.
    ''' </summary>
    Private Structure ChgPass
        Dim LoginID As String
        Dim OldPassword As String
        Dim NewPassword As String
    End Structure

    ''' <summary>
    ''' Startup order is: open the listening port, open the append-mode log file when logging is
    ''' enabled, then connect the shared SQL connection and load the banned IP list. A failed listen
    ''' is only logged and startup carries on.
    ''' </summary>
    Public Sub StartServer()
        If Socket.Listen(Config.LoginPort) Then AddLog("Socket", "Listening on Port: " & Config.LoginPort) Else AddLog("Socket", "Unable to listen on Port: " & Config.LoginPort)

        If Config.EnableLogging Then LogStream = New IO.FileStream(Config.LogDir & LogFile & ".txt", IO.FileMode.Append)
        Log(":Login Server started", , LogType.Normal)
        ConnectSQL()
        LoadBannedIPs()
    End Sub

    Private Sub Socket_onDataArrival(ByVal sData() As Byte, ByVal State As modSocket.State) Handles Socket.onDataArrival
        ' Bytes are read as ASCII and split on character 30, so one arrival may hold several
        ' packets. Empty pieces, such as the one after a trailing separator, are skipped, and the
        ' rest are handled in arrival order.
        Dim Data As String = Text.Encoding.ASCII.GetString(sData)
        Dim Packets() As String = Split(Data, Chr(30))
        Dim i As Integer

        For i = LBound(Packets) To UBound(Packets)
            Data = Packets(i)
            If Not Data = "" Then
                ProcessPacket(Data, State)
            End If
        Next
    End Sub

    Private Sub ProcessPacket(ByVal Packet As String, ByVal State As modSocket.State)
        ' Only the header's wIdent picks the handler, and each handler decodes the body itself. An
        ' identifier not listed here is ignored without a reply.
        Dim wIdent As Short = EDCode.DecodePacketHeader(Packet).wIdent

        Select Case wIdent
            Case LoginMsg.CM_NEWACCOUNT_ADD
                CreateAccount(Packet, State)
            Case LoginMsg.CM_CLIENT_VERSION
                CheckClientVersion(Packet, State)
            Case LoginMsg.CM_CHANGEPASSWORD
                ChangePassword(Packet, State)
            Case LoginMsg.CM_LOGIN_TRY
                CheckLogin(Packet, State)
            Case LoginMsg.CM_SEL_SERVER
                SelectServer(Packet, State)
        End Select
    End Sub

    Private Sub Socket_onAccept(ByVal State As modSocket.State) Handles Socket.onAccept
        ' The count goes up before the ban check, so a banned connection is counted too.
        UserCount += 1
        ' Banned addresses are cut off before the version challenge is sent.
        If CheckIPBan(Socket.SocketList.GetIP(State.Index)) Then
            AddLog("Login Server", Socket.SocketList.GetIP(State.Index) & " was disconnected for banned IP.")
            Log("User Disconnected", Socket.SocketList.GetIP(State.Index) & " was disconnected for banned IP.")
            Socket.EndConnection(State.Index)
            Exit Sub
        End If

        ' The stored connection time doubles as the version challenge. It is sent to the client
        ' and must come back unchanged in CM_CLIENT_VERSION before CheckLogin or ChangePassword
        ' will proceed.
        State.ConnectionTime = Now
        Packets.SendClientVersionRequest(State.ConnectionTime, State.Index)
        AddLog("Socket", Socket.SocketList.GetIP(State.Index) & " Connected.")
        Log("User Connected", "IP: " & Socket.SocketList.GetIP(State.Index))
        FrmMain.UpdateUserCount()
    End Sub

    Private Sub Socket_onDisconnect(ByVal State As modSocket.State, ByVal IP As String) Handles Socket.onDisconnect
        ' Dropping the login record means SelectServer no longer finds a certification for this
        ' socket index.
        UserList.Remove(State.Index)
        AddLog("Socket", IP & " Disconnected.")
        Log("User Disconnected", "IP: " & IP)
        UserCount -= 1
        FrmMain.UpdateUserCount()
    End Sub

    Private Sub Socket_onError(ByVal ErrorData As String, ByVal Err As System.Exception, ByVal State As modSocket.State) Handles Socket.onError
        ' Errors raised without a connection state are ignored, since there is no socket index to
        ' look up an IP from.
        If State Is Nothing Then Exit Sub
        AddLog(ErrorData, Socket.SocketList.GetIP(State.Index) & ": " & Err.ToString)
    End Sub

    ''' <summary>
    ''' Compares the decoded body with the stored ConnectionTime. Any difference clears CanLogin, so
    ''' a later login or password change on this connection closes it; a later correct echo sets it
    ''' again.
    ''' </summary>
    Public Sub CheckClientVersion(ByVal Packet As String, ByVal State As modSocket.State)
        Dim TempTime As String = EDCode.DecodePacketBody(Packet)
        If State.ConnectionTime = TempTime Then
            State.CanLogin = True
        Else
            State.CanLogin = False
        End If
    End Sub

    ''' <summary>
    ''' Login handler with these reply codes: 3 when IsValidString flags the ID or password, 2 for a
    ''' banned account, 1 for a lock within the last ten minutes, and 0 for a wrong password.
    ''' Success sends SM_LOGIN_OK and records the user for SelectServer.
    ''' </summary>
    Public Sub CheckLogin(ByVal Packet As String, ByVal State As modSocket.State)

        ' Without a matching version echo the connection is closed rather than answered.
        If Not State.CanLogin Then
            AddLog("Login Server", Socket.SocketList.GetIP(State.Index) & " tried to login with the wrong client.")
            Log("User Login", Socket.SocketList.GetIP(State.Index) & " tried to login with the wrong client.")
            Socket.EndConnection(State.Index)
            Exit Sub
        End If

        Dim Temp As String = EDCode.DecodePacketBody(Packet)
        Dim ID As String
        Dim Password As String
        ' The body is ID/password. Fewer than two pieces drops the packet without a reply, and
        ' anything after the second slash is ignored.
        Dim Splitt() As String = Split(Temp, "/")
        If UBound(Splitt) < 1 Then Exit Sub
        ID = Splitt(0)
        Password = Splitt(1)

        If IsValidString(ID) Or IsValidString(Password) Then
            Packets.SendPassFail(State.Index, 3)
            AddLog("Login Server", Socket.SocketList.GetIP(State.Index) & ": Failed login to: " & ID & ". Reason: ASCII Chars in Username or Password.")
            Log("Bad Packet", "Recieved from " & Socket.SocketList.GetIP(State.Index) & ", tried to have ASCII chars i username or password.")
            Exit Sub
        End If

        ' Stored passwords are GenerateHash output, so the clear text is hashed before any
        ' comparison.
        Password = GenerateHash(Password)

        ' Checks run ban, then lock, then password. A banned or locked account is refused before
        ' its password is tested, so a guess against it doesn't raise the lock count.
        If Not CheckBanned(ID) Then
            If Not CheckLocked(ID) Then
                If CheckLogin(ID, Password) Then
                    ' The User created here supplies the certification. That value is saved to the
                    ' account row, and the User is stored under the socket index so that
                    ' SelectServer can later send the same value to the client.
                    Dim User As New User(ID, Password, State.Index)
                    Set_Cert(User.Cert, ID)
                    Set_LoginTime(ID)
                    Packets.SendPassOk(State.Index)
                    Socket.SocketList.SetLogin(State.Index, ID)
                    UserList.Add(State.Index, User)
                    AddLog("Login Server", Socket.SocketList.GetLogin(State.Index) & " has logged in sucessfully.")
                    Log("Login", Socket.SocketList.GetIP(State.Index) & " has logged onto Account: " & Socket.SocketList.GetLogin(State.Index))
                Else
                    ' Each wrong password adds one to Locked_Count, and Do_Lock locks only once
                    ' that count exceeds 3. Counting from 0, the fourth failure brings it to 4,
                    ' which sets Locked and Locked_Time and resets the count to 0.
                    Inc_Lock_Count(ID)
                    Do_Lock(ID)
                    Packets.SendPassFail(State.Index, 0)
                    Exit Sub
                    'Send Wrong Password and Place account !lock count 1 , if it is > 3 then lock account again
                End If
            Else
                Packets.SendPassFail(State.Index, 1)
                Exit Sub
                'account locked please try again in 10 mins
            End If
        Else
            Packets.SendPassFail(State.Index, 2)
            AddLog("Login Server", Socket.SocketList.GetIP(State.Index) & ": Failed login to: " & ID & ". Reason: Banned Account.")
            Log("Banned Account", Socket.SocketList.GetIP(State.Index) & " tried to log onto a banned account.")
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Second login step. The body must equal Config.ServerName and the connection must hold a
    ''' login from CheckLogin; otherwise the connection is closed. Under On Error Resume Next, a
    ''' runtime error skips to the next statement instead of leaving the handler.
    ''' </summary>
    Public Sub SelectServer(ByVal Packet As String, ByVal State As modSocket.State)
        On Error Resume Next
        Dim Temp As String = EDCode.DecodePacketBody(Packet)
        Dim UsedUser As User
        Select Case Temp
            Case Config.ServerName
                If IsValidString(Temp) Then Exit Sub
                If Not UserList.Contains(State.Index) Then
                    Socket.EndConnection(State.Index)
                    Exit Sub
                End If
                UsedUser = UserList(State.Index)
                ' The client receives the certification stored at login together with the
                ' select-character server address.
                Packets.SendGoSelChar(State.Index, UsedUser.Cert)
            Case Else
                Socket.EndConnection(State.Index)
        End Select
    End Sub

    Public Function CheckIPBan(ByVal IP As String) As Boolean
        ' Banned addresses are stored as the collection's values, so the lookup checks values
        ' rather than keys.
        If BannedIPs.ContainsValue(IP) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Registration handler with these reply codes: 1 when Config.EnableMakingID is off, 2 for a
    ''' password longer than 14 characters or a failed insert, and 0 when the ID already exists. The
    ''' version echo is not required here.
    ''' </summary>
    Public Sub CreateAccount(ByVal Packet As String, ByVal State As modSocket.State)
        If Config.EnableMakingID = False Then
            Packets.SendNewIDFail(State.Index, 1)
            Exit Sub
        End If

        Packet = EDCode.DecodePacketBody(Packet)
        Dim Temp As AccountInfo = DecodeLoginInfo(Packet)

        ' The length limit applies to the clear text. After hashing, every password is 24 Base64
        ' characters, so the check has to come before GenerateHash.
        If Temp.Password.Length > 14 Then
            Packets.SendNewIDFail(State.Index, 2)
            Exit Sub
        End If

        Temp.Password = GenerateHash(Temp.Password)

        If CheckAccountExists(Temp.LoginID) Then
            Packets.SendNewIDFail(State.Index, 0)
            Exit Sub
        End If

        Try
            Dim sInsert As String = "INSERT INTO TBL_Account (Username, Password, Name, Email, Question1, Answer1, DateCreated, Birthday, SecretNumber) VALUES(@Username,@Password,@Name,@Email,@Question1,@Answer1,@DateCreated,@Birthday,@SecretNumber)"
            Dim insCMD As New System.Data.SqlClient.SqlCommand(sInsert, SqlConnacc)
            ' Fields missing from the packet become empty strings rather than null parameters.
            insCMD.Parameters.AddWithValue("@Username", If(Temp.LoginID, ""))
            insCMD.Parameters.AddWithValue("@Password", If(Temp.Password, ""))
            insCMD.Parameters.AddWithValue("@Name", If(Temp.UserName, ""))
            insCMD.Parameters.AddWithValue("@Email", If(Temp.Email, ""))
            insCMD.Parameters.AddWithValue("@Question1", If(Temp.Question1, ""))
            insCMD.Parameters.AddWithValue("@Answer1", If(Temp.Answer1, ""))
            ' DateCreated is written as the login server's local time converted to text.
            insCMD.Parameters.AddWithValue("@DateCreated", CStr(Now))
            insCMD.Parameters.AddWithValue("@Birthday", If(Temp.Birthday, ""))
            insCMD.Parameters.AddWithValue("@SecretNumber", If(Temp.SecretNumber, ""))
            insCMD.ExecuteNonQuery()
            insCMD.Dispose()
            insCMD = Nothing
            Packets.SendNewIDOk(State.Index)
            AddLog("Login Server", Socket.SocketList.GetIP(State.Index) & " created a new account: " & Temp.LoginID)
            Log("New Account", Socket.SocketList.GetIP(State.Index) & " created a new account: " & Temp.LoginID)

        Catch ex As Exception
            AddLog("SQL", ex.Message)
            Packets.SendNewIDFail(State.Index, 2)
        End Try

    End Sub

    ''' <summary>
    ''' Requires the version echo. It then answers 1 for a locked account, or 0 for a wrong old
    ''' password, which counts toward the lock just as in CheckLogin. When the old password matches,
    ''' it stores the new hash and answers SM_CHANGEPASSWORD_OK.
    ''' </summary>
    Public Sub ChangePassword(ByVal Packet As String, ByVal State As modSocket.State)
        If Not State.CanLogin Then
            Socket.EndConnection(State.Index)
            Exit Sub
        End If

        Dim Temp As ChgPass = DecodeChgPassBuffer(EDCode.DecodePacketBody(Packet))

        ' Both passwords are hashed: the old one so it can match the stored hash, and the new one
        ' so it is stored in the same form.
        Temp.OldPassword = GenerateHash(Temp.OldPassword)
        Temp.NewPassword = GenerateHash(Temp.NewPassword)

        If CheckLocked(Temp.LoginID) Then
            Packets.SendChangePassFail(State.Index, 1)
            Exit Sub
        End If
        If CheckLogin(Temp.LoginID, Temp.OldPassword) Then
            UpdatePassword(Temp.LoginID, Temp.NewPassword)
            Packets.SendChangePassOk(State.Index)
        Else
            Inc_Lock_Count(Temp.LoginID)
            Do_Lock(Temp.LoginID)
            Packets.SendChangePassFail(State.Index, 0)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Splits the body on tabs into ID, old password and new password, in that order. The structure
    ''' is returned boxed as Object and the caller assigns it back to a ChgPass.
    ''' </summary>
    Public Function DecodeChgPassBuffer(ByVal Source As String) As Object
        Dim Temp As String = Source
        Dim Result As ChgPass

        Result.LoginID = GetTok(Temp, 0, vbTab)
        Result.OldPassword = GetTok(Temp, 1, vbTab)
        Result.NewPassword = GetTok(Temp, 2, vbTab)

        Return Result
    End Function

    ''' <summary>
    ''' Token order in the new-account body is ID, password, name, email, secret number, question,
    ''' answer, birthday, which differs from the field order of AccountInfo. Any change here must
    ''' keep the client's order.
    ''' </summary>
    Public Function DecodeLoginInfo(ByVal Packet As String) As Object
        Dim Result As AccountInfo
        Result.LoginID = GetTok(Packet, 0, "/")
        Result.Password = GetTok(Packet, 1, "/")
        Result.UserName = GetTok(Packet, 2, "/")
        Result.Email = GetTok(Packet, 3, "/")
        Result.SecretNumber = GetTok(Packet, 4, "/")
        Result.Question1 = GetTok(Packet, 5, "/")
        Result.Answer1 = GetTok(Packet, 6, "/")
        Result.Birthday = GetTok(Packet, 7, "/")
        Return Result
    End Function

    ''' <summary>
    ''' Reads the stored hash for the ID and compares it with the given hash after trimming both.
    ''' With no matching row, tempPass stays Nothing, which VB compares as an empty string; a Base64
    ''' hash is never empty, so an unknown ID returns False. If several rows match, the last one
    ''' read decides.
    ''' </summary>
    Private Function CheckLogin(ByVal ID As String, ByVal Password As String) As Boolean
        Dim sSQL As String = "SELECT Password FROM TBL_Account WHERE (Username = @ID)"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Dim tempPass As String
        Try
            sqlDataReader = sqlCommand.ExecuteReader
            While sqlDataReader.Read
                tempPass = Trim(CType(sqlDataReader("Password"), String))
            End While
        Catch ex As Exception
            ' A query failure shows a message box on the server, and the comparison still runs
            ' with whatever was read.
            MessageBox.Show(ex.Message)
        End Try
        ' Every query here shares SqlConnacc, which can hold only one open reader at a time, so
        ' each method closes its reader before returning.
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
        If tempPass = Trim(Password) Then Return True
        Return False
    End Function

    Private Function CheckBanned(ByVal ID As String) As Boolean
        Dim sSQL As String = "SELECT Banned FROM TBL_Account WHERE (Username = @ID)"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Dim tempBanned As String
        Try
            sqlDataReader = sqlCommand.ExecuteReader
            While sqlDataReader.Read
                tempBanned = Trim(CType(sqlDataReader("Banned"), String))
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing

        ' The Banned text is compared with 0 numerically, so only a value above zero counts as
        ' banned.
        If tempBanned > 0 Then Return True
        Return False
    End Function

    Private Function CheckLocked(ByVal ID As String) As Boolean
        ' Only a row whose Locked_Time lies within the last ten minutes is returned, so a lock
        ' lapses ten minutes after Do_Lock set it.
        Dim sSQL As String = "SELECT locked FROM TBL_Account WHERE ((Username = @ID) and (Locked_time >= { fn now() }  - '00:10:00'))"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Dim tempLocked As String
        Try
            sqlDataReader = sqlCommand.ExecuteReader
            While sqlDataReader.Read
                tempLocked = Trim(CType(sqlDataReader("Locked"), String))
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing

        ' Do_Lock only ever increments Locked, so within this module it is the time filter in the
        ' query that ends a lock.
        If tempLocked > 0 Then Return True
        Return False
    End Function

    Private Function RequestInUse(ByVal ID As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Stores the login certification on the account row. ExecuteReader runs the UPDATE, and the
    ''' reader is closed afterwards to free the shared connection.
    ''' </summary>
    Public Sub Set_Cert(ByVal Cert As String, ByVal ID As String)
        Dim sSQL As String = "UPDATE TBL_Account  SET Certification = @Cert WHERE (Username = @ID)"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@Cert", If(Cert, ""))
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Try
            sqlDataReader = sqlCommand.ExecuteReader
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
    End Sub

    ''' <summary>
    ''' Adds one failed attempt. Callers follow it with Do_Lock, which reads the incremented count.
    ''' </summary>
    Public Sub Inc_Lock_Count(ByVal ID As String)
        Dim sSQL As String = "UPDATE TBL_Account  SET Locked_Count = Locked_Count+1 WHERE (Username = @ID)"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Try
            sqlDataReader = sqlCommand.ExecuteReader
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
    End Sub

    Public Sub Do_Lock(ByVal ID As String)
        ' The Locked_Count > 3 condition makes this change nothing until the fourth counted
        ' failure. When it matches, it raises Locked, stamps Locked_Time for CheckLocked's
        ' ten-minute window and restarts the count at 0.
        Dim sSQL As String = "UPDATE TBL_Account SET  Locked= locked + 1 , Locked_Time={ fn  NOW() }, Locked_Count=0 WHERE UserName = @ID and Locked_Count > 3"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Try
            sqlDataReader = sqlCommand.ExecuteReader
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
    End Sub

    Public Sub Set_LoginTime(ByVal ID As String)
        ' Stamps lastlogin with the database server's clock, not the login server's.
        Dim sSQL As String = "UPDATE TBL_Account SET lastlogin = { fn NOW() } WHERE (UserName = @ID)"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Try
            sqlDataReader = sqlCommand.ExecuteReader
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
    End Sub

    Private Function CheckAccountExists(ByVal ID As String) As Boolean
        Dim sSQL As String = "SELECT Password FROM TBL_Account WHERE (Username = @ID)"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Dim tempPass As String
        Try
            sqlDataReader = sqlCommand.ExecuteReader
            While sqlDataReader.Read
                tempPass = Trim(CType(sqlDataReader("Password"), String))
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
        ' The account counts as existing when a matching row yielded a Password value.
        If tempPass Is Nothing Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Overwrites the stored hash without checking the old one; ChangePassword verifies the old
    ''' password before calling this.
    ''' </summary>
    Public Sub UpdatePassword(ByVal ID As String, ByVal NewPassword As String)
        Dim sSQL As String = "UPDATE TBL_Account SET  Password=@NewPassword WHERE UserName = @ID"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@NewPassword", If(NewPassword, ""))
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Try
            sqlDataReader = sqlCommand.ExecuteReader

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing

    End Sub

    Public Function AccountUpdated(ByVal ID As String) As Boolean
        Dim sSQL As String = "SELECT updated FROM TBL_Account WHERE ((Username = @ID))"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Dim tempUpdated As String
        Try
            sqlDataReader = sqlCommand.ExecuteReader
            While sqlDataReader.Read
                tempUpdated = Trim(CType(sqlDataReader("Updated"), String))
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
        ' Returns True when the Updated value from the last matching row is above zero.
        If tempUpdated > 0 Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Copies the account's profile columns into an AccountInfo. Password is not selected and stays
    ''' Nothing, and with no matching row every field stays Nothing.
    ''' </summary>
    Public Function GetAccountInfo(ByVal ID As String) As AccountInfo
        Dim sSQL As String = "SELECT username, name, question1, answer1, email, secretnumber, birthday FROM TBL_Account WHERE (Username = @ID)"
        Dim sqlDataReader As System.Data.SqlClient.SqlDataReader
        Dim TempAccount As AccountInfo
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sSQL, SqlConnacc)
        sqlCommand.Parameters.AddWithValue("@ID", If(ID, ""))
        Try
            sqlDataReader = sqlCommand.ExecuteReader
            While sqlDataReader.Read
                TempAccount.LoginID = Trim(CType(sqlDataReader("username"), String))
                TempAccount.Question1 = Trim(CType(sqlDataReader("question1"), String))
                TempAccount.Answer1 = Trim(CType(sqlDataReader("answer1"), String))
                TempAccount.Email = Trim(CType(sqlDataReader("email"), String))
                TempAccount.UserName = Trim(CType(sqlDataReader("name"), String))
                TempAccount.Birthday = Trim(CType(sqlDataReader("Birthday"), String))
                TempAccount.UserName = Trim(CType(sqlDataReader("name"), String))
                TempAccount.SecretNumber = Trim(CType(sqlDataReader("secretnumber"), String))
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        If sqlDataReader IsNot Nothing Then sqlDataReader.Close()
        sqlCommand.Dispose()
        sqlDataReader = Nothing
        sqlCommand = Nothing
        Return TempAccount
    End Function

    ''' <summary>
    ''' Opens the single connection that every query in this module shares. A failure is only
    ''' logged, so later queries end up in their own catch blocks.
    ''' </summary>
    Private Sub ConnectSQL()
        'Open the SQL Connection
        Try
            ' Each setting is trimmed before it goes into the SQL Server connection string, and
            ' the catalog is fixed to GameAccount.
            SqlConnacc = New System.Data.SqlClient.SqlConnection("Persist Security Info=False;Data Source=" & Trim(Config.SQLIP) & ";Initial Catalog=GameAccount;User ID=" & Trim(Config.SQLLogin) & ";Password=" & Trim(Config.SQLPass) & ";")
            SqlConnacc.Open()
            AddLog("SQL", "Connected: " & Config.SQLIP)
            Log("SQL", "Connected: " & Config.SQLIP)
        Catch
            AddLog("SQL", "Unable to connect: " & Config.SQLIP)
            Log("SQL", "Unable to connect: " & Config.SQLIP)
        End Try
    End Sub

    ''' <summary>
    ''' Hashes the UTF-16 bytes of the text with MD5 and returns the 16-byte digest as 24 Base64
    ''' characters. Account creation, login and password change all hash through this one function,
    ''' so stored and presented hashes match only if it stays unchanged.
    ''' </summary>
    Function GenerateHash(ByVal SourceText As String) As String
        Dim Ue As New UnicodeEncoding()
        Dim ByteSourceText As Byte() = Ue.GetBytes(SourceText)
        Dim Md5 As New MD5CryptoServiceProvider
        Dim ByteHash As Byte() = Md5.ComputeHash(ByteSourceText)
        Return Convert.ToBase64String(ByteHash)
    End Function
End Module
