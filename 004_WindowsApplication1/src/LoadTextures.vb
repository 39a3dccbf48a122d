' Loads single images out of packed .gil data files in the Data folder as Direct3D textures, using
' a companion .gix text index to find each image. SetLibraryDetails reads a .gix file once per
' library type and caches its text. LoadTextureFromFile splits that text into lines, picks the
' line for the requested image number and pulls the byte offset, size, draw offsets and dimensions
' from its '|' fields via GetTok. It then reads the image bytes from the .gil file, hands them to
' TextureLoader, and stores the dimensions in public arrays: the ones in this module when
' ReturnDimensions is set, and through SetHeightAndWidth the tile and object arrays. All state is
' module-level, so the cached index text, the split lines and the open data stream carry over from
' one call to the next.
Imports System.IO
Imports System.Text
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing


Module LoadTextures
    ''' <summary>
    ''' Filled only when LoadTextureFromFile runs with ReturnDimensions on Buttons0.gil, and indexed
    ''' by the image number itself, so image numbers 0 to 100 fit.
    ''' </summary>
    Public MenuButtonReturnWidth(100) As Integer
    Public MenuButtonReturnHeight(100) As Integer
    ''' <summary>
    ''' Filled for GUI.gil with ReturnDimensions and stored at ImageNumber - 1, so image 1 lands in
    ''' slot 0 and image numbers 1 to 101 fit.
    ''' </summary>
    Public GUIReturnWidth(100) As Integer
    Public GUIReturnHeight(100) As Integer
    ''' <summary>
    ''' Hum.gil sizes and draw offsets, stored at ImageNumber - 1 like the GUI arrays; an offset
    ''' field without a comma leaves the Y entry at -1.
    ''' </summary>
    Public HumReturnWidth(50000) As Integer
    Public HumReturnHeight(50000) As Integer
    Public HumReturnOffsetX(50000) As Integer
    Public HumReturnOffsetY(50000) As Integer
    ''' <summary>
    ''' NPC.gil offsets and sizes, filled the same way as the Hum arrays but with 10001 slots.
    ''' </summary>
    Public NPCReturnOffsetX(10000) As Integer
    Public NPCReturnOffsetY(10000) As Integer
    Public NPCReturnWidth(10000) As Integer
    Public NPCReturnHeight(10000) As Integer
    ''' <summary>
    ''' HumEffect.gil sizes and offsets, parsed and shifted by one exactly like the Hum arrays.
    ''' </summary>
    Public HumEffectReturnWidth(10000) As Integer
    Public HumEffectReturnHeight(10000) As Integer
    Public HumEffectReturnOffsetX(10000) As Integer
    Public HumEffectReturnOffsetY(10000) As Integer
    ''' <summary>
    ''' Cached .gix text for LibraryType 3, one slot for each ObjectsExtra value from 0 to 9.
    ''' </summary>
    Private libObjects(9) As strctLibrary
    ''' <summary>
    ''' Cached .gix text for LibraryType 5, indexed by ObjectsExtra; a value above 5 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private libCharSel(5) As strctLibrary

    ''' <summary>
    ''' The index text that the next LoadTextureFromFile call reads from; SetLibraryDetails
    ''' overwrites it for every type from 0 to 11, and its CurrentLibraryName is only meaningful for
    ''' type 0.
    ''' </summary>
    Private Library As strctLibrary
    ''' <summary>
    ''' Per-type caches: an empty LibraryDetails means that type's .gix file has not been read yet,
    ''' and once it is filled it is reused for the rest of the run.
    ''' </summary>
    Private libHum As strctLibrary
    Private libHumEffect As strctLibrary
    Private libTiles As strctLibrary
    Private libSmTiles As strctLibrary
    Private libBackground As strctLibrary
    Private libButtons0 As strctLibrary
    Private libButtons1 As strctLibrary
    Private libNPC As strctLibrary
    Private libGUI As strctLibrary

    ''' <summary>
    ''' Base name of the file whose index text is currently split into Details; the split is redone
    ''' only when this name changes.
    ''' </summary>
    Private CurrentDetailsName As String
    ''' <summary>
    ''' The raw index line for the current image, or "-1" when none was found.
    ''' </summary>
    Private NeededDetails As String
    Private Details() As String
    ''' <summary>
    ''' Module-level, so the data file handle stays open after each LoadTextureFromFile call
    ''' returns.
    ''' </summary>
    Private BitmapStream As FileStream
    ''' <summary>
    ''' LibraryDetails holds the whole decoded .gix file, one image per line.
    ''' </summary>
    Private Structure strctLibrary
        Dim LibraryDetails As String
        Dim CurrentLibraryName As String
    End Structure

    ''' <summary>
    ''' Returns Nothing when the index line or any of fields 1, 2, 4 and 5 is missing or holds -1,
    ''' or when the image is at most 1 pixel in both directions. ImageNumber selects the line of the
    ''' .gix file, counted from 0. LibraryType and ObjectsExtra pick the cached index as in
    ''' SetLibraryDetails, and ReturnDimensions only has an effect for the five file names tested
    ''' below.
    ''' </summary>
    Public Function LoadTextureFromFile(ByVal Filename As String, ByVal ImageNumber As Long, ByVal LibraryType As Integer, ByVal ObjectsExtra As Integer, Optional ByVal ReturnDimensions As Boolean = False) As Texture
        ' Filename arrives as a bare name such as "Hum.gil"; every later path comparison relies on
        ' the full path being built exactly this way.
        Filename = My.Application.Info.DirectoryPath + "\Data\" + Filename
        ' Must run before the split below, because it replaces Library.LibraryDetails with the
        ' index for this type.
        SetLibraryDetails(LibraryType, ObjectsExtra, Filename)
        Dim ImageStart As Long
        Dim ImageSize As Long
        Dim ImageHeight As Integer
        Dim ImageWidth As Integer
        Dim memorystream As MemoryStream
        Dim ImageOffsets As String
        Dim OffsetX As Integer
        Dim OffsetY As Integer
        Dim ImageBuffer() As Byte
        Dim TempTexture As Texture
        Dim NPCImageOffsets As String
        Dim NPCOffsetX As Integer
        Dim NPCOffsetY As Integer
        Dim HumEffectImageOffsets As String
        Dim HumEffectOffsetX As Integer
        Dim HumEffectOffsetY As Integer

        ' Details is cached by file base name, not by LibraryType, so a second call for the same
        ' file skips the split even if SetLibraryDetails has just supplied a different index text.
        If CurrentDetailsName <> Path.GetFileNameWithoutExtension(Filename) Then
            Details = Split(Library.LibraryDetails, vbNewLine)
            CurrentDetailsName = Path.GetFileNameWithoutExtension(Filename)
        End If
        ' An ImageNumber past the last line of the index makes this indexing throw rather than
        ' take the -1 path.
        If Details(ImageNumber) IsNot Nothing Then
            NeededDetails = Details(ImageNumber)
        Else : NeededDetails = -1
        End If

        ' Fields are counted from 0. For a line whose fields 1 to 5 are 1000, 2048, "3,-5", 32 and
        ' 48, the image starts at byte 1000, is 2048 bytes long, draws at offset (3, -5) and is 32
        ' high by 48 wide. Field 0 is not read. The strings convert implicitly, so a non-numeric
        ' field throws InvalidCastException.
        ImageStart = GetTok(NeededDetails, 1, "|")
        ImageSize = GetTok(NeededDetails, 2, "|")
        ImageHeight = GetTok(NeededDetails, 4, "|")
        ImageWidth = GetTok(NeededDetails, 5, "|")

        ' GetTok yields "-1" for a missing field. An empty line splits to a single element, so
        ' field 1 is missing, ImageStart becomes -1 and the function returns Nothing; a field
        ' stored as -1 is treated the same way.
        If NeededDetails = "-1" Or ImageStart = -1 Or ImageSize = -1 Or ImageHeight = -1 Or ImageWidth = -1 Then Return Nothing
        ' And, not Or: a 1x1 image is skipped, but a 1x40 strip still loads.
        If ImageHeight <= 1 And ImageWidth <= 1 Then Return Nothing

        ' The comparison is against the full path, so these branches run only for files directly
        ' in the Data folder with exactly these names and letter case.
        If ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath + "\Data\Buttons0.gil" Then
            ' Buttons0 is the only library stored at ImageNumber itself; the branches below all
            ' subtract 1.
            MenuButtonReturnHeight(ImageNumber) = ImageHeight
            MenuButtonReturnWidth(ImageNumber) = ImageWidth
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath + "\Data\GUI.gil" Then
            GUIReturnHeight(ImageNumber - 1) = ImageHeight
            GUIReturnWidth(ImageNumber - 1) = ImageWidth
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath + "\Data\Hum.gil" Then
            ' Field 3 holds "x,y" and GetTok gives "-1" for a missing part, so "7" yields OffsetX
            ' 7 and OffsetY -1.
            ImageOffsets = GetTok(NeededDetails, 3, "|")
            OffsetX = GetTok(ImageOffsets, 0, ",")
            OffsetY = GetTok(ImageOffsets, 1, ",")


            HumReturnHeight(ImageNumber - 1) = ImageHeight
            HumReturnWidth(ImageNumber - 1) = ImageWidth
            HumReturnOffsetX(ImageNumber - 1) = OffsetX
            HumReturnOffsetY(ImageNumber - 1) = OffsetY

        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath + "\Data\HumEffect.gil" Then
            HumEffectImageOffsets = GetTok(NeededDetails, 3, "|")
            HumEffectOffsetX = GetTok(HumEffectImageOffsets, 0, ",")
            HumEffectOffsetY = GetTok(HumEffectImageOffsets, 1, ",")

            HumEffectReturnHeight(ImageNumber - 1) = ImageHeight
            HumEffectReturnWidth(ImageNumber - 1) = ImageWidth
            HumEffectReturnOffsetX(ImageNumber - 1) = HumEffectOffsetX
            HumEffectReturnOffsetY(ImageNumber - 1) = HumEffectOffsetY
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath + "\Data\NPC.gil" Then
            NPCImageOffsets = GetTok(NeededDetails, 3, "|")
            NPCOffsetX = GetTok(NPCImageOffsets, 0, ",")
            NPCOffsetY = GetTok(NPCImageOffsets, 1, ",")

            NPCReturnHeight(ImageNumber - 1) = ImageHeight
            NPCReturnWidth(ImageNumber - 1) = ImageWidth
            NPCReturnOffsetX(ImageNumber - 1) = NPCOffsetX
            NPCReturnOffsetY(ImageNumber - 1) = NPCOffsetY
        End If


        ' The data file is opened read-only and the stream stays open after return; it is only
        ' closed when it is replaced below.
        If BitmapStream Is Nothing Then BitmapStream = New FileStream(Filename, FileMode.Open, FileAccess.Read)
        If Path.GetFileName(BitmapStream.Name) <> Filename Then
            BitmapStream.Close()
            BitmapStream = New FileStream(Filename, FileMode.Open, FileAccess.Read)
        End If
        ReDim ImageBuffer(ImageSize)
        ' Copies the image's bytes starting at ImageStart; with the example line above this reads
        ' bytes 1000 to 3047.
        BitmapStream.Seek(ImageStart, SeekOrigin.Begin)
        BitmapStream.Read(ImageBuffer, 0, ImageSize)
        ' Wrapping the buffer in a read-only MemoryStream lets TextureLoader decode the image
        ' bytes as if they were a file of their own.
        memorystream = New MemoryStream(ImageBuffer, False)
        ' Only GUI images requested with ReturnDimensions use magenta as the transparent colour
        ' key; every other call, including GUI loads without ReturnDimensions, keys out black.
        If ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath + "\Data\GUI.gil" Then

            ' After the stream come the index's width and height, 0 mip levels for a full chain,
            ' no usage flags, a 32-bit ABGR format in the managed pool, and no image or mip
            ' filtering.
            TempTexture = TextureLoader.FromStream(D3D, memorystream, ImageWidth, ImageHeight, 0, 0, Format.A8B8G8R8, Pool.Managed, Filter.None, Filter.None, System.Drawing.Color.Magenta.ToArgb)

        Else
            TempTexture = TextureLoader.FromStream(D3D, memorystream, ImageWidth, ImageHeight, 0, 0, Format.A8B8G8R8, Pool.Managed, Filter.None, Filter.None, System.Drawing.Color.Black.ToArgb)
        End If
        ' The texture has already been created from the buffer, so the MemoryStream can be closed
        ' here.
        memorystream.Close()

        ' Tile and object dimensions are recorded whether or not ReturnDimensions is set.
        SetHeightAndWidth(ImageNumber, LibraryType, ObjectsExtra, ImageHeight, ImageWidth)

        Return TempTexture

    End Function
    ''' <summary>
    ''' Makes Library.LibraryDetails hold the .gix text for the requested library, reading from disk
    ''' only on the first use of each cache slot. Type 0 reloads whenever the base name changes.
    ''' Types 1 to 11 each map to a fixed cache, with 3 and 5 subdivided by ObjectsExtra, and any
    ''' other type leaves Library untouched.
    ''' </summary>
    Public Sub SetLibraryDetails(ByVal LibraryType As Integer, ByVal ObjectsExtra As Integer, ByVal Filename As String)
        ' Types 1 to 11 overwrite Library.LibraryDetails, so clearing the name forces the next
        ' type-0 call to reread its .gix, even for the file it loaded last.
        If LibraryType >= 1 And LibraryType <= 11 Then Library.CurrentLibraryName = ""
        Select Case LibraryType
            Case 0
                ' Filename is the full path passed in by LoadTextureFromFile; only its base name
                ' is used, and the index is looked up as that name plus .gix in the Data folder.
                If Library.CurrentLibraryName <> Path.GetFileNameWithoutExtension(Filename) Then
                    ' FileMode.Open throws FileNotFoundException if the .gix file is absent;
                    ' otherwise the whole file is read into memory.
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    ' ASCII decoding turns any byte above 127 into '?', so only plain-text index
                    ' content survives unchanged.
                    Library.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.CurrentLibraryName = Path.GetFileNameWithoutExtension(Filename)
                End If
            Case 1
                ' The cache is keyed by type, not by file name: whichever file is first loaded as
                ' type 1 supplies the index for every later type-1 call, and the same holds for
                ' every type below.
                If libTiles.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libTiles.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libTiles.LibraryDetails
                Else : Library.LibraryDetails = libTiles.LibraryDetails
                End If
            Case 2
                If libSmTiles.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libSmTiles.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libSmTiles.LibraryDetails
                Else : Library.LibraryDetails = libSmTiles.LibraryDetails
                End If
            Case 3
                ' Each ObjectsExtra value from 0 to 9 has its own slot in libObjects; any other
                ' value matches no case and leaves Library.LibraryDetails as the previous call set
                ' it.
                Select Case ObjectsExtra
                    Case 0

                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 1
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 2
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 3
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 4

                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 5

                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 6

                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 7

                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 8

                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 9

                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                            Dim buffer(CInt(IndexFile.Length)) As Byte
                            IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                            IndexFile.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else : Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                End Select
            Case 4
                If libBackground.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libBackground.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libBackground.LibraryDetails
                Else : Library.LibraryDetails = libBackground.LibraryDetails
                End If
            Case 5
                ' Unlike type 3, ObjectsExtra is not range-checked here, so a value outside 0 to 5
                ' fails at the array index.
                If libCharSel(ObjectsExtra).LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libCharSel(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libCharSel(ObjectsExtra).LibraryDetails
                Else : Library.LibraryDetails = libCharSel(ObjectsExtra).LibraryDetails
                End If
            Case 6
                If libButtons0.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libButtons0.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libButtons0.LibraryDetails
                Else : Library.LibraryDetails = libButtons0.LibraryDetails
                End If

            Case 7
                If libHum.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libHum.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libHum.LibraryDetails
                Else : Library.LibraryDetails = libHum.LibraryDetails
                End If
            Case 8
                If libGUI.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libGUI.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libGUI.LibraryDetails
                Else : Library.LibraryDetails = libGUI.LibraryDetails
                End If
            Case 9
                If libButtons1.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libButtons1.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libButtons1.LibraryDetails
                Else : Library.LibraryDetails = libButtons1.LibraryDetails
                End If
            Case 10
                If libHumEffect.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libHumEffect.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libHumEffect.LibraryDetails
                Else
                    Library.LibraryDetails = libHumEffect.LibraryDetails
                End If
            Case 11
                If libNPC.LibraryDetails = "" Then
                    Dim IndexFile As New FileStream(My.Application.Info.DirectoryPath + "\Data\" + Path.GetFileNameWithoutExtension(Filename) + ".gix", FileMode.Open)
                    Dim buffer(CInt(IndexFile.Length)) As Byte
                    IndexFile.Read(buffer, 0, CInt(IndexFile.Length))
                    IndexFile.Close()
                    libNPC.LibraryDetails = System.Text.Encoding.ASCII.GetString(buffer)
                    Library.LibraryDetails = libNPC.LibraryDetails
                Else
                    Library.LibraryDetails = libNPC.LibraryDetails
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Type 1 writes BigTextureHeight and BigTextureWidth, type 2 writes SmallTextureHeight and
    ''' SmallTextureWidth, and type 3 writes the two-dimensional ObjectTextureHeight and
    ''' ObjectTextureWidth with ObjectsExtra as the second index. All are indexed by ImageNumber
    ''' itself, with no -1 shift, and other types record nothing.
    ''' </summary>
    Private Sub SetHeightAndWidth(ByVal ImageNumber As Long, ByVal LibraryType As Integer, ByVal ObjectsExtra As Integer, ByVal Height As Integer, ByVal Width As Integer)
        Select Case LibraryType
            Case 1 To 1
                BigTextureHeight(ImageNumber) = Height
                BigTextureWidth(ImageNumber) = Width
            Case 2 To 2
                SmallTextureHeight(ImageNumber) = Height
                SmallTextureWidth(ImageNumber) = Width
            Case 3 To 3
                ObjectTextureHeight(ImageNumber, ObjectsExtra) = Height
                ObjectTextureWidth(ImageNumber, ObjectsExtra) = Width
        End Select
    End Sub
    Public Function GetTok(ByVal Data As String, ByVal I As Integer, ByVal Delim As String) As String
        Dim Temp() As String
        Temp = Split(Data, Delim)
        If I < Temp.Length Then Return Temp.GetValue(I) Else : Return "-1"
    End Function
End Module
