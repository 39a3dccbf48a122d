''' <summary>
''' Plain holder for one player magic entry's Magid, Level, Key and CurTrain values.
''' </summary>
Public Class clsPlayerMagic
    Public Magid As Byte
    Public Level As Byte
    Public Key As Byte
    Public CurTrain As Short
End Class
