''' <summary>
''' Kinds of item, numbered from zero in declared order: None is 0, Gold 1, USEABLE2 23.
''' </summary>
Public Enum ItemType
    None
    Gold
    Potion
    Teleport
    Book
    Weapon
    Armour
    Helmet
    Necklace
    Ring
    Bracelet
    Poison
    Amulet
    Candle
    Bundle
    Meat
    Ingredient
    Ore
    Belt
    Shoes
    Stone
    SetItem
    USEABLE
    USEABLE2
End Enum
