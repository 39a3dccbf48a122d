''' <summary>
''' Runs the main window of an image library editor. The user creates or opens a library (a .gil
''' file paired with a .gix file of the same base name in the same folder), steps through its
''' numbered slots, imports and exports pictures, sets an X and Y offset per slot, and saves. Each
''' slot lives in the parallel arrays of Images; whenever ImageCount, the highest slot index, goes
''' up, ReDim Preserve grows all six arrays together, and CurrentIndex marks the slot shown in
''' picMain. Opening reads both files into the byte buffers File and File2 before LoadImages runs
''' and the stored bytes are decoded to bitmaps; saving calls CreateFileFormat and then writes File
''' and File2 out. Most handlers return at once, some with a message, while CurrentFile is empty, so
''' a library must be created or opened first.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Puts a decoded copy of the picture at FileName into slot Index, with its two offsets,
    ''' replacing whatever the slot held. The slot must already exist in the arrays, or the
    ''' assignment throws IndexOutOfRangeException; callers that append grow the arrays before
    ''' calling. Only Image, OffsetX and OffsetY are set here; the slot's ImageFile entry is left as
    ''' it was.
    ''' </summary>
    Public Sub AddImage(ByVal FileName As String, ByVal Index As Integer, ByVal OffsetX As Integer, ByVal OffsetY As Integer)
        ' The file is opened read-only and closed only after the copy below exists.
        Dim Src As New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
        Dim ImageBytes() As Byte
        ReDim ImageBytes(Src.Length)
        ' A Bitmap read from a stream needs that stream open, so the stored image is a copy that
        ' outlives Src.
        Dim Img As New Bitmap(New Bitmap(Src))
        Images.Image(Index) = Img
        Images.OffsetX(Index) = OffsetX
        Images.OffsetY(Index) = OffsetY
        Src.Close()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Asks for a folder, then for a name, and creates an empty library file named after it with
    ''' the .gil extension. For a folder D and the name Tiles, CurrentFile becomes D\Tiles.gil.
    ''' Cancelling either prompt returns before any state is touched; after both answers the slots
    ''' are emptied, the store is replaced and the view is reset to slot 0.
    ''' </summary>
    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        Dim NewLib As IO.FileStream
        dlgNew.ShowDialog()
        ' The dialog result is not tested; an empty SelectedPath is what ends the procedure when
        ' no folder was chosen.
        If dlgNew.SelectedPath = "" Then Exit Sub
        Dim FileName As String = InputBox("Please enter the name for your new image library.", "Building New Image Library")
        If FileName = "" Then Exit Sub

        CurrentFile = dlgNew.SelectedPath & "\" & FileName & ".gil"
        Dim Index As Integer  'Reset Current Environment.
        ' Each slot's image and file entry is cleared before the store itself is replaced with a
        ' fresh clsImages.
        For Index = 0 To ImageCount
            If Images.Image IsNot Nothing Then
                Images.Image(Index) = Nothing
                Images.ImageFile(Index) = Nothing
            End If
        Next
        ' Elsewhere the slot arrays are resized to upper bound ImageCount, so ImageCount is the
        ' last slot index and not a count; zero means slot 0 alone.
        ImageCount = 0
        Images = New clsImages
        Me.picMain.Image = Nothing
        Me.Text = "[ Image Viewer: " & FileName & ".gil ]"
        ' FileMode.Create makes an empty file, truncating any existing file of that name, so that
        ' the later Save, which opens with FileMode.Open, finds the file present.
        NewLib = New IO.FileStream(CurrentFile, IO.FileMode.Create)
        NewLib.Close()
        CurrentIndex = 0
        ' The label reads "current of upper bound"; in a fresh library this shows the index 0 and
        ' whatever upper bound the new store's Image array has.
        lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
    End Sub

    ''' <summary>
    ''' Loads a picture file into the current slot when Overwrite is checked, else into the slot
    ''' that Images.GetFreeSlot returns. Both offset prompts repeat until the answer is numeric, and
    ''' an empty answer, which includes Cancel, abandons the import with nothing stored.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        If CurrentFile = "" Then MsgBox("Please open an image library or create a new one.", MsgBoxStyle.Information) : Exit Sub
        If dlgImport.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim ImageImport As IO.FileStream
        Dim OX As String
        ' IsNumeric accepts decimals, so "3.7" passes and CInt later rounds it to 4; CInt rounds
        ' halves to even, so "2.5" becomes 2 and "3.5" becomes 4.
        Do
            OX = InputBox("Please enter the X offset.", "Offset X")
            If OX = "" Then Exit Sub
            If IsNumeric(OX) Then
                Exit Do
            Else
                MsgBox("Please enter a number and not letters.", MsgBoxStyle.Information, "Error")
            End If
        Loop
        Dim OY As String
        Do
            OY = InputBox("Please enter the Y offset.", "Offset Y")
            If OY = "" Then Exit Sub
            If IsNumeric(OY) Then
                Exit Do
            Else
                MsgBox("Please enter a number and not letters.", MsgBoxStyle.Information, "Error")
            End If
        Loop
        ImageImport = New IO.FileStream(dlgImport.FileName, IO.FileMode.Open)
        ' The preview is decoded from its own stream, separate from the copy AddImage stores, so
        ' the file is read twice; the outer Bitmap copy lets this stream be closed.
        picMain.Image = New Bitmap(New Bitmap(ImageImport))
        ImageImport.Close()
        If chkOverwrite.Checked = True Then
            AddImage(dlgImport.FileName, CurrentIndex, CInt(OX), CInt(OY))
        Else
            ' CurrentIndex is not moved to the slot GetFreeSlot chose, so the offset labels below
            ' show the current slot's values, which match the imported image only when both slots
            ' are the same.
            AddImage(dlgImport.FileName, Images.GetFreeSlot, CInt(OX), CInt(OY))
        End If

        lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
        lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
        lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)
    End Sub

    ''' <summary>
    ''' Saves a copy of the image in the current slot to the chosen file. Nothing happens if the slot
    ''' is empty.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        If CurrentFile = "" Then MsgBox("There is no current image library open.", MsgBoxStyle.Exclamation) : Exit Sub
        ' Checked before the dialog opens, so an empty slot never shows the save dialog.
        If Images.Image(CurrentIndex) Is Nothing Then Exit Sub
        If dlgExport.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' Saving a new Bitmap built from the stored image leaves the slot's own Bitmap untouched.
        Dim OutImage As New Bitmap(Images.Image(CurrentIndex))
        OutImage.Save(dlgExport.FileName)
    End Sub

    ''' <summary>
    ''' On the last slot (CurrentIndex equal to ImageCount) it offers to append a new slot filled
    ''' from a file; on any other slot it steps forward one place. For example with ImageCount 2 and
    ''' CurrentIndex 2, answering Yes makes both 3, grows every array to upper bound 3, and stores
    ''' the chosen picture in slot 3.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        If CurrentFile = "" Then Exit Sub
        ' Response keeps its default of zero when no question is asked, which equals neither Yes
        ' nor No, so the stepping branch further down runs for every slot but the last.
        Dim Response As MsgBoxResult
        If CurrentIndex = ImageCount Then
            Response = MsgBox("Insert new image?", MsgBoxStyle.YesNo)
            If Response = MsgBoxResult.No Then
                ' The view stays on the last slot, even in a library with no image yet.
                Exit Sub
            ElseIf Response = MsgBoxResult.Yes Then
                If dlgImport.ShowDialog() <> DialogResult.OK Then Exit Sub
                ' ImageCount and CurrentIndex go up before the offset prompts, so an empty offset
                ' answer exits with the arrays already grown and CurrentIndex on the new, empty
                ' slot.
                ImageCount += 1
                CurrentIndex += 1
                ' All six parallel arrays are resized in one statement so that every slot index
                ' stays valid in each of them; Preserve keeps the existing entries.
                ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                Dim OX As String
                Do
                    OX = InputBox("Please enter the X offset.", "Offset X")
                    If OX = "" Then Exit Sub
                    If IsNumeric(OX) Then
                        Exit Do
                    Else
                        MsgBox("Please enter a number and not letters.", MsgBoxStyle.Information, "Error")
                    End If
                Loop
                Dim OY As String
                Do
                    OY = InputBox("Please enter the Y offset.", "Offset Y")
                    If OY = "" Then Exit Sub
                    If IsNumeric(OY) Then
                        Exit Do
                    Else
                        MsgBox("Please enter a number and not letters.", MsgBoxStyle.Information, "Error")
                    End If
                Loop
                ' The whole file is read into a buffer and the preview decoded from a MemoryStream
                ' over it, so the file stream can be closed while the preview's stream stays open.
                Dim Input As New IO.FileStream(dlgImport.FileName, IO.FileMode.Open)
                Dim Buffer(Input.Length) As Byte
                Input.Read(Buffer, 0, CInt(Input.Length))
                picMain.Image = New Bitmap(New IO.MemoryStream(Buffer))
                Input.Close()
                AddImage(dlgImport.FileName, CurrentIndex, CInt(OX), CInt(OY))
                lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
            End If
        End If

        ' Skipped after an append, since the new slot is already current and shown.
        If Response <> MsgBoxResult.Yes Then
            ' Stepping forward requires an image in the current slot. If the next slot is empty,
            ' CurrentIndex still moves onto it, but the picture and the number label keep showing
            ' the previous image.
            If Images.Image(CurrentIndex) Is Nothing Then Exit Sub
            CurrentIndex += 1
            If Not Images.Image(CurrentIndex) Is Nothing Then
                picMain.Image = Images.Image(CurrentIndex)
                lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
            End If
        End If
        ' The size label follows the picture on screen while the offsets come from CurrentIndex,
        ' so after a move onto an empty slot they can describe different slots.
        If Not picMain.Image Is Nothing Then
            lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
            lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
            lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)
        End If
    End Sub

    ''' <summary>
    ''' Steps back one slot and restores the index if that slot is empty, so the view never rests on
    ''' an empty earlier slot. Slot 0 is the floor, and no open library is needed.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        If CurrentIndex = 0 Then Exit Sub
        CurrentIndex -= 1
        If Not Images.Image(CurrentIndex) Is Nothing Then
            picMain.Image = Images.Image(CurrentIndex)
            lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
        Else
            CurrentIndex += 1
        End If
        If Not picMain.Image Is Nothing Then
            lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
            lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
            lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)
        End If
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the current library back to its own files. CreateFileFormat fills File and File2,
    ''' which go to the .gil file and to the .gix file of the same base name beside it; for
    ''' D\Tiles.gil the index file is D\Tiles.gix.
    ''' </summary>
    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        Dim Dst As IO.FileStream
        If CurrentFile = "" Then MsgBox("There is no current image library open.", MsgBoxStyle.Information) : Exit Sub
        ' FileMode.Open needs the .gil file to exist and throws FileNotFoundException otherwise;
        ' writing starts at the first byte.
        Dst = New IO.FileStream(CurrentFile, IO.FileMode.Open)
        CreateFileFormat()
        Dst.Write(File, 0, File.Length)
        Dst.Close()
        ' FileMode.Create makes the .gix file or truncates the existing one before writing.
        Dst = New IO.FileStream(IO.Path.GetDirectoryName(CurrentFile) & "\" & IO.Path.GetFileNameWithoutExtension(CurrentFile) & ".gix", IO.FileMode.Create)
        Dst.Write(File2, 0, File2.Length)
        Dst.Close()

    End Sub


    ''' <summary>
    ''' Writes the library to a chosen name, with its .gix beside it. CurrentFile is not changed, so
    ''' a later Save still writes to the library that was opened or created.
    ''' </summary>
    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        If CurrentFile = "" Then MsgBox("There is no current image library open.", MsgBoxStyle.Information) : Exit Sub
        If dlgSaveAs.ShowDialog() <> DialogResult.OK Then Exit Sub
        CreateFileFormat()
        ' OpenOrCreate makes the file if it is absent and otherwise writes over it from the first
        ' byte.
        Dim Dst As New IO.FileStream(dlgSaveAs.FileName, IO.FileMode.OpenOrCreate)
        Dst.Write(File, 0, File.Length)
        Dst.Close()
        Dst = New IO.FileStream(IO.Path.GetDirectoryName(dlgSaveAs.FileName) & "\" & IO.Path.GetFileNameWithoutExtension(dlgSaveAs.FileName) & ".gix", IO.FileMode.Create)
        Dst.Write(File2, 0, File2.Length)
        Dst.Close()
    End Sub

    ''' <summary>
    ''' Replaces the loaded library with a chosen .gil file. The order is: clear the slots, read the
    ''' .gil into File, check that the .gix exists, read it into File2, run LoadImages, then decode
    ''' each slot's stored bytes into Images.Image. Cancelling the dialog leaves everything
    ''' unchanged.
    ''' </summary>
    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        Dim Src As IO.FileStream
        If dlgOpen.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim Index As Integer
        For Index = 0 To ImageCount
            If Images.Image IsNot Nothing Then
                Images.Image(Index) = Nothing
                Images.ImageFile(Index) = Nothing
            End If
        Next
        Me.picMain.Image = Nothing
        CurrentFile = dlgOpen.FileName
        Src = New IO.FileStream(dlgOpen.FileName, IO.FileMode.Open)
        ' ReDim takes an upper bound, so File is one byte longer than the file, and Read fills the
        ' first Src.Length bytes.
        ReDim File(Src.Length)
        Src.Read(File, 0, Src.Length)
        Src.Close()
        ' A missing index file shows a message and ends the procedure.
        If Not IO.File.Exists(IO.Path.GetDirectoryName(dlgOpen.FileName) & "\" & IO.Path.GetFileNameWithoutExtension(dlgOpen.FileName) & ".gix") Then
            MsgBox("Could not find index file " & IO.Path.GetFileNameWithoutExtension(dlgOpen.FileName) & ".gix.", MsgBoxStyle.Exclamation, "Error file not found")
            ' The images are cleared already, so no library is left open for Save to write over.
            CurrentFile = ""
            Exit Sub
        End If
        Src = New IO.FileStream(IO.Path.GetDirectoryName(dlgOpen.FileName) & "\" & IO.Path.GetFileNameWithoutExtension(dlgOpen.FileName) & ".gix", IO.FileMode.Open)
        ' The same sizing as for File applies to File2: one byte longer than the .gix file.
        ReDim File2(Src.Length)
        Src.Read(File2, 0, Src.Length)
        Src.Close()
        ' LoadImages runs with both buffers filled; the loop that follows reads the ImageCount and
        ' ImageFile entries as they stand afterwards.
        LoadImages()
        Dim Convert As New ImageConverter
        For i As Integer = 0 To ImageCount
            If Not Images.ImageFile(i) Is Nothing Then
                Dim ImageBytes() As Byte
                ' Temp.File holds slot i's encoded bytes. They are copied into a MemoryStream
                ' whose position is rewound to 0 so decoding starts at the first byte.
                Dim Temp As New clsImages.ImageFiles
                Temp = Images.ImageFile(i)
                ImageBytes = Temp.File
                Dim tmpstr As New IO.MemoryStream
                tmpstr.Write(ImageBytes, 0, ImageBytes.Length)
                tmpstr.Position = 0
                ' From here to the end of the procedure a statement that throws is skipped and the
                ' next one runs, and this applies to every later slot and to the display code
                ' after the loop as well.
                On Error Resume Next
                ' The outer Bitmap is a copy of the one decoded from tmpstr, which allows tmpstr
                ' to be closed on the next line.
                Dim Img As New Bitmap(New Bitmap(tmpstr))
                tmpstr.Close()
                Images.Image(i) = Img
            End If
        Next i
        ' When slot 0 is empty nothing is shown and the title bar is not updated, though
        ' CurrentFile already names the opened library.
        If Not Images.Image(0) Is Nothing Then
            CurrentIndex = 0
            picMain.Image = Images.Image(0)
            lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
            lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
            Me.Text = "[ Image Viewer: " & IO.Path.GetFileName(CurrentFile) & " ]"
            lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
            lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)
        End If
    End Sub

    ''' <summary>
    ''' Jumps to an index the user types. Input that is not numeric leaves the index unchanged. For
    ''' an empty slot, or one past either end, a message is shown and the index and picture stay as
    ''' they were.
    ''' </summary>
    Private Sub btnJump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJump.Click
        If CurrentFile = "" Then Exit Sub
        Dim ImageNum As String = InputBox("Please enter the image index you want to jump to.")
        ' JumpTo starts at CurrentIndex, so empty or non-numeric input tests the current slot
        ' again: the view is redrawn if that slot holds an image, and the empty message shows if
        ' it does not.
        Dim JumpTo As Integer = CurrentIndex
        If IsNumeric(ImageNum) Then JumpTo = CInt(ImageNum)
        ' AndAlso tests the bounds before the slot is read, so an index outside the array never
        ' reaches it. With an upper bound of 5, entering 7 shows the message, and entering 3.6
        ' becomes 4 through CInt.
        If JumpTo >= 0 AndAlso JumpTo <= UBound(Images.Image) AndAlso Not Images.Image(JumpTo) Is Nothing Then
            CurrentIndex = JumpTo
            picMain.Image = Images.Image(CurrentIndex)
            lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
        Else
            MsgBox("The image you chose to view is empty.", MsgBoxStyle.Information)
        End If
        If Not picMain.Image Is Nothing Then
            lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
            lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
            lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)
        End If
    End Sub

    Private Sub mnuExporttoClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExporttoClipboard.Click
        If CurrentFile = "" Then Exit Sub
        ' Does nothing when no picture is shown.
        If Not picMain.Image Is Nothing Then Clipboard.SetDataObject(picMain.Image)
    End Sub

    ''' <summary>
    ''' Exports slots StartNum to LastNum as bitmaps named by their index, such as 12.bmp for slot
    ''' 12. The export stops at the first empty slot in the range, or at the first index with no slot.
    ''' </summary>
    Private Sub mnuExportRange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportRange.Click
        If CurrentFile = "" Then MsgBox("There is no current image library open.", MsgBoxStyle.Exclamation) : Exit Sub
        ' The dialog result is not tested. With no folder chosen the loop saves nothing, yet the
        ' completion message still appears.
        dlgExportRange.ShowDialog()
        Dim StartNum, LastNum As Integer
        Dim IndexNum As String = InputBox("Please enter the starting index number.")
        If IsNumeric(IndexNum) = True Then StartNum = CInt(IndexNum) Else Exit Sub
        IndexNum = InputBox("Please enter the last index number.")
        If IsNumeric(IndexNum) = True Then LastNum = CInt(IndexNum) Else Exit Sub
        ' When StartNum is greater than LastNum the loop body never runs and only the completion
        ' message shows; from 3 to 5 the files written are 3.bmp, 4.bmp and 5.bmp.
        For i As Integer = StartNum To LastNum
            If dlgExportRange.SelectedPath <> "" Then
                ' Exit Sub also skips the completion message, so a range that reaches an empty
                ' slot ends with no message at all.
                If i < 0 OrElse i > UBound(Images.Image) OrElse Images.Image(i) Is Nothing Then Exit Sub
                Dim TmpImage As New Bitmap(Images.Image(i))
                TmpImage.Save(IO.Path.Combine(dlgExportRange.SelectedPath, CStr(i) & ".bmp"))
            End If
        Next
        MsgBox("Export Complete.", MsgBoxStyle.Information)
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim form As New About
        form.ShowDialog()
    End Sub

    ''' <summary>
    ''' Imports files named prefix plus number plus .bmp from one folder, for numbers StartNum up to
    ''' LastNum, stopping at the first missing file. For example the prefix tile with 1 to 3 reads
    ''' tile1.bmp, tile2.bmp and tile3.bmp. Every imported slot gets offsets 0 and 0.
    ''' </summary>
    Private Sub mnuImportRange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImportRange.Click
        If CurrentFile = "" Then MsgBox("There is no current image library open.", MsgBoxStyle.Exclamation) : Exit Sub
        MsgBox("Using this feature will set all offsets for the images being imported to 0.", MsgBoxStyle.Information)
        dlgImportRange.ShowDialog()
        If dlgImportRange.SelectedPath = "" Then Exit Sub
        Dim ImageName As String
        ' The prefix is used as typed; an empty answer is allowed and gives names such as 1.bmp.
        Dim IndexNum As String = InputBox("Please enter the first letters or numbers of the file you want to import.")
        ImageName = IndexNum
        Dim StartNum, LastNum As Integer
        IndexNum = InputBox("Please enter the starting index number.")
        ' Cancelling or entering text at either number prompt ends the procedure before any file
        ' is read.
        If IsNumeric(IndexNum) = True Then StartNum = CInt(IndexNum) Else Exit Sub
        IndexNum = InputBox("Please enter the last index number.")
        If IsNumeric(IndexNum) = True Then LastNum = CInt(IndexNum) Else Exit Sub
        Dim ImportImage As IO.FileStream
        Dim overwrite As Boolean = False
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                ' A missing file ends the loop with a count message, followed by the completion
                ' message. When the very first file is missing, starting at 5, the message reads
                ' "Images 5 to 4".
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & ImageName & i & ".bmp") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & ImageName & i & ".bmp", IO.FileMode.Open)
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                ' With Overwrite checked every file goes into the same current slot and the arrays
                ' do not grow, so only the range's last file remains there.
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & ImageName & i & ".bmp", CurrentIndex, 0, 0) : Continue For
                ' In an empty library (no image in slot 0) the first file goes into the current slot
                ' without growing the arrays. After that, overwrite is True and every further file
                ' is appended as a new last slot that becomes current. With three files the slots
                ' used are 0, then 1, then 2.
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & ImageName & i & ".bmp", CurrentIndex, 0, 0)
                overwrite = True
            End If
        Next
        ' After appending, CurrentIndex is the last slot added, so the view lands on the final
        ' imported image.
        picMain.Image = Images.Image(CurrentIndex)
        lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
        If Not picMain.Image Is Nothing Then lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
        lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
        lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)
        MsgBox("Import Complete.", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Sets both offsets of the current slot. Both values are written only after both prompts pass,
    ''' so an empty answer at either prompt leaves the two offsets unchanged. There is no check for
    ''' an open library or for an image in the slot.
    ''' </summary>
    Private Sub mnuOffsets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOffsets.Click
        Dim OX As String
        Do
            OX = InputBox("Please enter the X offset.", "Offset X")
            If OX = "" Then Exit Sub
            If IsNumeric(OX) Then
                Exit Do
            Else
                MsgBox("Please enter a number and not letters.", MsgBoxStyle.Information, "Error")
            End If
        Loop
        Dim OY As String
        Do
            OY = InputBox("Please enter the Y offset.", "Offset Y")
            If OY = "" Then Exit Sub
            If IsNumeric(OY) Then
                Exit Do
            Else
                MsgBox("Please enter a number and not letters.", MsgBoxStyle.Information, "Error")
            End If
        Loop
        Images.OffsetX(CurrentIndex) = CInt(OX)
        Images.OffsetY(CurrentIndex) = CInt(OY)
        If Not picMain.Image Is Nothing Then lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
        lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
        lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)
    End Sub

    ''' <summary>
    ''' Returns the lines of 00000.txt in folder Path as an array, one element per line in file
    ''' order; three lines give elements 0 to 2. For an empty file Holder is never dimensioned and
    ''' Nothing is returned.
    ''' </summary>
    Private Function DoPlacements(ByVal Path As String) As String()
        Dim String1 As String
        Dim txtStream As IO.TextReader
        Dim Holder() As String
        Dim j As Integer
        txtStream = System.IO.File.OpenText(Path & "\00000.txt")
        String1 = txtStream.ReadLine
        Do While Not String1 Is Nothing
            ' The array grows by one element for each line read, so its upper bound ends equal to
            ' the line count minus one.
            ReDim Preserve Holder(j)
            Holder(j) = String1
            j += 1
            String1 = txtStream.ReadLine
        Loop
        Return Holder
    End Function

    ''' <summary>
    ''' Imports PNGs named by a five-digit zero-padded number starting at 00001.png, taking each
    ''' file's offsets from the lines of 00000.txt in the same folder, then saves the library. Five
    ''' loops cover the padding widths: i = 0 gives "0000" and 1, that is 00001.png; i = 8 gives
    ''' 00009.png; i = 9 gives "000" and 10, that is 00010.png. Line i of the text file belongs to
    ''' file number i + 1.
    ''' </summary>
    Private Sub SpecialImport()
        If CurrentFile = "" Then MsgBox("There is no current image library open.", MsgBoxStyle.Exclamation) : Exit Sub
        dlgImportRange.ShowDialog()
        If dlgImportRange.SelectedPath = "" Then Exit Sub
        Dim ImportImage As IO.FileStream
        Dim StartNum, LastNum As Integer
        Dim overwrite As Boolean = False
        ' MoreFiles needs at least i + 1 lines for every file imported, or indexing it throws
        ' IndexOutOfRangeException.
        Dim MoreFiles() As String = DoPlacements(dlgImportRange.SelectedPath)
        Dim NameHolder As String = "0000"
        StartNum = 0
        LastNum = 8
        overwrite = False
        ' The loops do not know whether an earlier one stopped. If only 00001.png to 00003.png
        ' exist, the first loop reports "Images 0 to 2", and each later loop finds its first file
        ' missing and shows its own message, such as "Images 9 to 8".
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", IO.FileMode.Open)
                ' The tab-separated fields at positions 1 and 2 of the line go through GetTok, and
                ' the String result is converted to Integer implicitly; a field that is not
                ' numeric throws InvalidCastException.
                Dim OX As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 1, vbTab))
                Dim OY As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 2, vbTab))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY) : Continue For
                ' The same rule as in the range import applies: in an empty library the first file
                ' fills the current slot, and every later file is appended as a new last slot. The
                ' overwrite flag carries over from loop to loop.
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = "000"
        StartNum = 9
        LastNum = 98
        ' This loop covers 00010.png to 00099.png.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", IO.FileMode.Open)
                Dim OX As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 1, vbTab))
                Dim OY As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 2, vbTab))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = "00"
        StartNum = 99
        LastNum = 998
        ' This loop covers 00100.png to 00999.png.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", IO.FileMode.Open)
                Dim OX As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 1, vbTab))
                Dim OY As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 2, vbTab))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = "0"
        StartNum = 999
        LastNum = 9998
        ' This loop covers 01000.png to 09999.png.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", IO.FileMode.Open)
                Dim OX As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 1, vbTab))
                Dim OY As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 2, vbTab))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = ""
        StartNum = 9999
        LastNum = 99998
        ' No padding is added from here on. For i = 9999 the name is 10000.png.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", IO.FileMode.Open)
                Dim OX As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 1, vbTab))
                Dim OY As Integer = CStr(modFileFormat.GetTok(MoreFiles(i), 2, vbTab))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & (i + 1) & ".png", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        ' The view shows the current slot, which after appending is the last slot added.
        picMain.Image = Images.Image(CurrentIndex)
        lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
        If Not picMain.Image Is Nothing Then lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
        lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
        lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)

        MsgBox("Import Complete.", MsgBoxStyle.Information)
        ' Unlike the import commands, this saves at once, in the same order as Save:
        ' CreateFileFormat fills the buffers, the .gil is opened with FileMode.Open and written,
        ' then the .gix is recreated.
        Dim Dst As New IO.FileStream(CurrentFile, IO.FileMode.Open)
        CreateFileFormat()
        Dst.Write(File, 0, File.Length)
        Dst.Close()
        Dst = New IO.FileStream(IO.Path.GetDirectoryName(CurrentFile) & "\" & IO.Path.GetFileNameWithoutExtension(CurrentFile) & ".gix", IO.FileMode.Create)
        Dst.Write(File2, 0, File2.Length)
        Dst.Close()
    End Sub

    ''' <summary>
    ''' Imports bitmaps named by a six-digit zero-padded number starting at 000000.bmp, taking each
    ''' file's offsets from the text file of the same name in a Placements subfolder, then saves the
    ''' library. Here the number in the name equals i, so i = 0 gives "00000" and 0, that is
    ''' 000000.bmp, and i = 10 gives 000010.bmp. Five loops cover the padding widths, each stopping
    ''' at its first missing bitmap.
    ''' </summary>
    Private Sub SpecialImport1()
        If CurrentFile = "" Then MsgBox("There is no current image library open.", MsgBoxStyle.Exclamation) : Exit Sub
        dlgImportRange.ShowDialog()
        If dlgImportRange.SelectedPath = "" Then Exit Sub
        Dim ImportImage As IO.FileStream
        Dim StartNum, LastNum As Integer
        Dim NameHolder As String = "00000"
        StartNum = 0
        LastNum = 9
        Dim overwrite As Boolean = False
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", IO.FileMode.Open)
                Dim txtStream As IO.FileStream
                ' A bitmap without a matching text file throws FileNotFoundException here.
                txtStream = New IO.FileStream(dlgImportRange.SelectedPath & "\Placements\" & NameHolder & i & ".txt", IO.FileMode.Open)
                Dim Stuff(txtStream.Length) As Byte
                txtStream.Read(Stuff, 0, txtStream.Length)
                txtStream.Close()
                ' ASCII decoding turns any byte above 127 into a question mark.
                Dim String1 As String = System.Text.Encoding.ASCII.GetString(Stuff)
                ' The first two CRLF-separated pieces, positions 0 and 1 for GetTok, are the X and
                ' Y offsets; they are converted implicitly to Integer.
                Dim OX As Integer = CStr(modFileFormat.GetTok(String1, 0, CStr(ControlChars.CrLf)))
                Dim OY As Integer = CStr(modFileFormat.GetTok(String1, 1, CStr(ControlChars.CrLf)))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY) : Continue For
                ' Same slot choice as the other imports: the first file into the current slot of
                ' an empty library, every later file appended as a new last slot.
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = "0000"
        StartNum = 10
        LastNum = 99
        ' This loop covers 000010.bmp to 000099.bmp.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", IO.FileMode.Open)
                Dim txtStream As IO.FileStream
                txtStream = New IO.FileStream(dlgImportRange.SelectedPath & "\Placements\" & NameHolder & i & ".txt", IO.FileMode.Open)
                Dim Stuff(txtStream.Length) As Byte
                txtStream.Read(Stuff, 0, txtStream.Length)
                txtStream.Close()
                Dim String1 As String = System.Text.Encoding.ASCII.GetString(Stuff)
                Dim OX As Integer = CStr(modFileFormat.GetTok(String1, 0, CStr(ControlChars.CrLf)))
                Dim OY As Integer = CStr(modFileFormat.GetTok(String1, 1, CStr(ControlChars.CrLf)))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = "000"
        StartNum = 100
        LastNum = 999
        ' This loop covers 000100.bmp to 000999.bmp.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", IO.FileMode.Open)
                Dim txtStream As IO.FileStream
                txtStream = New IO.FileStream(dlgImportRange.SelectedPath & "\Placements\" & NameHolder & i & ".txt", IO.FileMode.Open)
                Dim Stuff(txtStream.Length) As Byte
                txtStream.Read(Stuff, 0, txtStream.Length)
                txtStream.Close()
                Dim String1 As String = System.Text.Encoding.ASCII.GetString(Stuff)
                Dim OX As Integer = CStr(modFileFormat.GetTok(String1, 0, CStr(ControlChars.CrLf)))
                Dim OY As Integer = CStr(modFileFormat.GetTok(String1, 1, CStr(ControlChars.CrLf)))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = "00"
        StartNum = 1000
        LastNum = 9999
        ' This loop covers 001000.bmp to 009999.bmp.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", IO.FileMode.Open)
                Dim txtStream As IO.FileStream
                txtStream = New IO.FileStream(dlgImportRange.SelectedPath & "\Placements\" & NameHolder & i & ".txt", IO.FileMode.Open)
                Dim Stuff(txtStream.Length) As Byte
                txtStream.Read(Stuff, 0, txtStream.Length)
                txtStream.Close()
                Dim String1 As String = System.Text.Encoding.ASCII.GetString(Stuff)
                Dim OX As Integer = CStr(modFileFormat.GetTok(String1, 0, CStr(ControlChars.CrLf)))
                Dim OY As Integer = CStr(modFileFormat.GetTok(String1, 1, CStr(ControlChars.CrLf)))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        NameHolder = "0"
        StartNum = 10000
        LastNum = 99999
        ' This loop covers 010000.bmp to 099999.bmp, so the names stay six digits long throughout.
        For i As Integer = StartNum To LastNum
            If dlgImportRange.SelectedPath <> "" Then
                If System.IO.File.Exists(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp") = False Then
                    MsgBox("Images " & StartNum & " to " & i - 1 & " were imported succesfully.", MsgBoxStyle.Information)
                    Exit For
                End If
                ImportImage = New IO.FileStream(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", IO.FileMode.Open)
                Dim txtStream As IO.FileStream
                txtStream = New IO.FileStream(dlgImportRange.SelectedPath & "\Placements\" & NameHolder & i & ".txt", IO.FileMode.Open)
                Dim Stuff(txtStream.Length) As Byte
                txtStream.Read(Stuff, 0, txtStream.Length)
                txtStream.Close()
                Dim String1 As String = System.Text.Encoding.ASCII.GetString(Stuff)
                Dim OX As Integer = CStr(modFileFormat.GetTok(String1, 0, CStr(ControlChars.CrLf)))
                Dim OY As Integer = CStr(modFileFormat.GetTok(String1, 1, CStr(ControlChars.CrLf)))
                picMain.Image = New Bitmap(ImportImage)
                ImportImage.Close()
                If chkOverwrite.Checked = True Then AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY) : Continue For
                If ImageCount <> 0 Or overwrite = True Or Images.Image(0) IsNot Nothing Then
                    ImageCount += 1
                    CurrentIndex = ImageCount
                    ReDim Preserve Images.ImageFile(ImageCount), Images.Image(ImageCount), Images.FileLength(ImageCount), Images.FileOffset(ImageCount), Images.OffsetX(ImageCount), Images.OffsetY(ImageCount)
                End If
                AddImage(dlgImportRange.SelectedPath & "\" & NameHolder & i & ".bmp", CurrentIndex, OX, OY)
                overwrite = True
            End If
        Next
        picMain.Image = Images.Image(CurrentIndex)
        lblImageNumber.Text = CStr(CurrentIndex) & " of " & CStr(UBound(Images.Image))
        If Not picMain.Image Is Nothing Then lblDimen.Text = CStr(picMain.Image.Size.Width) & " x " & CStr(picMain.Image.Size.Height)
        lblOffsetX.Text = "Offset X: " & Images.OffsetX(CurrentIndex)
        lblOffsetY.Text = "Offset Y: " & Images.OffsetY(CurrentIndex)

        MsgBox("Import Complete.", MsgBoxStyle.Information)
        ' Saves at once, the same way as SpecialImport ends: the buffers are filled first, then
        ' the .gil is written and the .gix recreated.
        Dim Dst As New IO.FileStream(CurrentFile, IO.FileMode.Open)
        CreateFileFormat()
        Dst.Write(File, 0, File.Length)
        Dst.Close()
        Dst = New IO.FileStream(IO.Path.GetDirectoryName(CurrentFile) & "\" & IO.Path.GetFileNameWithoutExtension(CurrentFile) & ".gix", IO.FileMode.Create)
        Dst.Write(File2, 0, File2.Length)
        Dst.Close()
    End Sub

    Private Sub mnuMirImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMirImport.Click
        ' The menu item runs the PNG import that reads its offsets from 00000.txt.
        SpecialImport()
    End Sub
End Class
