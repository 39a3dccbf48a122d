' Declares four weapon kinds, from Normal at 1 to BindAndBreak at 4.
Option Strict On
Option Explicit On
Public Enum Weapons
    Normal = 1
    BindToHand = 2
    BreakOnDeath = 3
    BindAndBreak = 4
End Enum
