''' <summary>
''' Holds parallel arrays of images, raw file bytes, offsets and lengths that share one index, and
''' finds the lowest empty index by scanning upward from 0 to ImageCount.
''' </summary>
Public Class clsImages
    Class ImageFiles
        Public File() As Byte
    End Class

    Public Image(0) As Image
    Public ImageFile(0) As ImageFiles
    Public OffsetX(0) As Integer
    Public OffsetY(0) As Integer
    Public FileOffset(0) As Integer
    Public FileLength(0) As Integer

    Public Function GetFreeSlot() As Integer
        On Error Resume Next

        Dim i As Integer

        For i = 0 To ImageCount
            If Image(i) Is Nothing Then
                GetFreeSlot = i
                Exit Function
            End If
        Next
    End Function

    Public Function GetFreeFile() As Integer
        Dim i As Integer

        ' This checks ImageFile rather than Image, unlike GetFreeSlot, so the free file index can
        ' differ from the free image index.
        For i = 0 To ImageCount
            If ImageFile(i) Is Nothing Then
                GetFreeFile = i
                Exit Function
            End If
        Next
    End Function
End Class
