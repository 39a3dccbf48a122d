' Holds shared state: the Images collection, picture buffer File and header bytes File2.
Option Strict Off
Option Explicit On

Module modVariables

    Public Split1(3) As Byte
    Public Images As New clsImages
    Public File() As Byte
    Public File2() As Byte
    Public tImage() As Byte

    Public CurrentFile As String
    Public CurrentIndex As Integer

End Module
