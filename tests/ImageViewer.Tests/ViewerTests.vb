Imports System.IO
Imports System.Reflection
Imports Image_Viewer
Imports Xunit

' The viewer's jobs, driven through Form1's own handlers; its modal dialogs are answered as a user
' answers them, with their own OK and Cancel buttons.
Public Class ViewerTests
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "viewer" & Guid.NewGuid().ToString("N"))

    Private Shared Sub Click(ByVal Target As Object, ByVal Handler As String)
        Target.GetType().GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, New Object() {Target, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Runs the handler and answers each dialog it opens in turn: Nothing presses Cancel, any other
    ''' reply is typed into the dialog's text box (if not empty) and OK pressed. A dialog past the
    ''' replies is cancelled.
    ''' </summary>
    Private Shared Sub ClickAnswering(ByVal Target As Form, ByVal Handler As String, ByVal ParamArray Replies() As String)
        Dim Pending As New Queue(Of String)(Replies)
        Dim Answered As New List(Of Form)
        Using Answerer As New Timer With {.Interval = 200}
            AddHandler Answerer.Tick, Sub()
                                          Dim Dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                          If Dialog Is Target OrElse Not Dialog.Visible OrElse Answered.Contains(Dialog) Then Exit Sub
                                          Answered.Add(Dialog)
                                          Dim Reply As String = If(Pending.Count > 0, Pending.Dequeue(), Nothing)
                                          If Reply Is Nothing Then Dialog.CancelButton.PerformClick() : Exit Sub
                                          For Each Box As Control In Dialog.Controls
                                              If TypeOf Box Is TextBox AndAlso Reply <> "" Then Box.Text = Reply
                                          Next
                                          Dialog.AcceptButton.PerformClick()
                                      End Sub
            Answerer.Start()
            Click(Target, Handler)
        End Using
    End Sub

    Private Function MakePicture(ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Shade As Color) As String
        Dim Pic As New Bitmap(Width, Height)
        Pic.SetPixel(0, 0, Shade)
        Dim FileName As String = Path.Combine(Folder, Name)
        Pic.Save(FileName, Imaging.ImageFormat.Png)
        Return FileName
    End Function

    ' A new library with two pictures in slots 0 and 1, as Import and Next's "Insert new image" leave it.
    Private Function LibraryWithTwoPictures() As Form1
        Directory.CreateDirectory(Folder)
        CurrentFile = Path.Combine(Folder, "tiles.gil")
        IO.File.WriteAllBytes(CurrentFile, New Byte() {})
        ImageCount = 1
        CurrentIndex = 0
        Images = New clsImages
        ReDim Images.ImageFile(1), Images.Image(1), Images.FileLength(1), Images.FileOffset(1), Images.OffsetX(1), Images.OffsetY(1)
        Dim Viewer As New Form1
        Viewer.AddImage(MakePicture("a.png", 20, 30, Color.Red), 0, 3, 4)
        Viewer.AddImage(MakePicture("b.png", 7, 9, Color.Blue), 1, -5, 6)
        Return Viewer
    End Function

    <Fact>
    Public Sub SavedLibraryOpensWithTheSamePicturesAndOffsets()
        Dim Viewer As Form1 = LibraryWithTwoPictures()
        Click(Viewer, "mnuSave_Click")

        Dim Index As String = IO.File.ReadAllText(Path.Combine(Folder, "tiles.gix"))
        Assert.StartsWith("1" & vbCrLf & "0|0|", Index)
        modVariables.File = IO.File.ReadAllBytes(CurrentFile)
        ReDim Preserve modVariables.File(modVariables.File.Length)
        File2 = IO.File.ReadAllBytes(Path.Combine(Folder, "tiles.gix"))
        Images = New clsImages
        LoadImages()

        Assert.Equal(1, ImageCount)
        Assert.Equal(New Integer() {3, -5}, Images.OffsetX)
        Assert.Equal(New Integer() {4, 6}, Images.OffsetY)
        Assert.Equal(Images.FileLength(1), Images.ImageFile(1).File.Length)
        Dim Second As New Bitmap(New MemoryStream(Images.ImageFile(1).File))
        Assert.Equal(New Size(7, 9), Second.Size)
        Assert.Equal(Color.Blue.ToArgb(), Second.GetPixel(0, 0).ToArgb())
    End Sub

    <Fact>
    Public Sub NextAndPreviousStepThroughTheSlots()
        Dim Viewer As Form1 = LibraryWithTwoPictures()
        Click(Viewer, "btnNext_Click")
        Assert.Equal(1, CurrentIndex)
        Assert.Same(Images.Image(1), Viewer.picMain.Image)
        Assert.Equal("Offset X: -5", Viewer.lblOffsetX.Text)
        Click(Viewer, "btnPrevious_Click")
        Assert.Equal(0, CurrentIndex)
        Assert.Equal("20 x 30", Viewer.lblDimen.Text)
        ' A jump past the last slot is answered with a message and stays where it was.
        ClickAnswering(Viewer, "btnJump_Click", "5", "")
        Assert.Equal(0, CurrentIndex)
        ' Next on the last slot inserts a new picture there.
        Click(Viewer, "btnNext_Click")
        Viewer.dlgImport.FileName = MakePicture("c.png", 5, 6, Color.Green)
        ClickAnswering(Viewer, "btnNext_Click", "", "", "2", "3")
        Assert.Equal(2, ImageCount)
        Assert.Equal(New Size(5, 6), Images.Image(2).Size)
        Assert.Equal("5 x 6", Viewer.lblDimen.Text)
    End Sub

    <Fact>
    Public Sub ExportRangeWritesIntoTheChosenFolder()
        Dim Viewer As Form1 = LibraryWithTwoPictures()
        Dim Target As String = Path.Combine(Folder, "xr")
        Directory.CreateDirectory(Target)
        Viewer.dlgExportRange.SelectedPath = Target
        ' The range may run past the last slot.
        ClickAnswering(Viewer, "mnuExportRange_Click", "", "0", "3")
        Assert.Equal({"0.bmp", "1.bmp"}, Directory.GetFiles(Target).Select(Function(Name) Path.GetFileName(Name)).OrderBy(Function(Name) Name))
        Assert.Equal(New Size(7, 9), New Bitmap(Path.Combine(Target, "1.bmp")).Size)
    End Sub

    <Fact>
    Public Sub CancelInAFileDialogLeavesTheLastChosenFileAlone()
        Dim Viewer As Form1 = LibraryWithTwoPictures()
        Click(Viewer, "mnuSave_Click")
        Dim Earlier As String = Path.Combine(Folder, "earlier.bmp")
        IO.File.WriteAllText(Earlier, "earlier")
        Viewer.dlgExport.FileName = Earlier
        ClickAnswering(Viewer, "btnExport_Click")
        Assert.Equal("earlier", IO.File.ReadAllText(Earlier))
        Viewer.dlgOpen.FileName = CurrentFile
        Images.OffsetX(0) = 99
        ClickAnswering(Viewer, "mnuOpen_Click")
        Assert.Equal(99, Images.OffsetX(0))
    End Sub

    <Fact>
    Public Sub NewStartsEmptyAndOpeningItWithoutIndexOnlyWarns()
        Dim Viewer As Form1 = LibraryWithTwoPictures()
        Viewer.dlgNew.SelectedPath = Folder
        ClickAnswering(Viewer, "mnuNew_Click", "", "fresh")
        Assert.Equal(0, ImageCount)
        Assert.Equal("0 of 0", Viewer.lblImageNumber.Text)
        ' Its empty slot exports nothing, takes offsets, and a range import that finds no file
        ' leaves it empty.
        Viewer.dlgExport.FileName = Path.Combine(Folder, "none.bmp")
        ClickAnswering(Viewer, "btnExport_Click", "")
        Assert.False(IO.File.Exists(Path.Combine(Folder, "none.bmp")))
        ClickAnswering(Viewer, "mnuOffsets_Click", "1", "2")
        Assert.Equal("Offset X: 1", Viewer.lblOffsetX.Text)
        Viewer.dlgImportRange.SelectedPath = Folder
        ClickAnswering(Viewer, "mnuImportRange_Click", "", "", "tile", "0", "2", "", "")
        Assert.Equal(0, ImageCount)
        ' Declining to insert leaves the empty library as it was.
        ClickAnswering(Viewer, "btnNext_Click")
        Assert.Equal(0, CurrentIndex)
        Viewer.dlgOpen.FileName = Path.Combine(Folder, "fresh.gil")
        ClickAnswering(Viewer, "mnuOpen_Click", "", "")
        ' Nothing is left open, so Save writes no index.
        ClickAnswering(Viewer, "mnuSave_Click", "")
        Assert.False(IO.File.Exists(Path.Combine(Folder, "fresh.gix")))
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        Dim Viewer As Form1 = LibraryWithTwoPictures()
        Viewer.Show()
        Click(Viewer, "mnuExit_Click")
        Assert.True(Viewer.IsDisposed)
    End Sub

    <Fact>
    Public Sub AboutShowsItsPlaceholderPicture()
        Dim Box As New About
        Assert.NotNull(Box.pic1.Image)
        Assert.NotNull(Box.Icon)
    End Sub
End Class
