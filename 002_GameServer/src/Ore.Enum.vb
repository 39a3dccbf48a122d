' Declares a single ore kind, Normal, with the value 1.
Option Strict On
Option Explicit On
Public Enum Ores
    [Normal] = 1
End Enum
