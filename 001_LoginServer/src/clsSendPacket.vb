Public Class clsSendPacket
    Public Sub SendClientVersionRequest(ByVal Time As String, ByVal index As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(109, 0, 0, 0, 0), CStr(EDCode.EncodeString(Time)))
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendPassFail(ByVal index As Integer, ByVal ErrorCode As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(100, ErrorCode, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendPassOk(ByVal Index As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(101, 0, 0, 0, 0), "")
        Socket.SendData(ServerPacket, Index)
    End Sub

    Public Sub SendNewIDFail(ByVal Index As Integer, ByVal ErrorCode As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(103, ErrorCode, 0, 0, 0), "")
        Socket.SendData(ServerPacket, Index)
    End Sub

    Public Sub SendNewIDOk(ByVal index As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(104, 0, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendChangePassFail(ByVal index As Integer, ByVal ErrorCode As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(106, ErrorCode, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendChangePassOk(ByVal index As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(107, 0, 0, 0, 0), "")
        Socket.SendData(ServerPacket, index)
    End Sub

    Public Sub SendGoSelChar(ByVal index As Integer, ByVal Certification As Integer)
        Dim ServerPacket As String
        ServerPacket = EDCode.MakeOutPacket(EDCode.MakeHeader(111, Certification, 0, 0, 0), CStr(EDCode.EncodeString(Config.SelChrIP & "/" & Config.SelChrPort)))
        Socket.SendData(ServerPacket, index)
    End Sub

End Class
