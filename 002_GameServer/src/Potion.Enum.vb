' Declares six potion kinds, numbered 1 to 6 in declaration order.
Option Strict On
Option Explicit On
Public Enum Potions
    [Normal] = 1
    [Instant] = 2
    [Stats] = 3
    [Repair] = 4
    [SpecialRepair] = 5
    [Luck] = 6
End Enum
