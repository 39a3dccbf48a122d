' Declares twelve ring kinds, numbered 1 to 12 in order; none is 0.
Option Strict Off
Option Explicit On
Public Enum Rings
    [Normal] = 1
    [Clear] = 2
    [Tele] = 3
    [Paralysis] = 4
    [Revival] = 5
    [Muscle] = 6
    [Flame] = 7
    [Recovery] = 8
    [Protection] = 9
    [Recall] = 10
    [Spirit] = 11
    [Mystery] = 12
End Enum
