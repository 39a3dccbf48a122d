Option Explicit On
''' <summary>
''' The game server's replies: each method builds a header plus an encoded body with the ident and
''' field layout that the client's ProcessPacket2 reads for it, and sends it to the client at Index.
''' </summary>
Public Class clsSendPacket
    Private Packet As String

    Private Sub Send(ByVal Index As Integer, ByVal Ident As Short, ByVal nRecog As Long, ByVal wParam As Integer, ByVal wTag As Integer, ByVal wSeries As Integer, Optional ByVal Body As String = "")
        Packet = EDCode.MakeOutPacket(EDCode.MakeHeader(Ident, nRecog, wParam, wTag, wSeries), CStr(EDCode.EncodeString(Body)))
        Socket.SendData(Packet, Index)
    End Sub

    Public Sub SendNotice(ByVal Notice As String, ByVal Index As Integer)
        Send(Index, 125, 0, 0, 0, 0, Notice)
    End Sub

    Public Sub SendNoticeFail(ByVal Index As Integer)
        Send(Index, 126, 0, 0, 0, 0)
    End Sub

    Public Sub SendGoGame(ByVal Index As Integer, ByVal AllowGroup As Byte, ByVal AllowGroupRecall As Byte, ByVal AttackMode As Integer, ByVal Dir As Byte)
        Send(Index, 128, 0, AllowGroup, AllowGroupRecall, AttackMode, CStr(Dir))
    End Sub

    ''' <summary>
    ''' The player's own id, cell and map light; body Filename/MapName.
    ''' </summary>
    Public Sub SendNewMap(ByVal Index As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal LightMode As Integer, ByVal MapFilename As String, ByVal MapName As String)
        Send(Index, 131, Index, X, Y, LightMode, MapFilename & "/" & MapName)
    End Sub

    Public Sub SendTeleport(ByVal Index As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal LightMode As Integer, ByVal MapFilename As String, ByVal MapName As String)
        Send(Index, 185, Index, X, Y, LightMode, MapFilename & "/" & MapName)
    End Sub

    Public Sub SendCharStatus(ByVal Index As Integer, ByVal Light As Integer, ByVal Reved As Boolean, ByVal Name As String, ByVal NameColour As Integer, ByVal IsDead As Boolean, ByVal Gender As Integer)
        Send(Index, 132, Index, Light, ToByte(Reved), ToByte(IsDead), Name & "/" & NameColour & "/" & Gender)
    End Sub

    ''' <summary>
    ''' Gold and class in the header; the 32 stats of GetPlayerStats in the body.
    ''' </summary>
    Public Sub SendPlayerStats(ByVal Index As Integer, ByVal Gold As Long, ByVal Job As Integer, ByVal Stats As String)
        Send(Index, 133, 0, Gold, Job, 0, Stats)
    End Sub

    ''' <summary>
    ''' nRecog is the speaker's id (-1 for none), wParam the chat colour.
    ''' </summary>
    Public Sub SendChatMessage(ByVal SpeakerId As Integer, ByVal Colour As Integer, ByVal Message As String, ByVal Index As Integer)
        Send(Index, 134, SpeakerId, Colour, 0, 0, Message)
    End Sub

    ''' <summary>
    ''' Race is 1 player, 2 NPC, 3 monster; the body is that race's buffer.
    ''' </summary>
    Public Sub SendAppears(ByVal Index As Integer, ByVal ObjectId As Long, ByVal Race As Integer, ByVal Buffer As String)
        Send(Index, 146, ObjectId, Race, 0, 0, Buffer)
    End Sub

    Public Sub SendDisappear(ByVal Index As Integer, ByVal ObjectId As Long, ByVal Race As Integer)
        Send(Index, 145, ObjectId, Race, 0, 0)
    End Sub

    ''' <summary>
    ''' Body X/Y/Race; wTag the direction, wSeries the steps.
    ''' </summary>
    Public Sub SendMove(ByVal Index As Integer, ByVal ObjectId As Long, ByVal Race As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Dir As Integer, ByVal Steps As Integer)
        Send(Index, 147, ObjectId, 0, Dir, Steps, X & "/" & Y & "/" & Race)
    End Sub

    ''' <summary>
    ''' The cell and direction the player stays at, as the turn refusal gives them.
    ''' </summary>
    Public Sub SendMoveFail(ByVal Index As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Dir As Integer)
        Send(Index, 148, X, Y, Dir, 0)
    End Sub

    Public Sub SendTurn(ByVal Index As Integer, ByVal ObjectId As Long, ByVal Race As Integer, ByVal Dir As Integer)
        Send(Index, 141, ObjectId, Race, Dir, 0)
    End Sub

    Public Sub SendTurnFail(ByVal Index As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Dir As Integer)
        Send(Index, 142, X, Y, Dir, 0)
    End Sub

    Public Sub SendHit(ByVal Index As Integer, ByVal ObjectId As Long, ByVal Race As Integer, ByVal Dir As Integer)
        Send(Index, 161, ObjectId, Race, Dir, 0)
    End Sub

    Public Sub SendHitFail(ByVal Index As Integer)
        Send(Index, 159, 0, 0, 0, 0)
    End Sub

    Public Sub SendHitOk(ByVal Index As Integer)
        Send(Index, 160, 0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' nRecog the race of the one struck; the body its small buffer.
    ''' </summary>
    Public Sub SendStruck(ByVal Index As Integer, ByVal Race As Integer, ByVal Buffer As String)
        Send(Index, 162, Race, 0, 0, 0, Buffer)
    End Sub

    Public Sub SendDied(ByVal Index As Integer, ByVal ObjectId As Long, ByVal Race As Integer)
        Send(Index, 138, ObjectId, Race, 0, 0)
    End Sub

    ''' <summary>
    ''' The experience now, and the amount gained (-1 when none is to be shown).
    ''' </summary>
    Public Sub SendExpAdd(ByVal Index As Integer, ByVal Exp As Long, ByVal Amount As Long)
        Send(Index, 150, Exp, Amount, 0, 0)
    End Sub

    Public Sub SendLevelUp(ByVal Index As Integer, ByVal ObjectId As Long, ByVal Level As Integer, ByVal Race As Integer, ByVal Exp As Long, ByVal MaxExp As Long)
        Send(Index, 149, ObjectId, Level, Race, 0, Exp & "/" & MaxExp)
    End Sub

    Public Sub SendNpcData(ByVal Index As Integer, ByVal NpcId As Long, ByVal Text As String)
        Send(Index, 152, NpcId, 0, 0, 0, Text)
    End Sub

    Public Sub SendNpcCloseDlg(ByVal Index As Integer, ByVal NpcId As Long)
        Send(Index, 153, NpcId, 0, 0, 0)
    End Sub

    Public Sub SendPickupItem(ByVal Index As Integer, ByVal ItemBuffer As String, ByVal FromFloor As Integer)
        Send(Index, 167, 0, FromFloor, 0, 0, ItemBuffer)
    End Sub

    Public Sub SendBagItems(ByVal Player As clsPlayer)
        For Each Item As clsPlayerItem In Player.BagItems
            If Item IsNot Nothing Then Send(Player.StateId, 172, 0, 0, 0, 0, GetItemBuffer(Item))
        Next
    End Sub

    ''' <summary>
    ''' One packet per worn item, its slot in nRecog.
    ''' </summary>
    Public Sub SendEquipment(ByVal Player As clsPlayer)
        For Slot As Integer = 0 To Player.Equipment.Length - 1
            If Player.Equipment(Slot) IsNot Nothing Then Send(Player.StateId, 173, Slot, 0, 0, 0, GetItemBuffer(Player.Equipment(Slot)))
        Next
    End Sub

    Public Sub SendDeleteItem(ByVal Index As Integer, ByVal ItemID As Long)
        Send(Index, 171, ItemID, 0, 0, 0)
    End Sub

    Public Sub SendWearItemOK(ByVal Index As Integer, ByVal ItemID As Long)
        Send(Index, 169, ItemID, 0, 0, 0)
    End Sub

    Public Sub SendWearItemFail(ByVal Index As Integer, ByVal ErrorCode As Integer)
        Send(Index, 176, ErrorCode, 0, 0, 0)
    End Sub

    Public Sub SendTakeOffItemOK(ByVal Index As Integer, ByVal ItemID As Long)
        Send(Index, 170, ItemID, 0, 0, 0)
    End Sub

    Public Sub SendTakeOffItemFail(ByVal Index As Integer, ByVal ErrorCode As Integer)
        Send(Index, 177, ErrorCode, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Body weapon look/body look/hair/reved of the player PlayerId.
    ''' </summary>
    Public Sub SendPlayerLookChanged(ByVal Index As Integer, ByVal PlayerId As Long, ByVal Looks As String)
        Send(Index, 178, PlayerId, 0, 0, 0, Looks)
    End Sub

    Public Sub SendPlayerStatsChanged(ByVal Index As Integer, ByVal Buffer As String)
        Send(Index, 179, 0, 0, 0, 0, Buffer)
    End Sub

    ''' <summary>
    ''' An item on the floor at X, Y: its id, cell and look; body its name.
    ''' </summary>
    Public Sub SendItemDropped(ByVal Index As Integer, ByVal ItemID As Long, ByVal X As Integer, ByVal Y As Integer, ByVal Looks As Integer, ByVal Name As String)
        Send(Index, 180, ItemID, X, Y, Looks, Name)
    End Sub

    Public Sub SendRemoveDropItem(ByVal Index As Integer, ByVal ItemID As Long)
        Send(Index, 183, ItemID, 0, 0, 0)
    End Sub

    Public Sub SendUseItemOK(ByVal Index As Integer)
        Send(Index, 187, 0, 0, 0, 0)
    End Sub

    Public Sub SendUseItemFail(ByVal Index As Integer)
        Send(Index, 188, 0, 0, 0, 0)
    End Sub

End Class
