' Draws the full-screen background, the blended overlay shown during screen changes, and up to two
' character previews on the selection screen. Each routine loads its texture from a .gil archive
' on first use, raises a loaded flag, and then reuses the cached texture, so each flag and its
' texture slot must stay in step. The routines call GameSprite.Draw with no Begin or End of their
' own, so the caller's sprite pass frames these draws. The two position functions turn a set
' number into a screen offset for DrawCharSel, and the X function moves the second slot right by
' 340 pixels.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirBackground
    Sub DrawBackground()
        Dim Image As Long, X, Y As Integer
        Image = Background

        ' Background values 3, 4 and 5 are never loaded here, so nothing is drawn for them unless
        ' their flag is raised elsewhere. The flag is raised before the load, so each image is
        ' attempted once.
        If Not BackgroundLoaded(Image) And Not Image = 4 And Not Image = 3 And Not Image = 5 Then
            BackgroundLoaded(Image) = True
            ' The archive entry is Image + 1, so background 1 reads entry 2.
            BackgroundTexture(Image) = LoadTextureFromFile("Background.gil", Image + 1, 4)
        End If
        X = 0
        Y = 0
        ' Rectangle.Empty draws the whole texture, placed at the top-left corner with no tint.
        If BackgroundLoaded(Image) Then GameSprite.Draw(BackgroundTexture(Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), Color.White)
    End Sub

    Sub DrawOverlay()
        ' Makes background visible or invisible (ideal for screen transitions)
        If ChangeBackMode = True Then
            If Not OverlayLoaded Then
                OverlayLoaded = True
                ' The overlay always uses entry 3 of the background archive and has a single flag
                ' and texture pair.
                OverlayTexture = LoadTextureFromFile("Background.gil", 3, 4)
            End If
            Dim X2 As Integer = 0
            Dim Y2 As Integer = 0
            ' The colour blend uses the constant blend factor, not the texture alpha: result =
            ' texel × factor + screen × (1 − factor) per channel, so ChangeBackBlend 255 covers
            ' the screen fully and 0 leaves it unchanged.
            D3D.RenderState.AlphaBlendEnable = True

            D3D.RenderState.SourceBlend = Direct3D.Blend.BlendFactor
            D3D.RenderState.DestinationBlend = Direct3D.Blend.InvBlendFactor

            D3D.RenderState.BlendOperation = Direct3D.BlendOperation.Add

            D3D.RenderState.AlphaSourceBlend = Direct3D.Blend.SourceAlpha

            ' ChangeBackBlend must stay within 0–255, or Color.FromArgb throws.
            D3D.RenderState.BlendFactor = Color.FromArgb(0, ChangeBackBlend, ChangeBackBlend, ChangeBackBlend)

            D3D.TextureState(0).AlphaArgument0 = Direct3D.TextureArgument.TFactor

            GameSprite.Draw(OverlayTexture, Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X2, Y2, 0), Color.White)

        End If
    End Sub

    ''' <summary>
    ''' Each set 0–5 has its own X offset, and Types 1 adds 340, e.g. Types 1, Sets 2 gives 85 + 340
    ''' = 425. With any other set and Types 0 the result is Nothing, which becomes 0 when stored in
    ''' an Integer.
    ''' </summary>
    Function FindCharSelPositionX(ByVal Types As Integer, ByVal Sets As Integer)
        Dim X
        If Sets = 0 Then
            X += 71
        ElseIf Sets = 1 Then
            X += 77
        ElseIf Sets = 2 Then
            X += 85
        ElseIf Sets = 3 Then
            X += 65
        ElseIf Sets = 4 Then
            X += 143
        ElseIf Sets = 5 Then
            X += 154
        End If
        If Types = 1 Then
            X += 340
        End If
        Return X

    End Function
    ''' <summary>
    ''' Unlike X, the Y offset ignores Types, so both slots share a row for the same set, e.g. Sets
    ''' 3 gives 52.
    ''' </summary>
    Function FindCharSelPositionY(ByVal Types As Integer, ByVal Sets As Integer)
        Dim Y
        If Sets = 0 Then
            Y += 52
        ElseIf Sets = 1 Then
            Y += 43
        ElseIf Sets = 2 Then
            Y += 58
        ElseIf Sets = 3 Then
            Y += 52
        ElseIf Sets = 4 Then
            Y += 90
        ElseIf Sets = 5 Then
            Y += 90
        End If
        Return Y
    End Function
    ''' <summary>
    ''' The two slots are drawn independently, with textures cached per set and image pair, and each
    ''' set is read from its own CharSel archive.
    ''' </summary>
    Sub DrawCharSel()
        Dim X, Y As Integer
        If CharNewShow1 = True Then
            ' The stone flag overwrites the stored image with 16, so that image persists after the
            ' flag clears.
            If CharNewStone1 = True Then CharNewImage1 = 16
            X = FindCharSelPositionX(0, CharNewSet1)
            Y = FindCharSelPositionY(0, CharNewSet1)
            If Not CharSelLoaded(CharNewSet1, CharNewImage1) Then
                CharSelTexture(CharNewSet1, CharNewImage1) = LoadTextureFromFile("CharSel" & CharNewSet1 & ".gil", CharNewImage1 + 1, 5, CharNewSet1)
                CharSelLoaded(CharNewSet1, CharNewImage1) = True
            End If
            GameSprite.Draw(CharSelTexture(CharNewSet1, CharNewImage1), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), Color.White)
        End If

        If CharNewShow2 = True Then
            If CharNewStone2 = True Then CharNewImage2 = 16
            X = FindCharSelPositionX(1, CharNewSet2)
            Y = FindCharSelPositionY(1, CharNewSet2)
            If Not CharSelLoaded(CharNewSet2, CharNewImage2) Then
                CharSelTexture(CharNewSet2, CharNewImage2) = LoadTextureFromFile("CharSel" & CharNewSet2 & ".gil", CharNewImage2 + 1, 5, CharNewSet2)
                CharSelLoaded(CharNewSet2, CharNewImage2) = True
            End If
            GameSprite.Draw(CharSelTexture(CharNewSet2, CharNewImage2), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), Color.White)
        End If
    End Sub
End Module
