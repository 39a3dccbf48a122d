Option Strict On
Option Explicit On
''' <summary>
''' No explicit values: Level is 0 through Class_ 4, so reordering renumbers them.
''' </summary>
Public Enum NeedTypes
    [Level]
    [DC]
    [MC]
    [SC]
    [Class_]
    ' The same needs under the names the wear check uses.
    [DamageCore] = [DC]
    [MagicCore] = [MC]
    [TaoistCore] = [SC]
    [Job] = [Class_]
End Enum
