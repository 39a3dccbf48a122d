''' <summary>
''' Subtype numbers for items within a kind, with each family starting at 1. The numbers repeat
''' across families, so a value only has meaning together with its item kind.
''' </summary>
Public Enum Books
    Warrior = 1
    Wizard = 2
    Taoist = 3
End Enum
Public Enum Bundles
    HPSmall = 1
    MPSmall = 2
    HPMedium = 3
    MPMedium = 4
    HPLarge = 5
    MPLarge = 6
    Escape = 7
    Random = 8
    Town = 9
    Home = 10
    Amulet = 11
    RedPoison = 12
    GreenPoison = 13
End Enum
Public Enum Ingredients
    Normal = 1
End Enum
Public Enum Armours
    Male = 1
    Female = 2
End Enum
Public Enum Helmets
    Normal = 1
    Recall = 2
    Spirit = 3
    Mystery = 4
End Enum
Public Enum Amulets
    Normal = 1
End Enum
Public Enum Bracelets
    Normal = 1
    Recall = 2
    Spirit = 3
    Mystery = 4
End Enum
Public Enum Candles
    Normal = 1
End Enum
Public Enum Meats
    Normal = 1
End Enum
Public Enum Belts
    Normal = 1
End Enum

''' <summary>
''' An item's Type2 within its ItemType: the armours as in Armours, the USEABLE kinds, then the
''' USEABLE2 kinds.
''' </summary>
Public Enum SubItemType
    ''' <summary>
    ''' MaleArmour and FemaleArmour are tied to Armours so both enums keep the same numbers. As a
    ''' result, MaleArmour equals Potion (1) and FemaleArmour equals Book (2).
    ''' </summary>
    MaleArmour = Armours.Male
    FemaleArmour = Armours.Female
    Potion = 1
    Book = 2
    Gem = 3
    Food = 4
    RevivalPills = 5
    Scrolls = 6
    ''' <summary>
    ''' Numbering restarts at 1 for the USEABLE2 kinds, so ReturnScroll shares its value with Potion
    ''' and MaleArmour.
    ''' </summary>
    ReturnScroll = 1
    HealthPotion = 2
    TeleportScroll = 3
    MagicTeleportScroll = 4
End Enum
