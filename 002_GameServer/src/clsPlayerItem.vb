''' <summary>
''' One item a player owns or that lies on the floor: a row of TBL_PlayerItems. ItemIndex is its
''' template's key in ItemStatList; Type is the equipment slot, Bag in the bag or Floor on a map
''' at X, Y; the Plus fields are this item's own bonuses over the template.
''' </summary>
Public Class clsPlayerItem
    Public ItemID As Long
    Public ItemIndex As Integer
    Public X As Integer
    Public Y As Integer
    Public Dura As Integer
    Public MaxDura As Integer
    Public Type As EquipType
    Public Character As String
    Public NamePrefix As String

    Public PlusAC As Short
    Public PlusAMC As Short
    Public PlusDC As Short
    Public PlusMC As Short
    Public PlusSC As Short
    Public PlusHoly As Short
    Public PlusInten As Short
    Public PlusLuck As Short
    Public PlusAccuracy As Short
    Public PlusAgility As Short
    Public PlusHPRecov As Short
    Public PlusMPRecov As Short
    Public PlusPoisonRecov As Short
    Public PlusPoisonEvasion As Short
    Public PlusMagicEvasion As Short
    Public PlusASpeed As Short
    Public PlusHPLeech As Short
    Public PlusMPLeech As Short
    Public PlusBWeight As Short
    Public PlusHWeight As Short
    Public PlusMaxHP As Short
    Public PlusMaxMP As Short
End Class
