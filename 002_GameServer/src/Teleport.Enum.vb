' Declares four teleport kinds, numbered 1 to 4; none is 0.
Option Strict On
Option Explicit On
Public Enum Teleports
    [DungeonEscape] = 1
    [RandomTeleport] = 2
    [TownTeleport] = 3
    [HomeTeleport] = 4
End Enum
