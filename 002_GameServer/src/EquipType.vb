''' <summary>
''' Floor is -1, outside the 0 to 14 slot range, so it never collides with a slot number.
''' </summary>
Public Enum EquipType
    Floor = -1
    Necklace = 0
    Candle = 1
    LeftRing = 2
    LeftBrace = 3
    Belt = 4
    RightBracelet = 5
    RightRing = 6
    Amulet = 7
    Stone = 8
    Boots = 9
    Poison = 10
    Clothing = 11
    Weapon = 12
    Helmet = 13
    Bag = 14
    ' The same slots under the names the wear checks and looks use: the armour slot is
    ' Clothing, whose OnLooks is the body look.
    FemaleArmour = Clothing
    Shield = Clothing
    LeftBracelet = LeftBrace
    RearBracelet = RightBracelet
    RearRing = RightRing
End Enum
