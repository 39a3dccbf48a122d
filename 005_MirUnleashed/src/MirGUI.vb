' Draws the game's sprite-based interface each frame: GUI panels, the spell book, health and mana
' bars over characters, the text overlay box and the minimap. Every texture is loaded on first use
' and kept in a `Variables` array, guarded by a matching Loaded flag. `DrawGUI` draws a range of
' panels through `RenderGUI`, then the minimap, then the focused panel last. `RenderGUI`,
' `DrawTextOverlay` and `DrawMiniMap` open and close their own sprite batches. The bar routines
' and `DrawBookGUI` open none, so they must run inside a batch the caller has already begun.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirGUI
    ''' <summary>
    ''' Draws one row per learned skill in the spell book panel (`GUI(9)`): a frame from `GUI.gil`
    ''' image slot 24, then the skill's icon from `Buttons2.gil`. Nothing is drawn while the panel
    ''' is hidden.
    ''' </summary>
    Public Sub DrawBookGUI()
        Dim Index As Short
        Dim IC As Short
        Dim PosX As Short
        Dim PosY As Short
        Dim rec As Rectangle
        Dim center As Vector3
        Dim Position As Vector3

        If Variables.GUI(9).Visible = False Then Exit Sub

        ' The row position comes from the slot index, not from how many skills were drawn. A slot
        ' with no skill therefore leaves an empty 40-pixel row.
        For Index = 0 To 8
            If Variables.Actor.PlayerSkill(Index).Exist = False Then GoTo NextIndex

            ' The frame texture is loaded once and shared by all rows. The image number passed is
            ' the slot plus one.
            If Variables.GUITextureLoaded(24) = False Then
                Variables.GUITextureLoaded(24) = True
                Variables.GUITexture(24) = LoadTextureFromFile("GUI.gil", 25, 8, 0, False)
            End If

            ' `FindMagicButtonImage` maps the skill type to an icon slot. That slot indexes the
            ' Loaded flag, the texture array and, plus one, the image number in `Buttons2.gil`.
            If Variables.MagicButtonLoaded(FindMagicButtonImage(Variables.Actor.PlayerSkill(Index).Type)) = False Then
                Variables.MagicButtonLoaded(FindMagicButtonImage(Variables.Actor.PlayerSkill(Index).Type)) = True
                Variables.MagicButtonTexture(FindMagicButtonImage(Variables.Actor.PlayerSkill(Index).Type)) = LoadTextureFromFile("Buttons2.gil", FindMagicButtonImage(Variables.Actor.PlayerSkill(Index).Type) + 1, 16, 0, False)
            End If

            'Draw Magic Outline
            PosX = Variables.GUI(9).X + 28
            ' Rows are 40 pixels apart. For slot 2 the frame sits at panel Y + 52 + 80 = Y + 132.
            PosY = Variables.GUI(9).Y + 52 + 40 * Index

            Variables.GameSprite.Draw(Variables.GUITexture(24), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)

            ' The icon sits 36 pixels right of and 4 pixels below its frame. For slot 2 it is at
            ' (X + 64, Y + 136).
            PosX = Variables.GUI(9).X + 64
            PosY = Variables.GUI(9).Y + 56 + 40 * Index

            'Draw Magic Icon
            Variables.GameSprite.Draw(Variables.MagicButtonTexture(FindMagicButtonImage(Variables.Actor.PlayerSkill(Index).Type)), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)

' Target of the skip for empty skill slots; the loop continues with the next index.
NextIndex:
        Next
    End Sub

    ''' <summary>
    ''' Draws the local actor's overhead bars from panels 12, 13 and 14, positioned in screen space
    ''' by subtracting the view origin (`MainPlaceX`/`MainPlaceY`) from the actor's
    ''' `MainLeft`/`MainTop`. `rec` is shared across the three iterations. It starts at zero on each
    ''' call.
    ''' </summary>
    Public Sub DrawActorHeath()
        Dim rec As Rectangle
        Dim PosX As Integer
        Dim PosY As Integer
        Dim center As Vector3
        Dim Position As Vector3
        Dim loopC As Integer

        ' The order 12, 13, 14 matters. Panel 12 is drawn whole first as the backing, then the red
        ' and blue bars are drawn clipped on top of it.
        For loopC = 12 To 14
            'If the texture is not loaded then load it
            If Variables.GUITextureLoaded(Variables.GUI(loopC).Image) = False Then
                Variables.GUITextureLoaded(Variables.GUI(loopC).Image) = True
                Variables.GUITexture(Variables.GUI(loopC).Image) = LoadTextureFromFile("GUI.gil", Variables.GUI(loopC).Image + 1, 8, 0, True)
            End If

            ' Width and height are refreshed from the image on every call, so the panel's size
            ' always follows its current image.
            Variables.GUI(loopC).Width = GUIReturnWidth(Variables.GUI(loopC).Image)
            Variables.GUI(loopC).Height = GUIReturnHeight(Variables.GUI(loopC).Image)

            If loopC = 13 Then
                'Red Bar
                PosX = ((Variables.Actor.MainLeft - Variables.Actor.MainPlaceX) + (Variables.Actor.MainWidth / 6))
                PosY = (Variables.Actor.MainTop - Variables.Actor.MainPlaceY) - 56 - 5
                ' The red bar is 28 pixels at full HP and is clipped by source-rectangle width. HP
                ' 30 of `MaxHP` 100 gives 28 * 0.3 = 8.4, stored as 8. With `MaxHP` 0 the width is
                ' left as it was, which on this path is 0.
                If Variables.Actor.MaxHP <> 0 Then rec.Width = 28 * (Variables.Actor.HP / Variables.Actor.MaxHP)
                rec.Height = 4
            ElseIf loopC = 14 Then
                'Blue Bar
                PosX = ((Variables.Actor.MainLeft - Variables.Actor.MainPlaceX) + (Variables.Actor.MainWidth / 6))
                PosY = (Variables.Actor.MainTop - Variables.Actor.MainPlaceY) - 56 - 2
                rec.Width = 0
                ' `rec.Width` is reset first so a zero `MaxMP` draws nothing rather than reusing
                ' the red width. The blue bar sits 3 pixels below the red one.
                If Variables.Actor.MaxMP <> 0 Then rec.Width = 28 * (Variables.Actor.MP / Variables.Actor.MaxMP)
                rec.Height = 4
            ElseIf loopC = 12 Then
                'Green Bar
                PosX = ((Variables.Actor.MainLeft - Variables.Actor.MainPlaceX) + (Variables.Actor.MainWidth / 6))
                PosY = (Variables.Actor.MainTop - Variables.Actor.MainPlaceY) - 56 - 5

                ' A height of 0 marks this panel to be drawn unclipped with `Rectangle.Empty`
                ' below.
                rec.Height = 0
            End If

            ' Only panel 12 may be drawn unclipped. The other panels always have height 4 on this
            ' path.
            If rec.Height = 0 Then
                If loopC = 12 Then
                    Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(loopC).Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)
                End If
            Else
                Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(loopC).Image), rec, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same layout as `DrawActorHeath`, but for the other player in slot `Index`. It also calls
    ''' `SetBlend(1)` before each bar.
    ''' </summary>
    Public Sub DrawPlayerHeath(ByVal Index As Integer)
        Dim rec As Rectangle
        Dim PosX As Integer
        Dim PosY As Integer
        Dim center As Vector3
        Dim Position As Vector3
        Dim loopC As Integer

        For loopC = 12 To 14
            'If the texture is not loaded then load it
            If Variables.GUITextureLoaded(Variables.GUI(loopC).Image) = False Then
                Variables.GUITextureLoaded(Variables.GUI(loopC).Image) = True
                Variables.GUITexture(Variables.GUI(loopC).Image) = LoadTextureFromFile("GUI.gil", Variables.GUI(loopC).Image + 1, 8, 0, True)
            End If

            Variables.GUI(loopC).Width = GUIReturnWidth(Variables.GUI(loopC).Image)
            Variables.GUI(loopC).Height = GUIReturnHeight(Variables.GUI(loopC).Image)

            ' Called on every iteration, before any draw in the loop.
            SetBlend(1)

            If loopC = 13 Then
                'Red Bar
                PosX = ((Variables.Player(Index).MainLeft - Variables.Player(Index).MainPlaceX) + (Variables.Player(Index).MainWidth / 6))
                PosY = (Variables.Player(Index).MainTop - Variables.Player(Index).MainPlaceY) - 56 - 5
                If Variables.Player(Index).MaxHP <> 0 Then rec.Width = 28 * (Variables.Player(Index).HP / Variables.Player(Index).MaxHP)
                rec.Height = 4
            ElseIf loopC = 14 Then
                'Blue Bar
                PosX = ((Variables.Player(Index).MainLeft - Variables.Player(Index).MainPlaceX) + (Variables.Player(Index).MainWidth / 6))
                PosY = (Variables.Player(Index).MainTop - Variables.Player(Index).MainPlaceY) - 56 - 2
                rec.Width = 0
                If Variables.Player(Index).MaxMP <> 0 Then rec.Width = 28 * (Variables.Player(Index).MP / Variables.Player(Index).MaxMP)
                rec.Height = 4
            ElseIf loopC = 12 Then
                'Green Bar
                PosX = ((Variables.Player(Index).MainLeft - Variables.Player(Index).MainPlaceX) + (Variables.Player(Index).MainWidth / 6))
                PosY = (Variables.Player(Index).MainTop - Variables.Player(Index).MainPlaceY) - 56 - 5

                rec.Height = 0
            End If

            If rec.Height = 0 Then
                If loopC = 12 Then
                    Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(loopC).Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)
                End If
            Else
                Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(loopC).Image), rec, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mob bars use only panels 12 and 13, with no mana bar. They are offset a fixed 10 pixels from
    ''' `MainLeft` instead of a sixth of the width.
    ''' </summary>
    Public Sub DrawMobHeath(ByVal Index As Integer)
        Dim rec As Rectangle
        Dim PosX As Integer
        Dim PosY As Integer
        Dim center As Vector3
        Dim Position As Vector3
        Dim loopC As Integer

        For loopC = 12 To 13
            'If the texture is not loaded then load it
            If Variables.GUITextureLoaded(Variables.GUI(loopC).Image) = False Then
                Variables.GUITextureLoaded(Variables.GUI(loopC).Image) = True
                Variables.GUITexture(Variables.GUI(loopC).Image) = LoadTextureFromFile("GUI.gil", Variables.GUI(loopC).Image + 1, 8, 0, True)
            End If

            Variables.GUI(loopC).Width = GUIReturnWidth(Variables.GUI(loopC).Image)
            Variables.GUI(loopC).Height = GUIReturnHeight(Variables.GUI(loopC).Image)

            If loopC = 13 Then
                'Red bar
                PosX = (Variables.Mob(Index).MainLeft - Variables.Mob(Index).MainPlaceX) + 10
                PosY = (Variables.Mob(Index).MainTop - Variables.Mob(Index).MainPlaceY) - 56 - 5
                ' If `MaxHP` is 0, the width stays at the 28 set for the green bar on the previous
                ' iteration, so the red bar is drawn full.
                If Variables.Mob(Index).MaxHP <> 0 Then rec.Width = 28 * (Variables.Mob(Index).HP / Variables.Mob(Index).MaxHP)
                rec.Height = 4
            ElseIf loopC = 12 Then
                'Green bar
                PosX = (Variables.Mob(Index).MainLeft - Variables.Mob(Index).MainPlaceX) + 10
                PosY = (Variables.Mob(Index).MainTop - Variables.Mob(Index).MainPlaceY) - 56 - 5
                ' Unlike the player bars, the green backing is clipped to the same 28 by 4 area as
                ' the health bar it sits behind.
                rec.Width = 28
                rec.Height = 4
            End If

            Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(loopC).Image), rec, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)
        Next
    End Sub

    ''' <summary>
    ''' Draws the tooltip-style text box from panel 15 when `Variables.TextOverlay` is set: a
    ''' blended background, then the text at full blend, then a one-pixel black border.
    ''' </summary>
    Public Sub DrawTextOverlay()
        Dim loopC As Integer
        Dim NumD As Short
        Dim rec As Rectangle
        Dim Index As Integer
        Dim PosX As Integer
        Dim PosY As Integer
        Dim center As Vector3
        Dim Position As Vector3

        Index = 15

        ' Runs before `TextOverlay` and the overlay fields are read, so the box reflects its
        ' result for this frame.
        Call CheckForTextOverlay()

        If Variables.TextOverlay = True Then
            If Variables.GUITextureLoaded(Variables.GUI(Index).Image) = False Then
                Variables.GUITextureLoaded(Variables.GUI(Index).Image) = True
                Variables.GUITexture(Variables.GUI(Index).Image) = LoadTextureFromFile("GUI.gil", Variables.GUI(Index).Image + 1, 8, 0, True)
            End If

            Variables.GUI(Index).Width = GUIReturnWidth(Variables.GUI(Index).Image)
            Variables.GUI(Index).Height = GUIReturnHeight(Variables.GUI(Index).Image)

            ' The background gets its own batch so its blend level (0.6 for type 0, 0.9 otherwise)
            ' does not apply to the text drawn in the next batch.
            Variables.GameSprite.Begin(SpriteFlags.AlphaBlend)

            If Variables.TextOverlayType = 0 Then
                Call SetBlend(0.6)
            Else
                Call SetBlend(0.9)
            End If

            PosX = Variables.TextOverlayX
            PosY = Variables.TextOverlayY

            ' Counts the non-empty entries among the 11 text slots. That count sets the box height
            ' and is passed to `DrawOverlayText`.
            For loopC = 0 To 10
                If Variables.TextOverlayText(loopC) <> "" Then NumD += 1
            Next

            ' A single line sizes the box to the measured width of slot 0 plus 2 pixels. Several
            ' lines use a fixed width: 160 for type 0, 210 otherwise.
            If NumD = 1 Then
                Dim width As Integer = FindTextWidth(Variables.TextOverlayText(0), Variables.TempText.Size9.SystemBold)
                rec.Width = width + 2
            ElseIf Variables.TextOverlayType = 0 Then
                rec.Width = 160
            Else
                rec.Width = 210
            End If

            ' There are 14 pixels per line plus 10 of padding. Three lines give 4 + 42 + 6 = 52.
            rec.Height = 4 + 14 * NumD + 6

            If NumD <> 0 Then Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(Index).Image), rec, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)

            Variables.GameSprite.End()

            Variables.GameSprite.Begin(SpriteFlags.AlphaBlend)

            Call SetBlend(1)

            If NumD <> 0 Then Call DrawOverlayText(NumD)

            Variables.GameSprite.End()

            ' The border is drawn after the sprite batch has ended, around the same rectangle as
            ' the background. With no lines, nothing at all is drawn.
            If NumD <> 0 Then Call DrawBox(PosX, PosX + rec.Width, PosY, PosY + rec.Height, 1, Color.Black)
        End If
    End Sub

    ''' <summary>
    ''' Draws panels `StartIndex` through `EndIndex`, then the minimap, then the focused panel
    ''' (`GUIOnTop`) last so it covers everything else. A `GUIOnTop` of 0 means no focused panel, so
    ''' panel 0 cannot be raised this way.
    ''' </summary>
    Public Sub DrawGUI(ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByVal UseAlpha As Boolean)
        Dim loopC As Integer

        For loopC = StartIndex To EndIndex
            ' The focused panel is skipped here so it is drawn only once, in the top layer.
            If loopC <> Variables.GUIOnTop Or Variables.GUIOnTop = 0 Then
                Call RenderGUI(loopC, UseAlpha)
            End If
        Next

        Call DrawMiniMap()

        'Draw the top layer
        If Variables.GUIOnTop <> 0 Then
            RenderGUI(Variables.GUIOnTop, UseAlpha)
        End If
    End Sub

    ''' <summary>
    ''' Draws one panel, applying per-panel image, position and fade rules, then its items and text.
    ''' It opens its own alpha batch only when `UseAlpha` is True. Otherwise the draws go into
    ''' whatever batch is already open.
    ''' </summary>
    Public Sub RenderGUI(ByVal I As Integer, ByVal UseAlpha As Boolean)
        Dim PosX As Integer
        Dim PosY As Integer
        Dim rec As Rectangle
        Dim center As Vector3
        Dim Position As Vector3

        ' Normal panels must exist, be visible and match the current `Screen` and `Background`.
        ' Panel 100 ignores those fields and shows only while `InfoBoxShow` is set and
        ' `ChangeBackMode` is off.
        If (Variables.GUI(I).Exist = True And Variables.GUI(I).Visible = True And Variables.Screen = Variables.GUI(I).Screen And Variables.Background = Variables.GUI(I).Background And I <> 100) Or (I = 100 And Variables.InfoBoxShow = True And Variables.ChangeBackMode = False) Then
            PosX = Variables.GUI(I).X
            PosY = Variables.GUI(I).Y

            ' The extended chat box switches image and is drawn 129 pixels higher (-156 + 16 + 11)
            ' and 1 pixel right. The stored X and Y are left unchanged.
            If I = 3 And Variables.ChatExtended = True Then
                'expand textbox
                Variables.GUI(I).Image = 6
                PosY = PosY - 156 + 16 + 11
                PosX = PosX + 1
            ElseIf I = 3 And Variables.ChatExtended = False Then
                Variables.GUI(I).Image = 5
            End If

            ' Panel 4's stored position is overwritten from `CharNewState`: X 416 for state 1, X
            ' 77 for state 0, and Y 16 either way. `PosX`/`PosY` are then re-read from it.
            If Variables.CharNewState = 1 And I = 4 Then
                Variables.GUI(4).Y = 16
                Variables.GUI(4).X = 416
            ElseIf Variables.CharNewState = 0 And I = 4 Then
                Variables.GUI(4).Y = 16
                Variables.GUI(4).X = 77
            End If

            If I = 4 Then
                PosX = Variables.GUI(4).X
                PosY = Variables.GUI(4).Y
            End If

            ' Panel 10's image follows the actor's gender. Any other gender value keeps the
            ' current image.
            If I = 10 Then
                If Variables.Actor.Gender = clsPlayer.Genders.Male Then
                    Variables.GUI(10).Image = 13
                ElseIf Variables.Actor.Gender = clsPlayer.Genders.Female Then
                    Variables.GUI(10).Image = 14
                End If
            End If

            ' The image may have just been changed above, so the lazy load is checked after those
            ' changes.
            If Variables.GUITextureLoaded(Variables.GUI(I).Image) = False Then
                Variables.GUITextureLoaded(Variables.GUI(I).Image) = True
                Variables.GUITexture(Variables.GUI(I).Image) = LoadTextureFromFile("GUI.gil", Variables.GUI(I).Image + 1, 8, 0, True)
            End If

            Variables.GUI(I).Width = GUIReturnWidth(Variables.GUI(I).Image)
            Variables.GUI(I).Height = GUIReturnHeight(Variables.GUI(I).Image)

            ' An unfocused panel fades by 0.01 per draw down to 0.6, and the focused one rises by
            ' 0.01 up to 0.95. From 1.0 an unfocused panel needs about 40 frames to settle. Panels
            ' 0, 6, 7 and 21 always stay at 1.
            If Variables.GUIOnTop <> I And I <> 0 And I <> 6 And I <> 7 And I <> 21 Then
                If Variables.GUI(I).Fade > 0.61 Then
                    Variables.GUI(I).Fade = Variables.GUI(I).Fade - 0.01
                Else
                    Variables.GUI(I).Fade = 0.6
                End If
            ElseIf Variables.GUIOnTop = I And I <> 0 And I <> 6 And I <> 7 And I <> 21 Then
                If Variables.GUI(I).Fade < 0.95 Then
                    Variables.GUI(I).Fade = Variables.GUI(I).Fade + 0.01
                Else
                    Variables.GUI(I).Fade = 0.95
                End If
            Else
                Variables.GUI(I).Fade = 1
            End If

            ' `SetBlend` must follow `Begin` so the fade applies inside this panel's batch.
            If UseAlpha = True Then
                Variables.GameSprite.Begin(SpriteFlags.AlphaBlend)
            End If

            If UseAlpha = True Then
                Call SetBlend(Variables.GUI(I).Fade)
            End If

            ' In ghost form panels 6 and 7 skip the bar branches and fall through to the unclipped
            ' draw.
            If I = 6 And (Not Variables.Actor.GhostForm) Then
                'red bar
                If Variables.Actor.IsDead = True Then Variables.Actor.HP = 0

                If Variables.Actor.HP < 0 Then Variables.Actor.HP = 0

                ' The HP bar is 180 pixels wide at full health. HP 50 of 200 clips it to 45
                ' pixels. Dead or negative HP is forced to 0 in the actor's own data, not just in
                ' the drawing.
                If Variables.Actor.MaxHP <> 0 Then rec.Width = 180 * (Variables.Actor.HP / Variables.Actor.MaxHP)
                rec.Height = 12
            ElseIf I = 7 And (Not Variables.Actor.GhostForm) Then
                'blue bar
                If Variables.Actor.MP < 0 Then Variables.Actor.MP = 0

                If Variables.Actor.MaxMP <> 0 Then rec.Width = 180 * (Variables.Actor.MP / Variables.Actor.MaxMP)
                rec.Height = 12
            ElseIf I = 21 Then
                'exp bar
                If Variables.Actor.Exp < 0 Then Variables.Actor.Exp = 0

                ' The experience bar spans 698 pixels. Exp 300 of 1000 gives 209.4, stored as 209.
                If Variables.Actor.MaxExp <> 0 Then rec.Width = 698 * (Variables.Actor.Exp / Variables.Actor.MaxExp)
                rec.Height = 4
            Else
                rec.Height = 0
            End If

            If rec.Height = 0 Then
                ' Unclipped panels are drawn whole. Panels 16 and 17 are drawn only in ghost form.
                If (I <> 16 And I <> 17 And (Not Variables.Actor.GhostForm)) Or Variables.Actor.GhostForm = True Then
                    Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(I).Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)
                End If
            Else
                Variables.GameSprite.Draw(Variables.GUITexture(Variables.GUI(I).Image), rec, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)
            End If

            ' Items and text are drawn after the panel image and before the batch closes, so they
            ' sit on top with the same blend.
            Call RenderGUIItems(I)
            Call RenderGUIText(I)

            If UseAlpha = True Then
                Variables.GameSprite.End()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a 140 by 140 window of the map's minimap image at screen (660, 0), centred on the
    ''' actor. Player, mob and NPC markers are drawn over it, and the actor's own marker is drawn
    ''' last.
    ''' </summary>
    Public Sub DrawMiniMap()
        Dim loopC As Integer
        Dim MinX As Single
        Dim MinY As Single
        Dim X As Single
        Dim Y As Single
        Dim CordX As Single
        Dim CordY As Single
        Dim PosX As Single
        Dim PosY As Single
        Dim rec As Rectangle
        Dim X2 As Integer
        Dim Y2 As Integer
        Dim center As Vector3
        Dim Position As Vector3

        Dim rX As Short
        Dim rY As Short
        Dim rC As Integer

        ' Option 0 hides the minimap. Option 1 draws it at blend 1, and any other value at 0.5.
        If Variables.Map.MiniMapOption = 0 Then
            Exit Sub
        End If

        'load the MiniMap
        If Variables.MinimapTextureLoaded(Variables.Map.MiniMap) = False Then
            ' Minimap images are cached per `MiniMap` number. The image number passed is that
            ' number plus one.
            Variables.MinimapTextureLoaded(Variables.Map.MiniMap) = True
            Variables.MinimapTexture(Variables.Map.MiniMap) = LoadTextureFromFile("mmap.gil", Variables.Map.MiniMap + 1, 20, 0, True)
        End If

        ' `W * (70 / W)` reduces to 70, so the window's left edge is the actor's minimap X minus
        ' 70. A 400-pixel minimap of a 200-wide map with the actor at X 50 gives 100 - 70 = 30.
        rec.X = CInt(MinimapReturnWidth(Variables.Map.MiniMap) * (Variables.Actor.X / Variables.Map.Width) - MinimapReturnWidth(Variables.Map.MiniMap) * (70 / MinimapReturnWidth(Variables.Map.MiniMap)))
        rec.Y = CInt(MinimapReturnHeight(Variables.Map.MiniMap) * (Variables.Actor.Y / Variables.Map.Height) - MinimapReturnHeight(Variables.Map.MiniMap) * (70 / MinimapReturnHeight(Variables.Map.MiniMap)))

        ' Near the top or left edge the window is clamped to 0. The negative overshoot is kept in
        ' `rX`/`rY` so the markers shift to match the unscrolled image.
        If rec.X < 0 Then
            rX = rec.X
            rec.X = 0
        End If

        If rec.Y < 0 Then
            rY = rec.Y
            rec.Y = 0
        End If

        rec.Width = 140
        rec.Height = 140

        X2 = 660
        Y2 = 0

        Variables.GameSprite.Begin(SpriteFlags.AlphaBlend)

        If Variables.Map.MiniMapOption = 1 Then
            SetBlend(1)
        Else
            SetBlend(0.5)
        End If

        Variables.GameSprite.Draw(Variables.MinimapTexture(Variables.Map.MiniMap), rec, New Vector3(0, 0, 0), New Vector3(X2, Y2, 0), System.Drawing.Color.White)

        'Load minimap Item textures
        If Variables.MinimapItemsTextureLoaded(0) = False Then
            ' The five 3-by-3 marker textures are read from `Data\4.bmp` to `Data\8.bmp` beside
            ' the executable, once each. Slot 0 is used for the actor, 1 for players, 3 for mobs
            ' and 4 for NPCs.
            Variables.MinimapItemsTextureLoaded(0) = True
            Variables.MinimapItemsTexture(0) = TextureLoader.FromFile(Variables.D3D, My.Application.Info.DirectoryPath & "\Data\4.bmp", 3, 3, 1, Usage.RenderTarget, Microsoft.DirectX.Direct3D.Format.A8B8G8R8, Pool.Default, Filter.None, Filter.None, 1)
        End If

        If Variables.MinimapItemsTextureLoaded(1) = False Then
            Variables.MinimapItemsTextureLoaded(1) = True
            Variables.MinimapItemsTexture(1) = TextureLoader.FromFile(Variables.D3D, My.Application.Info.DirectoryPath & "\Data\5.bmp", 3, 3, 1, Usage.RenderTarget, Microsoft.DirectX.Direct3D.Format.A8B8G8R8, Pool.Default, Filter.None, Filter.None, 1)
        End If

        If Variables.MinimapItemsTextureLoaded(2) = False Then
            Variables.MinimapItemsTextureLoaded(2) = True
            Variables.MinimapItemsTexture(2) = TextureLoader.FromFile(Variables.D3D, My.Application.Info.DirectoryPath & "\Data\6.bmp", 3, 3, 1, Usage.RenderTarget, Microsoft.DirectX.Direct3D.Format.A8B8G8R8, Pool.Default, Filter.None, Filter.None, 1)
        End If

        If Variables.MinimapItemsTextureLoaded(3) = False Then
            Variables.MinimapItemsTextureLoaded(3) = True
            Variables.MinimapItemsTexture(3) = TextureLoader.FromFile(Variables.D3D, My.Application.Info.DirectoryPath & "\Data\7.bmp", 3, 3, 1, Usage.RenderTarget, Microsoft.DirectX.Direct3D.Format.A8B8G8R8, Pool.Default, Filter.None, Filter.None, 1)
        End If

        If Variables.MinimapItemsTextureLoaded(4) = False Then
            Variables.MinimapItemsTextureLoaded(4) = True
            Variables.MinimapItemsTexture(4) = TextureLoader.FromFile(Variables.D3D, My.Application.Info.DirectoryPath & "\Data\8.bmp", 3, 3, 1, Usage.RenderTarget, Microsoft.DirectX.Direct3D.Format.A8B8G8R8, Pool.Default, Filter.None, Filter.None, 1)
        End If

        'draw items
        MinX = MinimapReturnWidth(Variables.Map.MiniMap) * (Variables.Actor.X / Variables.Map.Width)
        ' `MinX`/`MinY` are the actor's position in minimap pixels. Every marker is placed by its
        ' offset from this point.
        MinY = MinimapReturnHeight(Variables.Map.MiniMap) * (Variables.Actor.Y / Variables.Map.Height)

        '=========
        'Draw User
        '=========
        For loopC = 0 To 1000
            If Variables.Player(loopC).Exist = True Then
                'find the user
                X = MinimapReturnWidth(Variables.Map.MiniMap) * (Variables.Player(loopC).X / Variables.Map.Width)
                Y = MinimapReturnHeight(Variables.Map.MiniMap) * (Variables.Player(loopC).Y / Variables.Map.Height)

                ' A marker is drawn at screen point (729, 69) plus its minimap offset from the
                ' actor plus any clamp overshoot. With the actor at minimap X 30, `rX` is -40, so
                ' the actor's own marker lands at 689.
                PosX = CInt(729 + rX + (X - MinX))
                PosY = CInt(69 + rY + (Y - MinY))

                Variables.GameSprite.Draw(Variables.MinimapItemsTexture(1), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)

                rC += 1
            End If

            ' The scan stops once as many players have been drawn as `TotalPlayer`. The check runs
            ' after each slot, so with a total of 0 only slot 0 is examined.
            If rC = Variables.TotalPlayer Then
                Exit For
            End If
        Next

        '=======
        'Draw Mobs
        '=======
        rC = 0
        For loopC = 0 To 1000
            If Variables.Mob(loopC).Exist = True Then
                'find the mob
                X = MinimapReturnWidth(Variables.Map.MiniMap) * (Variables.Mob(loopC).X / Variables.Map.Width)
                Y = MinimapReturnHeight(Variables.Map.MiniMap) * (Variables.Mob(loopC).Y / Variables.Map.Height)

                PosX = CInt(729 + rX + (X - MinX))
                PosY = CInt(69 + rY + (Y - MinY))

                Variables.GameSprite.Draw(Variables.MinimapItemsTexture(3), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)

                rC += 1
            End If

            If rC = Variables.TotalMob Then
                Exit For
            End If
        Next

        '=======
        'Draw NPCs
        '=======
        rC = 0
        For loopC = 0 To 1000
            If Variables.NPC(loopC).Exist = True Then
                'find the NPC
                CordX = MinimapReturnWidth(Variables.Map.MiniMap) * (Variables.NPC(loopC).CordX / Variables.Map.Width)
                ' NPC markers are placed from `CordX`/`CordY` rather than `X`/`Y`.
                CordY = MinimapReturnHeight(Variables.Map.MiniMap) * (Variables.NPC(loopC).CordY / Variables.Map.Height)

                PosX = CInt(729 + rX + (CordX - MinX))
                PosY = CInt(69 + rY + (CordY - MinY))

                Variables.GameSprite.Draw(Variables.MinimapItemsTexture(4), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)

                rC += 1
            End If

            If rC = Variables.TotalNPC Then
                Exit For
            End If
        Next

        ' The actor's marker is drawn last, so it stays visible above the other markers.
        PosX = 729 + rX
        PosY = 69 + rY

        'draw me
        Variables.GameSprite.Draw(Variables.MinimapItemsTexture(0), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(PosX, PosY, 0), System.Drawing.Color.White)

        Variables.GameSprite.End()
    End Sub

    ''' <summary>
    ''' Draws the overhead bars for the actor, each living player and each living mob. The actor's
    ''' bars are skipped in ghost form or when dead.
    ''' </summary>
    Public Sub DrawBars()
        Dim loopC As Integer
        Dim PlayerCount As Integer

        If Variables.Actor.GhostForm = False And Variables.Actor.IsDead = False Then Call DrawActorHeath()

        'Player Heath
        For loopC = 0 To 1000
            If Variables.Player(loopC).IsDead = False And Variables.Player(loopC).Exist = True Then
                Call DrawPlayerHeath(loopC)
                PlayerCount += 1
            End If

            ' Only living, existing players are counted toward `TotalPlayer` before the scan stops
            ' early. The mob scan below does the same with `TotalMob`.
            If PlayerCount = Variables.TotalPlayer Then Exit For
        Next

        'mob heath
        PlayerCount = 0
        For loopC = 0 To 1000
            If Variables.Mob(loopC).IsDead = False And Variables.Mob(loopC).Exist = True Then
                Call DrawMobHeath(loopC)
                PlayerCount += 1
            End If

            If PlayerCount = Variables.TotalMob Then Exit For
        Next
    End Sub
End Module
