''' <summary>
''' Returns True when str holds any character that is not an ASCII letter or digit, and False
''' otherwise, including for an empty string.
''' </summary>
Module modExtraFunctions
    Private ASCIIString As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
    Public Function IsValidString(ByVal str As String) As Boolean
        For i As Integer = 0 To str.Length - 1
            If ASCIIString.IndexOf(str.Substring(i, 1)) < 0 Then
                Return True
            End If
        Next
        Return False
    End Function
    Function Rand(ByVal min As Integer, ByVal max As Integer) As Integer
        ' A new Random is created on each call, and the result is at least min and below max.
        Dim rnd As New Random()
        Return rnd.Next(min, max)
    End Function
End Module
