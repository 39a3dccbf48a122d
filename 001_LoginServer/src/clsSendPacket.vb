''' <summary>
''' Builds and sends each login-server reply. Every method wraps a LoginMsg identifier in a header
''' through EDCode.MakeHeader, adds a body, frames the result with MakeOutPacket and writes it to
''' the connection at the given socket index. Failure replies carry their error code as the header's
''' first parameter. The body is empty except for the version challenge and the select-character
''' redirect.
''' </summary>
Public Class clsSendPacket
    Public Sub SendClientVersionRequest(ByVal Time As String, ByVal index As Integer)
        Dim ServerPacket As String
        ' The connection time goes out encoded as the body. The client is expected to echo it
        ' back, and CheckClientVersion compares that echo with State.ConnectionTime to set
        ' CanLogin.
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_CLIENT_VERSION_REQUEST, 0, 0, 0, 0), CStr(EDCode.EncodeString(Time)))
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendPassFail(ByVal index As Integer, ByVal ErrorCode As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_LOGIN_FAIL, ErrorCode, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendPassOk(ByVal Index As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_LOGIN_OK, 0, 0, 0, 0), "")
        Socket.SendData(ServerPacket, Index)
    End Sub

    Public Sub SendNewIDFail(ByVal Index As Integer, ByVal ErrorCode As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_NEWACCOUNT_FAIL, ErrorCode, 0, 0, 0), "")
        Socket.SendData(ServerPacket, Index)
    End Sub

    Public Sub SendNewIDOk(ByVal index As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_NEWACCOUNT_OK, 0, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendChangePassFail(ByVal index As Integer, ByVal ErrorCode As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_CHANGEPASSWORD_FAIL, ErrorCode, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendChangePassOk(ByVal index As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_CHANGEPASSWORD_OK, 0, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendGoSelChar(ByVal index As Integer, ByVal Certification As Integer)
        Dim ServerPacket As String
        ' The certification rides in the header. The encoded body names the select-character
        ' server as the configured IP, a slash, then the configured port.
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(LoginMsg.SM_GOSELCHAR, Certification, 0, 0, 0), CStr(EDCode.EncodeString(Config.SelChrIP & "/" & Config.SelChrPort)))
        Socket.SendData(ServerPacket, index)
    End Sub

End Class
