''' <summary>
''' Holds an item's stats as public, mutable fields with no methods or checks, so nothing keeps a
''' value such as DC or Durability within its paired Max field; callers must keep those pairs
''' consistent.
''' </summary>
Public Class clsItem
    Public Name As String

    Public Look As Integer
    Public Type1 As Short

    Public Level As Short
    Public DC, MaxDC As Short
    Public MC, MaxMC As Short
    Public SC, MaxSC As Short
    Public AC, MaxAC As Short
    Public MAC, MaxMAC As Short

    Public Luck, Accuracy As Short

    Public Holy As Short
    Public MPRegen As Short
    Public HPRegen As Short
    Public NeededMC As Short
    Public NeededDC As Short
    Public NeededSC As Short

    Public NeededClass As Short
    Public Weight As Short

    Public HP As Short
    Public MP As Short

    Public Durability As Short
    Public DurabilityMax As Short

End Class
