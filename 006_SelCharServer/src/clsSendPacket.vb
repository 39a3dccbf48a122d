' Builds reply packets and sends them to client connection Index: each method chooses an opcode,
' fills the header's four numeric fields through EDCode.MakeHeader, adds an encoded body or an
' empty one with EDCode.MakeOutPacket, then passes the result to Socket.SendData.
Option Explicit On
Public Class clsSendPacket
    ''' <summary>
    ''' Every Send method overwrites this before sending, so it holds only the last packet built and
    ''' carries nothing between calls.
    ''' </summary>
    Private Packet As String
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub SendQueryChar(ByVal Index As Integer, ByVal CharLists() As String)
        ' The first list entry goes through CLng into the header's first numeric field and the
        ' second is encoded as the body, so CharLists needs at least two entries.
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H72, CLng(CharLists(0)), 0, 0, 0), CStr(EDCode.EncodeString(CharLists(1))))
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendQueryFail(ByVal Index As Integer)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H71, 0, 0, 0, 0), "")
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendStartPlay(ByVal Index As Integer)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H7A, 0, 0, 0, 0), CStr(EDCode.EncodeString(Config.GameIP & "/" & CStr(Config.GamePort))))
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendStartFail(ByVal Index As Integer)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H7B, 0, 0, 0, 0), "")
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendNewCharFail(ByVal Index As Integer, ByVal berror As Byte)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H75, berror, 0, 0, 0), "")
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendNewChar(ByVal Index As Integer)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H74, 0, 0, 0, 0), "")
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendDelCharSuccess(ByVal Index As Integer)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H77, 0, 0, 0, 0), "")
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendDelCharFail(ByVal Index As Integer, Optional ByVal ErrNum As Integer = 0)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(&H78, ErrNum, 0, 0, 0), "")
        Socket.SendData(Packet, Index)
    End Sub

End Class
