' Packs every present picture into one byte buffer with an ASCII header describing each, and
' unpacks them again. CreateFileFormat converts images to bytes, concatenates them into
' modVariables.File and writes the header into File2. LoadImages parses File2, refills the offset,
' length and position arrays, and cuts each picture out of File with MoveArray after IsRangeInFile
' checks the range. ImageCount is the highest slot index, so loops run 0 through ImageCount
' inclusive.
Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Imports System.Text
Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System
Imports System.Security.Permissions

Module modFileFormat

    ''' <summary>
    ''' Highest slot index, not a count; LoadImages resets it from the header.
    ''' </summary>
    Public ImageCount As Integer

    Public Sub CreateFileFormat()
        Dim tImage() As Byte
        Dim tImageFile As clsImages.ImageFiles
        Dim ImageConverter As ImageConverter = New ImageConverter
        Dim A As Integer
        Dim B As Integer
        Dim C As Integer
        Dim D As Integer
        Dim ImageTemp As Bitmap
        Dim Header As String

        ' convert the images to a bitmap and output to a file
        For A = 0 To ImageCount
            ' Empty slots get no bytes, offset or header line.
            If Not Images.Image(A) Is Nothing Then
                tImageFile = New clsImages.ImageFiles
                ImageTemp = New Bitmap(Images.Image(A))
                ' C totals the byte lengths so File can be sized before copying.
                tImage = ImageConverter.ConvertTo(ImageTemp, GetType(Byte()))
                ImageTemp.Dispose()
                tImageFile.File = tImage
                Images.ImageFile(A) = tImageFile
                C = C + tImage.Length
                Images.FileLength(A) = tImage.Length
            End If
        Next
        ' ReDim gives C + 1 bytes, so one spare byte follows the last picture; IsRangeInFile and
        ' MoveArray both check that index offset + length exists.
        ReDim File(C)

        ' consolidate the files
        For A = 0 To ImageCount
            B = 0
            If Not Images.Image(A) Is Nothing Then
                ' D runs on across pictures, so each offset is the sum of earlier lengths; lengths
                ' 100 and 50 give offsets 0 and 100.
                Images.FileOffset(A) = D
                For B = 0 To Images.ImageFile(A).File.Length - 1
                    File(D) = Images.ImageFile(A).File(B)
                    D = D + 1
                Next
            End If
        Next

        ' Header is the ImageCount line, then index|offset|length|x,y|height|width per present
        ' picture, each ending in vbCrLf.
        Header = ImageCount & vbCrLf
        For A = 0 To ImageCount
            If Not Images.Image(A) Is Nothing Then
                Header = Header & A & "|" & Images.FileOffset(A) & "|" & Images.FileLength(A) & "|" & Images.OffsetX(A) & "," & Images.OffsetY(A) & "|" & Images.Image(A).Height & "|" & Images.Image(A).Width & vbCrLf
            End If
        Next

        ' make the header
        If Header Is Nothing = False Then
            File2 = System.Text.Encoding.ASCII.GetBytes(Header)
        End If
    End Sub

    Public Sub LoadImages()
        Dim File As String
        Dim A As Integer
        Dim tImageFile As clsImages.ImageFiles
        Dim Header() As String
        Dim Point2() As String

        ' The local string File shadows modVariables.File, which holds the picture bytes.
        File = System.Text.Encoding.ASCII.GetString(File2)

        ImageCount = CInt(GetTok(File, 0, vbCrLf))

        ' entries can only come from the lines present in the header
        Dim LineCount As Integer = Split(File, vbCrLf).Length
        ' A header ending in vbCrLf splits into count line, entries and one empty piece; a header
        ' claiming 9 with three entries is cut to 3, and slot 3 reads the empty piece, which the
        ' length test drops.
        If ImageCount > LineCount - 2 Then
            ImageCount = LineCount - 2
        End If

        ReDim Images.ImageFile(ImageCount)
        ReDim Images.Image(ImageCount)
        ReDim Images.FileLength(ImageCount)
        ReDim Images.FileOffset(ImageCount)
        ReDim Images.OffsetX(ImageCount)
        ReDim Images.OffsetY(ImageCount)

        ReDim Header(ImageCount)
        ReDim Point2(ImageCount)

        For A = 0 To ImageCount
            ' Slot A takes header line A + 1 in line order; token 0, the stored index, is not
            ' read.
            Header(A) = GetTok(File, A + 1, vbCrLf)
            ' Past the last line GetTok returns "failure"; lines under five characters are too
            ' short to be entries.
            If Header(A).Length < 5 Or Header(A) = "failure" Then
                Header(A) = Nothing
            End If

            If Header(A) Is Nothing = False Then
                Images.FileOffset(A) = GetTok(Header(A), 1, "|")
                Images.FileLength(A) = GetTok(Header(A), 2, "|")

                Point2(A) = GetTok(Header(A), 3, "|")
                Images.OffsetX(A) = GetTok(Point2(A), 0, ",")
                Images.OffsetY(A) = GetTok(Point2(A), 1, ",")
            End If
        Next A

        For A = 0 To ImageCount

            ' Slots with no recorded length or an out-of-range span get no ImageFile, so MoveArray
            ' never throws here.
            If Not Images.FileLength(A) = Nothing AndAlso IsRangeInFile(Images.FileOffset(A), Images.FileLength(A)) Then
                tImageFile = New clsImages.ImageFiles
                tImageFile.File = MoveArray(modVariables.File, Images.FileOffset(A), Images.FileLength(A))
                Images.ImageFile(A) = tImageFile
            End If
        Next A

    End Sub

    Private Function IsRangeInFile(ByVal Position As Object, ByVal Length As Object) As Boolean
        If modVariables.File Is Nothing Then Return False
        Dim P As Long = CLng(Position)
        Dim L As Long = CLng(Length)
        ' Long arithmetic avoids Integer overflow; the bound matches MoveArray's check that index
        ' P + L exists.
        Return P >= 0 AndAlso L >= 0 AndAlso P + L <= modVariables.File.Length - 1
    End Function

    Public Function GetTok(ByVal Data As String, ByVal I As Integer, ByVal Delim As String) As String
        Dim Temp() As String
        Temp = Split(Data, Delim)
        If I < Temp.Length Then
            GetTok = Temp(I)
        Else
            GetTok = "failure"
        End If
    End Function

    Public Function MoveArray( _
    ByVal Array() As Byte, _
    ByVal Position As Integer, _
    ByVal Length As Integer) _
    As Byte()

        Dim I As Integer
        Dim j As Integer
        ' The sum is taken as Long so large header values cannot overflow.
        If Array Is Nothing OrElse Position < 0 OrElse Length < 0 OrElse CLng(Position) + CLng(Length) > Array.Length - 1 Then
            Throw New ArgumentOutOfRangeException("Length")
        End If
        ' Copies the picture's Length bytes, Position through Position + Length - 1; Position 100
        ' and Length 50 give 50 bytes.
        Dim Array2(Length - 1) As Byte
        For I = Position To Position + Length - 1
            Array2(j) = Array(I)
            j += 1
        Next

        Return Array2

    End Function
End Module
