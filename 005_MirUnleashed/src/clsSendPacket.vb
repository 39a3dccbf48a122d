''' <summary>
''' Builds and sends each client request. Every Send method picks a fixed header ident and may place
''' numbers in nRecog, wParam, wTag and wSeries. Text fields are joined with a separator into a
''' body, encoded with EncodeString, wrapped by MakeOutPacket and passed to Socket.SendData. The
''' Packet field is overwritten by each call and holds only the latest packet. Move and attack send
''' a packet only when UseServerWalk is False, while the local ProcessPlayerAction runs in both
''' cases.
''' </summary>
Public Class clsSendPacket

    Dim Packet As String

    Public Sub SendClientVersion(ByVal ClientVersion As String)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(110), EncodeString(ClientVersion))
        Socket.SendData(Packet)
    End Sub

    ''' <summary>
    ''' The body is "id/password". The fields are split by position, so a '/' inside either one
    ''' would move the later fields.
    ''' </summary>
    Public Sub SendLogin(ByVal LoginID As String, ByVal Password As String)
        Packet = LoginID & "/" & Password

        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(102), EDCode.EncodeString(Packet))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendCreateAccount(ByVal LoginID As String, ByVal Password As String, ByVal UserName As String, _
    ByVal SecretNumber As String, ByVal Question1 As String, ByVal Answer1 As String, ByVal Email As String, ByVal Birthday As String)
        ' The order on the wire differs from the parameter order: Email comes before SecretNumber.
        Packet = LoginID & "/" & Password & "/" & UserName & "/" & Email & "/" & SecretNumber & "/" & Question1 & "/" & Answer1 & "/" & Birthday

        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(105), EDCode.EncodeString(Packet))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendChangePassword(ByVal LoginID As String, ByVal OldPassword As String, ByVal NewPassword As String)
        ' This request separates its fields with a tab, not '/'.
        Packet = LoginID & ChrW(9) & OldPassword & ChrW(9) & NewPassword

        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(108), EDCode.EncodeString(Packet))
        Socket.SendData(Packet)

    End Sub

    Public Sub SendSelectServer(ByVal ServerName As String)
        Packet = ServerName
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(112), EDCode.EncodeString(Packet))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendQueryChar(ByVal Username As String, ByVal Password As String, ByVal Cert As Integer)
        ' The fields are separated by Chr(3), and Cert is appended as decimal text.
        Packet = Username & ChrW(3) & Password & ChrW(3) & Cert

        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(115), EDCode.EncodeString(Packet))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendCreateChar(ByVal LoginID As String, ByVal Name As String, ByVal Hair As Integer, ByVal Class1 As Integer, ByVal Gender As Integer)
        Packet = LoginID & "/" & Name & "/" & Hair & "/" & Class1 & "/" & Gender

        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(118), EDCode.EncodeString(Packet))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendDeleteChar(ByVal CharacterName As String)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(121), EDCode.EncodeString(CharacterName))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendStartPlay()
        Packet = EDCode.MakeHeader(124)
        ' The character details come from the shared Actor, which must already hold Username, Name
        ' and Certification.
        Packet = EDCode.MakeOutPacket(Packet, EDCode.EncodeString(Actor.Username & "/" & Actor.Name & "/" & Actor.Certification))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendRequestNotice()
        Packet = EDCode.MakeHeader(127)
        ' Like SendStartPlay, but Version and the account password are appended as well.
        Packet = EDCode.MakeOutPacket(Packet, EDCode.EncodeString(Actor.Username & "/" & Actor.Name & "/" & Actor.Certification & "/" & Version & "/" & Actor.Password))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendGoGame()
        ' There is no body, so the packet is the encoded header followed by "^j^" and an empty
        ' body.
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(130))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendMove(ByVal Direction As Byte, ByVal Steps As Byte, ByVal CordX As Short, ByVal CordY As Short)
        If UseServerWalk = False Then
            ' The target cell goes in nRecog (X) and wParam (Y), the direction in wTag and the
            ' step count in wSeries. The local move goes to the cell that InfrontX and InfrontY
            ' compute from Steps and Direction.
            Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(wIdent:=135, nRecog:=CordX, wParam:=CordY, wTag:=Direction, wSeries:=Steps))
            Socket.SendData(Packet)
            ProcessPlayerAction(PlayerActionType.Move, Actor.PlayerID, Direction, Steps, InfrontX(Steps, Direction), InfrontY(Steps, Direction), True)
        Else
            ProcessPlayerAction(PlayerActionType.Move, Actor.PlayerID, Direction, Steps, InfrontX(Steps, Direction), InfrontY(Steps, Direction), True)
        End If
    End Sub

    Public Sub SendAttack(ByVal Direction As Byte)
        If UseServerWalk = False Then
            ' The current Actor position and the facing direction are sent; wSeries stays 0.
            Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(wIdent:=156, nRecog:=Actor.X, wParam:=Actor.Y, wTag:=Direction))
            Socket.SendData(Packet)
            ProcessPlayerAction(PlayerActionType.Attack, Actor.PlayerID, Direction, 0, Actor.X, Actor.Y, True)
        Else
            ProcessPlayerAction(PlayerActionType.Attack, Actor.PlayerID, Direction, 0, Actor.X, Actor.Y, True)
        End If
    End Sub

    Public Sub SendTurn(ByVal X As Short, ByVal Y As Short, ByVal Dir As Byte)
        ' The arguments are positional: X goes to nRecog, Y to wParam and Dir to wTag.
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(143, X, Y, Dir))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendCast(ByVal FNumber As Byte)
        ' InputDirection runs first, and TempPlayerDirection is then read for both the local cast
        ' and the packet. The local action is applied before the packet is sent, and FNumber is
        ' not placed in the packet.
        InputDirection()
        ProcessPlayerAction(PlayerActionType.Cast, Actor.PlayerID, TempPlayerDirection, 0, Actor.X, Actor.Y, True)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(wIdent:=166, nRecog:=Actor.X, wParam:=Actor.Y, wTag:=TempPlayerDirection))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendChat(ByVal Message As String)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(144), EncodeString(Message))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendClickNpc(ByVal NpcId As Short)
        ' The NPC id travels in nRecog.
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(154, NpcId))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendPutOnItem(ByVal ItemId As Long, ByVal Slot As Byte)
        ' The item id goes in nRecog and the equipment slot in wParam.
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(wIdent:=174, nRecog:=ItemId, wParam:=Slot))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendTakeOffItem(ByVal ItemID As Long)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(wIdent:=175, nRecog:=ItemID))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendPickupItem(ByVal ItemID As Long)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(184, nRecog:=ItemID))
        Socket.SendData(Packet)
    End Sub

    Public Sub SendDropItem(ByVal ItemID As Long)
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(182, nRecog:=ItemID))
        Socket.SendData(Packet)
    End Sub

End Class
