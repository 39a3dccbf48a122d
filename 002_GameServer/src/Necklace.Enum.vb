' Declares the necklace kinds, numbered 1 to 5; none is 0.
Option Strict Off
Option Explicit On
Public Enum Necklaces
    [Normal] = 1
    [Recall] = 2
    [Spirit] = 3
    [Probe] = 4
    [Skill] = 5
End Enum
