' Loads single images out of packed .gil files in the Data folder as Direct3D textures, using the
' matching .gix text file as an index whose CRLF-separated lines give each image's byte start,
' length, draw offset and size. LoadTextureFromFile first calls SetLibraryDetails, which reads the
' .gix once per library type into a module cache and copies it into the shared Library slot. It
' then splits that text into Details, reusing saved split copies for weapons, humans and tiles,
' and picks the line at ImageNumber with GetTok. When asked, it copies that image's size and
' offset into the public Return arrays, reads the image bytes through the kept BitmapStream and
' decodes them with TextureLoader. It ends by recording tile and object sizes through
' SetHeightAndWidth. Library, Details, CurrentDetailsName and BitmapStream are module state
' carried from one call to the next, so each call depends on what the previous one left there.
Imports Microsoft.DirectX.Direct3D

Module LoadTextures
    ''' <summary>
    ''' Working slot that SetLibraryDetails overwrites on each call with the .gix text of the
    ''' library being loaded. LoadTextureFromFile splits only this slot, so SetLibraryDetails has to
    ''' fill it before the split.
    ''' </summary>
    Private Library As strctLibrary
    ''' <summary>
    ''' Per-number caches of .gix text for the Mon libraries, indexed by ObjectsExtra from 0 to 29.
    ''' A number outside that range fails with an index error in SetLibraryDetails.
    ''' </summary>
    Private libMon(29) As strctLibrary
    Private libHum As strctLibrary
    ''' <summary>
    ''' Only two Magic caches exist, so ObjectsExtra for type 13 must be 0 or 1. The Magic offset
    ''' arrays below use the same first index.
    ''' </summary>
    Private libMagic(1) As strctLibrary
    Private libHumEffect As strctLibrary
    Private libTiles As strctLibrary
    Private libSmTiles As strctLibrary
    ''' <summary>
    ''' Objects caches for ObjectsExtra 0 to 9. Type 3 with any other number matches no case, and
    ''' the working slot keeps whatever text it already held.
    ''' </summary>
    Private libObjects(9) As strctLibrary
    Private libBackground As strctLibrary
    ''' <summary>
    ''' CharSel caches indexed by ObjectsExtra from 0 to 5.
    ''' </summary>
    Private libCharSel(5) As strctLibrary
    ''' <summary>
    ''' Each single cache here is filled once from its .gix and then kept. Being empty is its only
    ''' "not loaded" test, so a second file loaded under the same library type reuses the first
    ''' file's text.
    ''' </summary>
    Private libButtons0 As strctLibrary
    Private libButtons1 As strctLibrary
    Private libButtons2 As strctLibrary
    Private libButtons3 As strctLibrary
    Private libWeapon As strctLibrary
    Private libItems As strctLibrary
    Private libStateItems As strctLibrary
    Private libFloorItems As strctLibrary
    Private libMinimap As strctLibrary
    Private libNPC As strctLibrary
    Private libGUI As strctLibrary

    ''' <summary>
    ''' Button sizes from Buttons0.gil, written only when ReturnDimensions is True. Unlike most of
    ''' the other Return arrays, these are indexed by ImageNumber itself, so slots 0 to 100 take
    ''' ImageNumber 0 to 100.
    ''' </summary>
    Public MenuButtonReturnWidth(100) As Integer
    Public MenuButtonReturnHeight(100) As Integer

    ''' <summary>
    ''' GUI.gil sizes, stored at ImageNumber - 1. Image 1 lands in slot 0, and 101 is the highest
    ''' ImageNumber that fits.
    ''' </summary>
    Public GUIReturnWidth(100) As Integer
    Public GUIReturnHeight(100) As Integer

    ''' <summary>
    ''' Human sizes and draw offsets from Hum.gil, stored at ImageNumber - 1, so images 1 to 50001
    ''' fit.
    ''' </summary>
    Public HumReturnWidth(50000) As Integer
    Public HumReturnHeight(50000) As Integer
    Public HumReturnOffsetX(50000) As Integer
    Public HumReturnOffsetY(50000) As Integer

    ''' <summary>
    ''' Magic keeps offsets only, with no sizes. The first index is ObjectsExtra and the second is
    ''' ImageNumber - 1.
    ''' </summary>
    Public MagicReturnOffsetX(1, 50000) As Integer
    Public MagicReturnOffsetY(1, 50000) As Integer

    ''' <summary>
    ''' Monster offsets. The first index is ObjectsExtra, and the second is ImageNumber - 1. Here 0
    ''' to 30 fits, though the Mon caches stop at 29.
    ''' </summary>
    Public MonReturnOffsetX(30, 50000) As Integer
    Public MonReturnOffsetY(30, 50000) As Integer

    ''' <summary>
    ''' Offsets for DnItems.gil images, stored at ImageNumber - 1. No sizes are kept for them.
    ''' </summary>
    Public FloorItemReturnOffsetX(50000) As Integer
    Public FloorItemReturnOffsetY(50000) As Integer

    ''' <summary>
    ''' Monster sizes share the layout of the monster offsets: ObjectsExtra first, then ImageNumber
    ''' - 1.
    ''' </summary>
    Public MonReturnWidth(30, 50000) As Integer
    Public MonReturnHeight(30, 50000) As Integer

    ''' <summary>
    ''' NPC.gil sizes and offsets, all stored at ImageNumber - 1.
    ''' </summary>
    Public NPCReturnOffsetX(10000) As Integer
    Public NPCReturnOffsetY(10000) As Integer
    Public NPCReturnWidth(10000) As Integer
    Public NPCReturnHeight(10000) As Integer

    ''' <summary>
    ''' HumEffect.gil sizes. The matching offsets sit in HumEffectReturnOffsetX and
    ''' HumEffectReturnOffsetY further down, under the same ImageNumber - 1 index.
    ''' </summary>
    Public HumEffectReturnWidth(10000) As Integer
    Public HumEffectReturnHeight(10000) As Integer
    ''' <summary>
    ''' StateItem.gil offsets and sizes, stored at ImageNumber - 1.
    ''' </summary>
    Public StateItemReturnOffsetX(10000) As Integer
    Public StateItemReturnOffsetY(10000) As Integer
    Public StateItemReturnWidth(10000) As Integer
    Public StateItemReturnHeight(10000) As Integer

    ''' <summary>
    ''' Weapon offsets are stored at ImageNumber + 2, not ImageNumber - 1. Image 0 lands in slot 2,
    ''' so a lookup for image N reads slot N + 2.
    ''' </summary>
    Public WeaponReturnOffsetX(100000) As Integer
    Public WeaponReturnOffsetY(100000) As Integer

    ''' <summary>
    ''' Minimap sizes and offsets come from mmap.gil and are stored at ImageNumber - 1.
    ''' </summary>
    Public MinimapReturnWidth(10000) As Integer
    Public MinimapReturnHeight(10000) As Integer
    Public MinimapReturnOffsetX(10000) As Integer
    Public MinimapReturnOffsetY(10000) As Integer

    ''' <summary>
    ''' Items.gil offsets and sizes, stored at ImageNumber - 1.
    ''' </summary>
    Public ItemReturnOffsetX(10000) As Integer
    Public ItemReturnOffsetY(10000) As Integer
    Public ItemReturnWidth(10000) As Integer
    Public ItemReturnHeight(10000) As Integer

    Public HumEffectReturnOffsetX(10000) As Integer
    Public HumEffectReturnOffsetY(10000) As Integer


    'Find string values faster, rather than reading full text indexes from the .gix which are quite large.
    Private CurrentDetailsName As String
    ''' <summary>
    ''' Holds the single index line for the requested image, or "-1" when Details has no line there.
    ''' </summary>
    Private NeededDetails As String

    Private Details() As String
    ''' <summary>
    ''' Split copies saved after the first load of types 19, 7 and 1. Coming back to these libraries
    ''' after another one swaps the array back in without splitting their text again.
    ''' </summary>
    Private WeaponDetails() As String
    ''' <summary>
    ''' Each of these flags is set once its split copy exists, and nothing in this module clears
    ''' them.
    ''' </summary>
    Private WeaponLoaded As Boolean
    Private HumDetails() As String
    Private HumLoaded As Boolean
    Private TilesDetails() As String
    Private TilesLoaded As Boolean

    ''' <summary>
    ''' Read stream on a .gil file, kept open between calls. It is opened on first use and replaced
    ''' when the test in LoadTextureFromFile sends it to another file.
    ''' </summary>
    Private BitmapStream As System.IO.FileStream

    ''' <summary>
    ''' Returns a texture for one image of a .gil library, or Nothing when its index line is absent
    ''' or marks the image as empty. LibraryType picks the cache in SetLibraryDetails. ObjectsExtra
    ''' picks the numbered library within types 3, 5, 12 and 13, and for Mon and Magic it also forms
    ''' the file name matched below. ReturnDimensions makes the call copy size and offset into the
    ''' public Return arrays; without it only SetHeightAndWidth records anything.
    ''' </summary>
    Function LoadTextureFromFile(ByVal Filename As String, ByVal ImageNumber As Long, ByVal LibraryType As Integer, ByVal ObjectsExtra As Integer, Optional ByVal ReturnDimensions As Boolean = False) As Microsoft.DirectX.Direct3D.Texture
        ' Every later path comparison expects this exact prefix, so Filename must be a bare name
        ' inside the Data folder. Its base name is taken with "\" read as "/", so that it is the
        ' library's own name where "/" is the separator too.
        Filename = My.Application.Info.DirectoryPath & "\Data\" & Filename
        ' Has to run before the split below, because it is what puts this library's .gix text into
        ' Library.LibraryDetails.
        SetLibraryDetails(LibraryType, ObjectsExtra, Filename)
        Dim Start As Long
        Dim Length As Long

        Dim Height As Integer
        Dim Width As Integer

        Dim FileData() As Byte

        Dim temp As Microsoft.DirectX.Direct3D.Texture
        Dim memstr As System.IO.MemoryStream

        ' Per-library scratch values for index field 3, which is split on a comma into X and Y
        ' offsets. Each branch below uses only its own set.
        Dim HumOffsetX As Integer
        Dim HumOffsetY As Integer
        Dim HumSplitDetail As String

        Dim MagicOffsetX As Integer
        Dim MagicOffsetY As Integer
        Dim MagicSplitDetail As String

        Dim MonOffsetX As Integer
        Dim MonOffsetY As Integer
        Dim MonSplitDetails As String

        Dim FloorItemOffsetX As Integer
        Dim FloorItemOffsetY As Integer
        Dim FloorItemSplitDetails As String

        Dim NPCOffsetX As Integer
        Dim NPCOffsetY As Integer
        Dim NPCSplitDetail As String

        Dim HumEffectOffsetX As Integer
        Dim HumEffectOffsetY As Integer
        Dim HumEffectSplitDetail As String

        Dim StateItemOffsetX As Integer
        Dim StateItemOffsetY As Integer
        Dim StateItemSplitDetail As String

        Dim WeaponOffsetX As Integer
        Dim WeaponOffsetY As Integer
        Dim WeaponSplitDetail As String

        Dim MinimapOffsetX As Integer
        Dim MinimapOffsetY As Integer
        Dim MinimapSplitDetail As String

        Dim ItemOffsetX As Integer
        Dim ItemOffsetY As Integer
        Dim ItemSplitDetails As String

        ' Splits again only when the base name differs from the last library split, so repeated
        ' calls for images of one library reuse Details as it is. Once their split copies exist,
        ' the weapon, human and tile types are kept out of this branch and fall to the ElseIf
        ' branches, which only swap the saved array in.
        If CurrentDetailsName <> System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) And _
        Not (LibraryType = 19 And WeaponLoaded = True) And _
        Not (LibraryType = 7 And HumLoaded = True) And _
        Not (LibraryType = 1 And TilesLoaded = True) Then
            ' The .gix bytes were read into an array one element longer than the file, so the last
            ' line of the split ends in a NUL character.
            Details = Split(Library.LibraryDetails, vbCrLf)
            CurrentDetailsName = System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/"))
            ' The first split made for a weapon, human or tile library is also saved. A later
            ' library of the same type under another name comes back through the ElseIf branches
            ' and gets this saved array, not its own text.
            If WeaponLoaded = False And LibraryType = 19 Then
                WeaponDetails = Details
                WeaponLoaded = True
            ElseIf HumLoaded = False And LibraryType = 7 Then
                HumDetails = Details
                HumLoaded = True
            ElseIf TilesLoaded = False And LibraryType = 1 Then
                TilesDetails = Details
                TilesLoaded = True
            End If
        ElseIf CurrentDetailsName <> System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) And LibraryType = 19 And WeaponLoaded = True Then
            Details = WeaponDetails
            CurrentDetailsName = System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/"))
        ElseIf CurrentDetailsName <> System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) And LibraryType = 7 And HumLoaded = True Then
            Details = HumDetails
            CurrentDetailsName = System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/"))
        ElseIf CurrentDetailsName <> System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) And LibraryType = 1 And TilesLoaded = True Then
            Details = TilesDetails
            CurrentDetailsName = System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/"))
        End If

        ' ImageNumber is a zero-based line index into the split text. A Nothing entry stores the
        ' Integer -1, which becomes the string "-1" in NeededDetails.
        If Details(ImageNumber) IsNot Nothing Then
            NeededDetails = Details(ImageNumber)
        Else
            NeededDetails = -1
        End If
        ' Fields are zero-based and separated by "|": 1 is the byte start in the .gil, 2 the byte
        ' length, 3 the "x,y" offset pair, 4 the height and 5 the width; field 0 is not read. The
        ' line "a|1024|2048|-3,5|40|60" gives Start 1024, Length 2048, Height 40 and Width 60. A
        ' missing field reads as "-1", and a non-numeric one makes CLng or CInt throw.
        Start = CLng(GetTok(NeededDetails, 1, "|"))
        Length = CLng(GetTok(NeededDetails, 2, "|"))
        Height = CInt(GetTok(NeededDetails, 4, "|"))
        Width = CInt(GetTok(NeededDetails, 5, "|"))

        ' The "-1" line has only one token, so every field read from it is also -1. Any one field
        ' equal to -1 likewise returns Nothing, before the Return arrays or SetHeightAndWidth are
        ' touched.
        If NeededDetails = "-1" Or Start = -1 Or Length = -1 Or Height = -1 Or Width = -1 Then
            Return Nothing
        End If
        'make sure dimensions are right
        If Height <= 1 And Width <= 1 Then
            Return Nothing
        End If

        ' Each branch compares Filename with a full path built the same way as at the top, and
        ' only an exact match records anything. At most one branch runs per call. The buttons
        ' branch alone writes at ImageNumber itself.
        If ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\Buttons0.gil" Then
            MenuButtonReturnHeight(ImageNumber) = Height
            MenuButtonReturnWidth(ImageNumber) = Width
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\GUI.gil" Then
            ' GUI uses slot ImageNumber - 1, like most of the libraries below, while the buttons
            ' above use ImageNumber directly.
            GUIReturnHeight(ImageNumber - 1) = Height
            GUIReturnWidth(ImageNumber - 1) = Width
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\Mon" & ObjectsExtra & ".gil" Then
            ' The offset pair is field 3, so "-3,5" gives X -3 and Y 5. The string tokens are
            ' turned into Integer on assignment, and a missing Y reads as -1 from GetTok.
            MonSplitDetails = GetTok(NeededDetails, 3, "|")
            MonOffsetX = GetTok(MonSplitDetails, 0, ",")
            MonOffsetY = GetTok(MonSplitDetails, 1, ",")
            MonReturnHeight(ObjectsExtra, ImageNumber - 1) = Height
            MonReturnWidth(ObjectsExtra, ImageNumber - 1) = Width
            MonReturnOffsetX(ObjectsExtra, ImageNumber - 1) = MonOffsetX
            MonReturnOffsetY(ObjectsExtra, ImageNumber - 1) = MonOffsetY
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\Magic" & ObjectsExtra & ".gil" Then
            MagicSplitDetail = GetTok(NeededDetails, 3, "|")
            MagicOffsetX = GetTok(MagicSplitDetail, 0, ",")
            MagicOffsetY = GetTok(MagicSplitDetail, 1, ",")
            MagicReturnOffsetX(ObjectsExtra, ImageNumber - 1) = MagicOffsetX
            MagicReturnOffsetY(ObjectsExtra, ImageNumber - 1) = MagicOffsetY
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\Hum.gil" Then
            HumSplitDetail = GetTok(NeededDetails, 3, "|")
            HumOffsetX = GetTok(HumSplitDetail, 0, ",")
            HumOffsetY = GetTok(HumSplitDetail, 1, ",")
            HumReturnHeight(ImageNumber - 1) = Height
            HumReturnWidth(ImageNumber - 1) = Width
            HumReturnOffsetX(ImageNumber - 1) = HumOffsetX
            HumReturnOffsetY(ImageNumber - 1) = HumOffsetY
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\HumEffect.gil" Then
            HumEffectSplitDetail = GetTok(NeededDetails, 3, "|")
            HumEffectOffsetX = GetTok(HumEffectSplitDetail, 0, ",")
            HumEffectOffsetY = GetTok(HumEffectSplitDetail, 1, ",")
            HumEffectReturnHeight(ImageNumber - 1) = Height
            HumEffectReturnWidth(ImageNumber - 1) = Width
            HumEffectReturnOffsetX(ImageNumber - 1) = HumEffectOffsetX
            HumEffectReturnOffsetY(ImageNumber - 1) = HumEffectOffsetY
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\NPC.gil" Then
            NPCSplitDetail = GetTok(NeededDetails, 3, "|")
            NPCOffsetX = GetTok(NPCSplitDetail, 0, ",")
            NPCOffsetY = GetTok(NPCSplitDetail, 1, ",")
            NPCReturnHeight(ImageNumber - 1) = Height
            NPCReturnWidth(ImageNumber - 1) = Width
            NPCReturnOffsetX(ImageNumber - 1) = NPCOffsetX
            NPCReturnOffsetY(ImageNumber - 1) = NPCOffsetY
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\StateItem.gil" Then
            StateItemSplitDetail = GetTok(NeededDetails, 3, "|")
            StateItemOffsetX = GetTok(StateItemSplitDetail, 0, ",")
            StateItemOffsetY = GetTok(StateItemSplitDetail, 1, ",")
            StateItemReturnOffsetX(ImageNumber - 1) = StateItemOffsetX
            StateItemReturnOffsetY(ImageNumber - 1) = StateItemOffsetY
            StateItemReturnHeight(ImageNumber - 1) = Height
            StateItemReturnWidth(ImageNumber - 1) = Width
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\DnItems.gil" Then
            FloorItemSplitDetails = GetTok(NeededDetails, 3, "|")
            FloorItemOffsetX = GetTok(FloorItemSplitDetails, 0, ",")
            FloorItemOffsetY = GetTok(FloorItemSplitDetails, 1, ",")
            FloorItemReturnOffsetX(ImageNumber - 1) = FloorItemOffsetX
            FloorItemReturnOffsetY(ImageNumber - 1) = FloorItemOffsetY
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\Items.gil" Then
            ItemSplitDetails = GetTok(NeededDetails, 3, "|")
            ItemOffsetX = GetTok(ItemSplitDetails, 0, ",")
            ItemOffsetY = GetTok(ItemSplitDetails, 1, ",")
            ItemReturnOffsetX(ImageNumber - 1) = ItemOffsetX
            ItemReturnOffsetY(ImageNumber - 1) = ItemOffsetY
            ItemReturnHeight(ImageNumber - 1) = Height
            ItemReturnWidth(ImageNumber - 1) = Width
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\mmap.gil" Then
            MinimapSplitDetail = GetTok(NeededDetails, 3, "|")
            MinimapOffsetX = GetTok(MinimapSplitDetail, 0, ",")
            MinimapOffsetY = GetTok(MinimapSplitDetail, 1, ",")
            MinimapReturnOffsetX(ImageNumber - 1) = MinimapOffsetX
            MinimapReturnOffsetY(ImageNumber - 1) = MinimapOffsetY
            MinimapReturnHeight(ImageNumber - 1) = Height
            MinimapReturnWidth(ImageNumber - 1) = Width
        ElseIf ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\Weapon.gil" Then
            WeaponSplitDetail = GetTok(NeededDetails, 3, "|")
            WeaponOffsetX = GetTok(WeaponSplitDetail, 0, ",")
            WeaponOffsetY = GetTok(WeaponSplitDetail, 1, ",")
            WeaponReturnOffsetX(ImageNumber + 2) = WeaponOffsetX
            WeaponReturnOffsetY(ImageNumber + 2) = WeaponOffsetY
        End If

        ' Opened lazily on the first texture load and then left open, so later reads can reuse it
        ' without reopening.
        If BitmapStream Is Nothing Then
            BitmapStream = New System.IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read)
        End If
        ' When the name test does not match, the held stream is closed and a new read stream on
        ' Filename takes its place, so the Seek and Read below target the requested .gil.
        If System.IO.Path.GetFileName(BitmapStream.Name) <> Filename Then
            BitmapStream.Close()
            BitmapStream = New System.IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read)
        End If
        ' ReDim takes an upper bound, so the buffer has Length + 1 bytes. With Length 2048 it
        ' holds 2049 bytes: Read fills the first 2048, and the last stays zero.
        ReDim FileData(Length)
        ' Start is an absolute byte offset from the beginning of the .gil, taken from field 1 of
        ' the index line.
        BitmapStream.Seek(Start, IO.SeekOrigin.Begin)
        BitmapStream.Read(FileData, 0, Length)
        ' A read-only MemoryStream over just this image's bytes, so TextureLoader decodes from
        ' memory and never sees the rest of the file.
        memstr = New System.IO.MemoryStream(FileData, False)
        ' GUI images loaded with ReturnDimensions use magenta as the colour key, and all others
        ' use black. D3DX makes pixels of the key colour fully transparent. A GUI load without
        ' ReturnDimensions falls through to the black key.
        If ReturnDimensions = True And Filename = My.Application.Info.DirectoryPath & "\Data\GUI.gil" Then
            ' The index Width and Height fix the texture size, with 0 mip levels, usage 0 and
            ' A8B8G8R8 in the managed pool. Filter.None is used for both image and mip filtering,
            ' so image pixels are not filtered on load.
            temp = TextureLoader.FromStream(D3D, memstr, Width, Height, 0, 0, Format.A8B8G8R8, Pool.Managed, Filter.None, Filter.None, Color.Magenta.ToArgb)
        Else
            temp = TextureLoader.FromStream(D3D, memstr, Width, Height, 0, 0, Format.A8B8G8R8, Pool.Managed, Filter.None, Filter.None, Color.Black.ToArgb)
        End If
        ' The texture is already built, so only the memory stream is closed here; BitmapStream
        ' stays open for the next call.
        memstr.Close()
        ' Runs for every texture that loads, whatever ReturnDimensions is, but only types 1 to 3
        ' store anything there.
        SetHeightAndWidth(ImageNumber, LibraryType, ObjectsExtra, Height, Width)
        Return temp
    End Function

    ''' <summary>
    ''' LibraryDetails holds the whole .gix text. CurrentLibraryName is read and set only for
    ''' the general slot, type 0, and is cleared when another type replaces that text.
    ''' </summary>
    Private Structure strctLibrary
        Public LibraryDetails As String
        Public CurrentLibraryName As String
    End Structure

    ''' <summary>
    ''' Makes Library.LibraryDetails hold the .gix text for LibraryType. It loads the text from
    ''' Data\&lt;base name&gt;.gix the first time the type is seen (for types 3, 5, 12 and 13, the
    ''' first time that ObjectsExtra is seen) and copies the cached string on later calls.
    ''' "...\Data\Hum.gil" reads "Data\Hum.gix". A type outside 0 to 20 leaves the working slot
    ''' unchanged, and a missing .gix makes the FileStream constructor throw.
    ''' </summary>
    Sub SetLibraryDetails(ByVal LibraryType As Integer, ByVal ObjectsExtra As Integer, ByVal Filename As String)
        Dim LibraryDetailsByte() As Byte
        Dim LibraryDetailsStream As System.IO.FileStream
        ' Any type other than 0 clears the name held for type 0. The next type 0 call then reloads
        ' its .gix even under the same name, because the working slot's text has been replaced in
        ' the meantime.
        If LibraryType <> 0 Then Library.CurrentLibraryName = ""
        Select Case LibraryType
            ' Type 0 keeps no separate cache. Its text lives only in the working slot and is read
            ' from disk again whenever the base name changes.
            Case 0 'Library
                If Library.CurrentLibraryName <> System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ' The array is sized with the stream length as its upper bound, so it is one
                    ' byte longer than the file, and the decoded string ends with one NUL
                    ' character after the file's text.
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    ' ASCII decoding turns any byte above 127 into "?", so index text beyond plain
                    ' ASCII does not survive the load.
                    Library.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.CurrentLibraryName = System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/"))
                End If
            ' From here on, each type has its own cache string. An empty string is its only "not
            ' loaded" test, so the first Filename seen for a type decides that type's text for the
            ' rest of the run.
            Case 1 'Tiles
                If libTiles.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libTiles.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libTiles.LibraryDetails
                Else
                    Library.LibraryDetails = libTiles.LibraryDetails
                End If
            Case 2 'Small Tiles
                If libSmTiles.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libSmTiles.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libSmTiles.LibraryDetails
                Else
                    Library.LibraryDetails = libSmTiles.LibraryDetails
                End If
            Case 3 'Objects
                ' Each Objects number from 0 to 9 repeats the same load-or-copy step on its own
                ' slot of libObjects.
                Select Case ObjectsExtra
                    Case 0
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 1
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 2
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 3
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 4
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 5
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 6
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 7
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 8
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                    Case 9
                        If libObjects(ObjectsExtra).LibraryDetails = "" Then
                            LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                            ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                            LibraryDetailsStream.Close()
                            libObjects(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        Else
                            Library.LibraryDetails = libObjects(ObjectsExtra).LibraryDetails
                        End If
                End Select
            Case 4 'Background
                If libBackground.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libBackground.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libBackground.LibraryDetails
                Else
                    Library.LibraryDetails = libBackground.LibraryDetails
                End If

            ' CharSel, Mon and Magic index their cache arrays by ObjectsExtra without a Select, so
            ' the number must stay within the array bounds (0 to 5, 0 to 29 and 0 to 1) or the
            ' lookup throws.
            Case 5 'CharSel
                If libCharSel(ObjectsExtra).LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libCharSel(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libCharSel(ObjectsExtra).LibraryDetails
                Else
                    Library.LibraryDetails = libCharSel(ObjectsExtra).LibraryDetails
                End If
            Case 6 'Buttons0
                If libButtons0.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libButtons0.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libButtons0.LibraryDetails
                Else
                    Library.LibraryDetails = libButtons0.LibraryDetails
                End If
            ' Type 7 is the number LoadTextureFromFile tests to reuse HumDetails, and type 1 above
            ' pairs with TilesDetails in the same way.
            Case 7 'Hum
                If libHum.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libHum.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libHum.LibraryDetails
                Else
                    Library.LibraryDetails = libHum.LibraryDetails
                End If
            Case 8 'GUI
                If libGUI.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libGUI.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libGUI.LibraryDetails
                Else
                    Library.LibraryDetails = libGUI.LibraryDetails
                End If
            Case 9 'Buttons1
                If libButtons1.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libButtons1.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libButtons1.LibraryDetails
                Else
                    Library.LibraryDetails = libButtons1.LibraryDetails
                End If
            Case 10 'HumEffect
                If libHumEffect.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libHumEffect.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libHumEffect.LibraryDetails
                Else
                    Library.LibraryDetails = libHumEffect.LibraryDetails
                End If
            Case 11 'NPC
                If libNPC.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libNPC.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libNPC.LibraryDetails
                Else
                    Library.LibraryDetails = libNPC.LibraryDetails
                End If
            Case 12 'Mon
                If libMon(ObjectsExtra).LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libMon(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libMon(ObjectsExtra).LibraryDetails
                Else
                    Library.LibraryDetails = libMon(ObjectsExtra).LibraryDetails
                End If
            Case 13 'Magic
                If libMagic(ObjectsExtra).LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libMagic(ObjectsExtra).LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libMagic(ObjectsExtra).LibraryDetails
                Else
                    Library.LibraryDetails = libMagic(ObjectsExtra).LibraryDetails
                End If
            Case 14 'Items
                If libItems.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libItems.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libItems.LibraryDetails
                Else
                    Library.LibraryDetails = libItems.LibraryDetails
                End If
            Case 15 'StateItems
                If libStateItems.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libStateItems.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libStateItems.LibraryDetails
                Else
                    Library.LibraryDetails = libStateItems.LibraryDetails
                End If
            Case 16 'Buttons2
                If libButtons2.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libButtons2.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libButtons2.LibraryDetails
                Else
                    Library.LibraryDetails = libButtons2.LibraryDetails
                End If
            Case 17 'FloorItems
                If libFloorItems.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libFloorItems.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libFloorItems.LibraryDetails
                Else
                    Library.LibraryDetails = libFloorItems.LibraryDetails
                End If
            Case 18 'Buttons3
                If libButtons3.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libButtons3.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libButtons3.LibraryDetails
                Else
                    Library.LibraryDetails = libButtons3.LibraryDetails
                End If
            ' Type 19 is the number LoadTextureFromFile tests to reuse WeaponDetails, so this
            ' cache and that saved split copy always come from the first weapon .gix loaded.
            Case 19 'Weapon
                If libWeapon.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libWeapon.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libWeapon.LibraryDetails
                Else
                    Library.LibraryDetails = libWeapon.LibraryDetails
                End If
            Case 20 'Minimap
                If libMinimap.LibraryDetails = "" Then
                    LibraryDetailsStream = New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Data\" & System.IO.Path.GetFileNameWithoutExtension(Filename.Replace("\", "/")) & ".gix", IO.FileMode.Open)
                    ReDim LibraryDetailsByte(CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Read(LibraryDetailsByte, 0, CInt(LibraryDetailsStream.Length))
                    LibraryDetailsStream.Close()
                    libMinimap.LibraryDetails = System.Text.Encoding.ASCII.GetString(LibraryDetailsByte)
                    Library.LibraryDetails = libMinimap.LibraryDetails
                Else
                    Library.LibraryDetails = libMinimap.LibraryDetails
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Records a loaded texture's size for tiles, small tiles and objects in size arrays kept
    ''' outside this module. They are indexed by ImageNumber as passed, not ImageNumber - 1, and
    ''' objects add ObjectsExtra as a second index. Type 0 and every type above 3 store nothing.
    ''' </summary>
    Private Sub SetHeightAndWidth(ByVal ImageNumber As Long, ByVal LibraryType As Integer, ByVal ObjectsExtra As Integer, ByVal Height As Integer, ByVal Width As Integer)
        Select Case LibraryType
            Case 0 'Library
            Case 1 'Tiles
                BigTextureHeight(ImageNumber) = Height
                BigTextureWidth(ImageNumber) = Width
            Case 2 'Small Tiles
                SmallTextureHeight(ImageNumber) = Height
                SmallTextureWidth(ImageNumber) = Width
            Case 3 'Objects
                ObjectTextureHeight(ImageNumber, ObjectsExtra) = Height
                ObjectTextureWidth(ImageNumber, ObjectsExtra) = Width
        End Select
    End Sub

    ''' <summary>
    ''' Returns the zero-based I-th field of Data split on Delim, or "-1" when there are fewer
    ''' fields. GetTok("7,9", 1, ",") gives "9", and GetTok("7,9", 2, ",") gives "-1". Callers treat
    ''' "-1" as the missing mark, so it cannot be told apart from a field that really holds -1.
    ''' </summary>
    Function GetTok(ByVal Data As String, ByVal I As Integer, ByVal Delim As String) As String
        Dim ParseString() As String
        ParseString = Split(Data, Delim)
        If I < ParseString.Length Then
            Return ParseString(I)
        End If
        Return "-1"
    End Function
End Module
