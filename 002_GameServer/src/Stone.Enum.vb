' Declares a single stone kind, Normal, with the value 1.
Option Strict On
Option Explicit On
Public Enum Stones
    [Normal] = 1
End Enum
