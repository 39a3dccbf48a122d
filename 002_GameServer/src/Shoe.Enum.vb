' Declares a single shoe kind, Normal, with the value 1.
Option Strict On
Option Explicit On
Public Enum Shoes
    [Normal] = 1
End Enum
