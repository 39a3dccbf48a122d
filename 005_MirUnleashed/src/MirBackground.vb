' Draws fixed screen layers through the shared sprite batch: a background, a blended overlay and
' up to two character-selection images. Each texture loads from its .gil file on first use and is
' cached in an array beside a loaded flag. The position helpers turn a set number into screen
' coordinates for the selection images.
Imports Microsoft.DirectX

Module MirBackground
    Public Sub DrawBackground()
        Dim BackNumber As Long = Background
        ' Numbers 3, 4 and 5 never load here and draw only if their flag is set elsewhere; others
        ' load image BackNumber + 1, e.g. background 2 uses image 3.
        If (BackgroundLoaded(BackNumber) = False) And BackNumber <> 4 And BackNumber <> 3 And BackNumber <> 5 Then
            BackgroundLoaded(BackNumber) = True
            BackgroundTexture(BackNumber) = LoadTextureFromFile("Background.gil", BackNumber + 1, 4, 0, False)
        End If

        Dim x As Integer = 0
        Dim y As Integer = 0

        If BackgroundLoaded(BackNumber) = True Then
            ' Rectangle.Empty draws the whole texture, with its top-left corner at the screen
            ' origin.
            GameSprite.Draw(BackgroundTexture(BackNumber), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(x, y, 0), Color.White)
        End If
    End Sub
    Public Sub DrawOverlay()
        If ChangeBackMode = True Then
            If OverlayLoaded = False Then
                OverlayLoaded = True
                OverlayTexture = LoadTextureFromFile("Background.gil", 3, 4, 0, False)
            End If
            Dim x As Integer = 0
            Dim y As Integer = 0

            D3D.RenderState.AlphaBlendEnable = True
            ' The overlay is scaled by the grey blend factor and the screen by its inverse, so
            ' ChangeBackBlend 0 keeps the background and 255 shows only the overlay.
            D3D.RenderState.SourceBlend = Direct3D.Blend.BlendFactor
            D3D.RenderState.DestinationBlend = Direct3D.Blend.InvBlendFactor
            D3D.RenderState.BlendOperation = Direct3D.BlendOperation.Add
            D3D.RenderState.AlphaSourceBlend = Direct3D.Blend.SourceAlpha
            D3D.RenderState.BlendFactor = Color.FromArgb(0, ChangeBackBlend, ChangeBackBlend, ChangeBackBlend)
            D3D.TextureState(0).AlphaArgument0 = Direct3D.TextureArgument.TextureColor
            GameSprite.Draw(OverlayTexture, Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(x, y, 0), Color.White)
        End If
    End Sub

    ''' <summary>
    ''' With no declared type the result starts as Nothing, which += treats as 0, so a set outside 0
    ''' to 5 gives 0; Types 1 adds 340, e.g. set 4 gives 483.
    ''' </summary>
    Public Function FindCharSelPositionX(ByVal Types As Integer, ByVal Sets As Integer)
        If Sets = 0 Then FindCharSelPositionX += 71
        If Sets = 1 Then FindCharSelPositionX += 77
        If Sets = 2 Then FindCharSelPositionX += 85
        If Sets = 3 Then FindCharSelPositionX += 65
        If Sets = 4 Then FindCharSelPositionX += 143
        If Sets = 5 Then FindCharSelPositionX += 154
        If Types = 1 Then FindCharSelPositionX += 340
    End Function
    Public Function FindCharSelPositionY(ByVal Types As Integer, ByVal Sets As Integer)
        If Sets = 0 Then FindCharSelPositionY += 52
        If Sets = 1 Then FindCharSelPositionY += 43
        If Sets = 2 Then FindCharSelPositionY += 58
        If Sets = 3 Then FindCharSelPositionY += 52
        If Sets = 4 Then FindCharSelPositionY += 90
        If Sets = 5 Then FindCharSelPositionY += 90
        ' Types changes nothing here, so both slots share one height.
        If Types = 1 Then
        End If
    End Function

    Public Sub DrawCharSel()
        If CharNewShow1 = True Then
            ' The stored image number is overwritten, so it remains 16 unless other code resets
            ' it.
            If CharNewStone1 = True Then CharNewImage1 = 16
            Dim x As Integer = FindCharSelPositionX(0, CharNewSet1)
            Dim y As Integer = FindCharSelPositionY(0, CharNewSet1)
            ' Cached per set and image, e.g. set 2, image 5 loads image 6 of CharSel2.gil.
            If CharSelLoaded(CharNewSet1, CharNewImage1) = False Then
                CharSelTexture(CharNewSet1, CharNewImage1) = LoadTextureFromFile("CharSel" & CharNewSet1 & ".gil", CharNewImage1 + 1, 5, CharNewSet1, False)
                CharSelLoaded(CharNewSet1, CharNewImage1) = True
            End If
            GameSprite.Draw(CharSelTexture(CharNewSet1, CharNewImage1), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(x, y, 0), Color.White)

        End If
        If CharNewShow2 = True Then
            If CharNewStone2 = True Then CharNewImage2 = 16
            Dim x As Integer = FindCharSelPositionX(1, CharNewSet2)
            Dim y As Integer = FindCharSelPositionY(1, CharNewSet2)
            If CharSelLoaded(CharNewSet2, CharNewImage2) = False Then
                CharSelTexture(CharNewSet2, CharNewImage2) = LoadTextureFromFile("CharSel" & CharNewSet2 & ".gil", CharNewImage2 + 1, 5, CharNewSet2, False)
                CharSelLoaded(CharNewSet2, CharNewImage2) = True
            End If
            GameSprite.Draw(CharSelTexture(CharNewSet2, CharNewImage2), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(x, y, 0), Color.White)

        End If
    End Sub

End Module
