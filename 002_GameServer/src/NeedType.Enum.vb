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
End Enum
