' Reads a binary map file into the global Tile grid, draws that grid around the actor, and empties
' it again when the map changes. LoadMap fills each cell's tile, object, collision and tileset
' fields and registers lights for certain objects. DrawMap opens an alpha-blended sprite batch and
' calls DrawTiles, while DrawObjects draws one row inside a batch its caller opens. Textures are
' fetched on first sight and cached in arrays paired with loaded flags. ClearMap resets the grid
' and the entity tables so the next LoadMap starts from default values.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirMap
    Private Const OFFSET_4 As Double = 4294967296
    Private Const MAXINT_4 As Integer = 2147483647
    ''' <summary>
    ''' IntegerToUnsigned adds this to a negative 16-bit value to get its unsigned form.
    ''' </summary>
    Private Const OFFSET_2 As Integer = 65536
    Private Const MAXINT_2 As Integer = 32767

    Public Sub LoadMap()
        Dim nFile As Integer = FreeFile()
        ' The path is the application folder, a Maps subfolder and the actor's map name plus
        ' ".map"; FileMode.Open throws if that file is absent.
        Dim fs As New IO.FileStream(My.Application.Info.DirectoryPath & "\Maps\" & Actor.MapFileName & ".map", IO.FileMode.Open, IO.FileAccess.Read)
        Dim FileSize As Long = fs.Length
        ' VB array bounds give FileSize + 1 elements, one more than the bytes read, so the last
        ' slot stays zero.
        Dim Temp(FileSize) As Byte
        Dim Counter As Long
        Dim TempL As Long
        Dim BlendAble As Boolean
        Dim Adjulate As Boolean
        fs.Read(Temp, 0, FileSize)
        fs.Close()
        ' Width and height are little-endian 16-bit values in the first four bytes; cell records
        ' begin at byte 52, 12 bytes each.
        Map.Width = MakeInt16(Temp(0), Temp(1))
        Map.Height = MakeInt16(Temp(2), Temp(3))
        ' Records are stored column by column with Y running fastest, so Counter makes cell (X, Y)
        ' record X * Height + Y.
        For X As Integer = 0 To Map.Width - 1
            For Y As Integer = 0 To Map.Height - 1
                ' These are true on odd columns and odd rows; a big tile is kept only where both
                ' are false, meaning even X and even Y.
                BlendAble = CBool(X And 1L)
                Adjulate = CBool(Y And 1L)
                ' Record bytes 0-1 hold the big tile: the top bit marks a blocked cell and the low
                ' 15 bits the image, e.g. raw 32773 gives TileBig 5 with collision.
                TempL = MakeInt16(Temp(52 + 12 * Counter), Temp(53 + 12 * Counter)) 'bigTile
                If TempL >= 32768 Then
                    Tile(X, Y).TileBig = TempL - 32768
                    Tile(X, Y).TileMapCollision = True
                    If Not BlendAble And Not Adjulate Then
                        If Tile(X, Y).TileBig <> 0 Then
                            Tile(X, Y).TileBigExist = True
                        Else
                            Tile(X, Y).TileBigExist = False
                        End If
                    Else
                        Tile(X, Y).TileBigExist = False
                    End If
                Else
                    Tile(X, Y).TileMapCollision = False
                    Tile(X, Y).TileBig = TempL
                    Tile(X, Y).TileBigExist = False
                    If Not BlendAble And Not Adjulate Then
                        If Tile(X, Y).TileBig <> 0 Then
                            Tile(X, Y).TileBigExist = True
                        Else
                            Tile(X, Y).TileBigExist = False
                        End If
                    Else
                        Tile(X, Y).TileBigExist = False
                    End If
                End If
                ' Bytes 4-5 hold the object with its top bit stripped but not kept as collision;
                ' objects 2723 to 2732 call AddLight at the cell instead, leaving TileObjectExist
                ' as it was.
                TempL = MakeInt16(Temp(56 + 12 * Counter), Temp(57 + 12 * Counter)) 'bigObject 
                If TempL >= 32768 Then
                    Tile(X, Y).TileObject = TempL - 32768
                    If Tile(X, Y).TileObject <> 0 And (Tile(X, Y).TileObject < 2723 Or Tile(X, Y).TileObject > 2732) Then
                        Tile(X, Y).TileObjectExist = True
                    ElseIf Tile(X, Y).TileObject <> 0 And (Tile(X, Y).TileObject >= 2723 And Tile(X, Y).TileObject <= 2732) Then
                        AddLight(1, X, Y, 0)
                    Else
                        Tile(X, Y).TileObjectExist = False
                    End If
                Else
                    Tile(X, Y).TileObject = TempL
                    If Tile(X, Y).TileObject <> 0 And (Tile(X, Y).TileObject < 2723 Or Tile(X, Y).TileObject > 2732) Then
                        Tile(X, Y).TileObjectExist = True
                    ElseIf Tile(X, Y).TileObject <> 0 And (Tile(X, Y).TileObject >= 2723 And Tile(X, Y).TileObject <= 2732) Then
                        AddLight(1, X, Y, 0)
                    Else
                        Tile(X, Y).TileObjectExist = False
                    End If
                End If
                ' Bytes 2-3 hold the small tile, kept only from 1 to 199; the high bit is not
                ' stripped, so flagged values fall outside that range.
                TempL = MakeInt16(Temp(54 + 12 * Counter), Temp(55 + 12 * Counter)) 'smallTile
                If Not (TempL = 0) And TempL < 200 Then
                    Tile(X, Y).TileSmallExist = True
                    Tile(X, Y).TileSmall = TempL
                Else
                    Tile(X, Y).TileSmallExist = False
                End If
                ' Record byte 10 selects the object set that DrawObjects uses to name the Objects
                ' library.
                TempL = Temp(60 + 2 + 12 * Counter) 'tileset
                If TempL <> -1 Then Tile(X, Y).TileObjectSet = TempL
                Counter += 1
            Next Y
        Next X
    End Sub

    ''' <summary>
    ''' Combines two bytes little-endian, e.g. low 52 and high 18 give 18 * 256 + 52 = 4660; results
    ''' run from 0 to 65535.
    ''' </summary>
    Private Function MakeInt16(ByVal LoByte As Byte, ByVal HiByte As Byte) As Long
        Return CLng(HiByte * 256 + LoByte)
    End Function

    ''' <summary>
    ''' Negatives gain 65536, so -1 becomes 65535 and -32768 becomes 32768; non-negative values pass
    ''' through unchanged.
    ''' </summary>
    Public Function IntegerToUnsigned(ByVal Value As Integer) As Long
        If Value < 0 Then
            IntegerToUnsigned = CLng(Value + OFFSET_2)
        Else
            IntegerToUnsigned = Value
        End If
    End Function

    ''' <summary>
    ''' Reads ByteArray(StartRec..EndRec) little-endian, each byte weighted 256 times the one
    ''' before; EndRec below 1 means the array's last element, and a bad range shows a message box
    ''' and returns -1.
    ''' </summary>
    Public Function BytesToNumEx(ByVal ByteArray() As Byte, ByVal StartRec As Long, ByVal EndRec As Long, ByVal UnSigned As Boolean) As Double
        ' this sub will combine defined bytes to form an integer number
        Dim Place As Double
        Dim Counter As Long
        Place = 1
        BytesToNumEx = 0
        If EndRec < 1 Then EndRec = UBound(ByteArray)
        If StartRec > EndRec Or StartRec < 0 Then
            MsgBox("Start record can not be greater then End record...!", MsgBoxStyle.Information)
            BytesToNumEx = -1
            Exit Function
        End If
        ' The first byte is added unweighted and never sign-adjusted, so a one-byte range skips
        ' the loop and is always read unsigned.
        BytesToNumEx += ByteArray(StartRec)
        For Counter = StartRec + 1 To EndRec
            Place *= 256

            If Counter < EndRec Then
                BytesToNumEx += (ByteArray(Counter) * Place)
            Else
                ' Only the top byte carries the sign: bytes 255, 255 give 255 + (255 - 256) * 256
                ' = -1 signed, or 65535 unsigned.
                If ByteArray(Counter) > 127 And Not UnSigned Then
                    BytesToNumEx += (ByteArray(Counter) - 256) * Place
                Else
                    BytesToNumEx += (ByteArray(Counter) * Place)
                End If
            End If
        Next Counter

    End Function
    Public Sub DrawMap()
        ' DrawTiles only queues sprites; Begin and End here bracket them, centred on the actor's
        ' cell coordinates.
        GameSprite.Begin(SpriteFlags.AlphaBlend)
        SetBlend(1)
        DrawTiles(Actor.CordX, Actor.CordY)
        GameSprite.End()
    End Sub
    Public Sub DrawTiles(ByVal BaseX As Single, ByVal BaseY As Single)
        Dim MaxX, MaxY, MinX, MinY As Integer
        Dim TY, TX As Integer
        Dim BaseScreenX As Integer
        Dim BaseScreenY As Integer
        Dim TempVector3 As Vector3
        Dim TempVector32 As Vector3

        ' The window spans 10 cells left and up and 9 right and down; near the low edge the span
        ' shrinks to the base coordinate, e.g. BaseX 5 gives columns 0 to 14.
        If BaseX < 11 Then
            MinX = CInt(BaseX)
        Else
            MinX = 10
        End If
        ' Near the high edge the right span becomes Map.Width - BaseX instead of 9.
        If BaseX > (Map.Width - 10) Then
            MaxX = CInt(Map.Width - BaseX)
        Else
            MaxX = 9
        End If
        If BaseY < 11 Then
            MinY = CInt(Actor.CordY)
        Else
            MinY = 10
        End If
        If BaseY > (Map.Height - 10) Then
            MaxY = CInt(Map.Height - BaseY)
        Else
            MaxY = 9
        End If
        For TX = CInt(BaseX - MinX) To CInt(BaseX + MaxX)
            For TY = CInt(BaseY - MinY) To CInt(BaseY + MaxY)
                If Tile(TX, TY).TileBigExist = True Then
                    ' The flag is set before loading, so a load returning Nothing is not retried
                    ' and the IsNot Nothing test below skips drawing it.
                    If BigTextureLoaded(Tile(TX, TY).TileBig) = False Then
                        BigTextureLoaded(Tile(TX, TY).TileBig) = True
                        BigTexture(Tile(TX, TY).TileBig) = LoadTextures.LoadTextureFromFile("Tiles.gil", Tile(TX, TY).TileBig, 1, 0, False)
                    End If

                    If BigTextureLoaded(Tile(TX, TY).TileBig) = True And BigTexture(Tile(TX, TY).TileBig) IsNot Nothing Then
                        ' Cells are 48 by 32 pixels placed relative to the screen centre; on an
                        ' 800-wide screen the cell one column right of the base lands at 400 + 48
                        ' - 32 = 416.
                        BaseScreenY = CInt(ScreenHeight / 2 + (32 * (TY - BaseY)) - 68 - 18 + 10)
                        BaseScreenX = CInt(ScreenWidth / 2 + (48 * (TX - BaseX)) - 32)
                        If BigTextureLoaded(Tile(TX, TY).TileBig) Then GameSprite.Draw(BigTexture(Tile(TX, TY).TileBig), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(BaseScreenX, BaseScreenY, 0), Color.White)
                    End If
                End If
                ' Small tiles are drawn after the cell's big tile, so they appear on top of it.
                If Tile(TX, TY).TileSmallExist = True Then
                    If SmallTextureLoaded(Tile(TX, TY).TileSmall) = False Then
                        SmallTextureLoaded(Tile(TX, TY).TileSmall) = True
                        SmallTexture(Tile(TX, TY).TileSmall) = LoadTextures.LoadTextureFromFile("SmTiles.gil", Tile(TX, TY).TileSmall, 2, 0, False)
                    End If
                    If SmallTextureLoaded(Tile(TX, TY).TileSmall) = True And SmallTexture(Tile(TX, TY).TileSmall) IsNot Nothing Then
                        BaseScreenY = CInt(ScreenHeight / 2 + (32 * (TY - BaseY)) - 68 - 18 + 10)
                        BaseScreenX = CInt(ScreenWidth / 2 + (48 * (TX - BaseX)) - 32)
                        If SmallTextureLoaded(Tile(TX, TY).TileSmall) Then GameSprite.Draw(SmallTexture(Tile(TX, TY).TileSmall), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(BaseScreenX, BaseScreenY, 0), Color.White)
                    End If
                End If
            Next TY
        Next TX
    End Sub

    ''' <summary>
    ''' Draws the objects (walls, trees, houses) of one row inside the sprite batch the caller has
    ''' open, across the same columns as DrawTiles. Object N of set S is image N of the library
    ''' "Objects" & S, loaded once as library type 3; an object stands on its cell, so its picture
    ''' rises from the cell's lower edge.
    ''' </summary>
    Public Sub DrawObjects(ByVal Row As Long, ByVal BaseX As Single, ByVal BaseY As Single)
        ' Rows outside the map draw nothing, so callers may pass rows beyond the edges.
        If Row < 0 Or Row >= Map.Height Then Exit Sub
        Dim BaseScreenX As Integer
        Dim BaseScreenY As Integer
        ' Columns use the same 10-left, 9-right span as DrawTiles, clamped to 0 through Width - 1.
        For TX As Integer = Math.Max(0, CInt(BaseX) - 10) To Math.Min(Map.Width - 1, CInt(BaseX) + 9)
            Dim Cell As TileType = Tile(TX, CInt(Row))
            If Cell.TileObjectExist Then
                ' The cache is keyed by object number and set, with the same load-once flag as the
                ' tiles.
                If ObjectTextureLoaded(Cell.TileObject, Cell.TileObjectSet) = False Then
                    ObjectTextureLoaded(Cell.TileObject, Cell.TileObjectSet) = True
                    ObjectTexture(Cell.TileObject, Cell.TileObjectSet) = LoadTextures.LoadTextureFromFile("Objects" & Cell.TileObjectSet & ".gil", Cell.TileObject, 3, Cell.TileObjectSet, True)
                End If
                If ObjectTexture(Cell.TileObject, Cell.TileObjectSet) IsNot Nothing Then
                    ' Adding 32 and subtracting the picture height aligns its bottom with the
                    ' cell's lower edge; a 96-pixel-tall object starts 64 pixels above the cell's
                    ' top.
                    BaseScreenY = CInt(ScreenHeight / 2 + (32 * (Row - BaseY)) - 68 - 18 + 10) + 32 - ObjectTextureHeight(Cell.TileObject, Cell.TileObjectSet)
                    BaseScreenX = CInt(ScreenWidth / 2 + (48 * (TX - BaseX)) - 32)
                    GameSprite.Draw(ObjectTexture(Cell.TileObject, Cell.TileObjectSet), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(BaseScreenX, BaseScreenY, 0), Color.White)
                End If
            End If
        Next TX
    End Sub

    ''' <summary>
    ''' Forgets the map the actor leaves (a new map, 131, or a teleport to another map, 185): its
    ''' tiles and collisions, the players, monsters, NPCs and floor items on it and their lights.
    ''' The actor's own light stays.
    ''' </summary>
    Public Sub ClearMap()
        ' Every Tile element returns to its default, so existence and collision flags are false
        ' until LoadMap runs again.
        Array.Clear(Tile, 0, Tile.Length)
        ' Slots 0 to 1000 are marked absent in each table; lights of types 3 to 5 are dropped,
        ' LightTotal falling by one per removed light, and other types remain.
        For I As Integer = 0 To 1000
            Player(I).Exist = False
            Mob(I).Exist = False
            NPC(I).Exist = False
            FloorItem(I).Exist = False
            If LightExist(I) And LightType(I) >= 3 And LightType(I) <= 5 Then
                LightExist(I) = False
                LightTotal -= 1
            End If
        Next
        ' Counts restart at zero since every slot was just marked absent.
        TotalPlayer = 0
        TotalMob = 0
        TotalNPC = 0
        TotalFloorItems = 0
    End Sub
End Module
