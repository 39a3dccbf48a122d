' Declares the poison kinds by number, with no member for 3.
Option Strict Off
Option Explicit On
Public Enum Poisons
    [Health] = 1
    [Defense] = 2
    [Agility] = 4
    [Accuracy] = 5
End Enum
