' Manages spell effects. AddMagic claims a free slot in the shared Magic array, keeps TotalMagic
' in step and attaches an engine light when asked, and RemoveMagic undoes both. The Make helpers
' play a sound and add a fixed frame range from magic file 0 or 1, picking the range by direction
' (0 to 7) for directional effects. DrawLayers calls DrawMagic for each live slot on a drawn row;
' it pins following effects to their target, lazily loads the current frame's texture and draws it
' relative to the actor. Two further routines draw an overlay on characters whose look value is 18
' to 21.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirMagic

    ''' <summary>
    ''' Screen position shared by both overlay routines; it is overwritten on every draw and carries
    ''' nothing between calls.
    ''' </summary>
    Private TempX As Integer
    Private TempY As Integer

    ''' <summary>
    ''' The actor always sits at screen centre, so only the per-frame offsets move this overlay.
    ''' Nothing is loaded or drawn unless ActorLook is 18 to 21.
    ''' </summary>
    Public Sub DrawActorHumEffect(ByVal Image As Integer)
        Dim Ok As Boolean

        If Engine.ActorLook >= 18 And Engine.ActorLook < 22 Then
            ' Rebases the image number to index the overlay arrays; Image is ByVal, so the caller
            ' keeps its value.
            Image = Image - 10800
            ' The flag is set before loading, so each frame is requested from the file at most
            ' once, at one-based index Image + 1.
            If HumEffectLoaded(Image) = False Then
                HumEffectLoaded(Image) = True
                HumEffectTexture(Image) = LoadTextureFromFile("HumEffect.gil", Image + 1, 10, 0, True)
            End If
            Ok = True
        End If

        If Ok = True Then
            GameSprite.Begin(SpriteFlags.AlphaBlend)
            ' Set after Begin so they override the sprite's alpha blending: the source, weighted
            ' by its own colour, is added to what is already drawn.
            D3D.RenderState.SourceBlend = Blend.SourceColor
            D3D.RenderState.DestinationBlend = Blend.One
            ' With ScreenWidth 800 and offset 0 this gives 370; the Single result is rounded into
            ' the Integer field.
            TempX = ScreenWidth / 2 - 30.0 + HumEffectReturnOffsetX(Image)
            ' With ScreenHeight 600 and offset 0 this gives 228.
            TempY = ScreenHeight / 2 - 48.0 - 24.0 + HumEffectReturnOffsetY(Image)

            If HumEffectLoaded(Image) = True Then
                GameSprite.Draw(HumEffectTexture(Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(TempX, TempY, 0), Color.White)
            End If
            GameSprite.End()
        End If
    End Sub


    ''' <summary>
    ''' Same as the actor version, but placed relative to the base tile: each tile is 48 pixels wide
    ''' (32 × 1.5) and 32 high.
    ''' </summary>
    Public Sub DrawPlayerHumEffect(ByVal Index As Integer, ByVal Image As Integer, ByVal BaseX As Single, ByVal BaseY As Single)
        Dim Ok As Boolean

        If Engine.PlayerLook(Index) >= 18 And Engine.PlayerLook(Index) < 22 Then
            Image = Image - 10800
            If HumEffectLoaded(Image) = False Then
                HumEffectLoaded(Image) = True
                HumEffectTexture(Image) = LoadTextureFromFile("HumEffect.gil", Image + 1, 10, 0, True)
            End If
            Ok = True
        End If

        If Ok = True Then
            GameSprite.Begin(SpriteFlags.AlphaBlend)
            D3D.RenderState.SourceBlend = Blend.SourceColor
            D3D.RenderState.DestinationBlend = Blend.One
            ' A player 2 tiles right of BaseX lands 96 pixels right of the centred position.
            TempX = ScreenWidth / 2 + 32.0F * 1.5F * (Player(Index).CordX - BaseX) - 30 + HumEffectReturnOffsetX(Image)
            TempY = ScreenHeight / 2 + 32.0F * (Player(Index).CordY - BaseY) - 48 - 24 + HumEffectReturnOffsetY(Image)
            If HumEffectLoaded(Image) = True Then
                GameSprite.Draw(HumEffectTexture(Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(TempX, TempY, 0), Color.White)
            End If
            GameSprite.End()

        End If
    End Sub

    ''' <summary>
    ''' Draws one spell frame inside the sprite batch the caller has already begun; Animation is
    ''' read but not advanced here.
    ''' </summary>
    Public Sub DrawMagic(ByVal Index As Integer)
        Dim BaseX As Single = Actor.CordX
        Dim BaseY As Single = Actor.CordY
        Dim CurrentFrame As Integer
        Dim TempXX As Integer
        Dim TempYY As Integer


        ' Following effects are re-pinned on every draw. The actor is checked first, then an
        ' existing player found through PlayerGameIndex, then a monster found through
        ' MobGameIndex. Only the first matching branch applies, and unlinked effects keep the
        ' position AddMagic gave them.
        If Magic(Index).FollowPlayer = True And Magic(Index).FollowPlayerID = Actor.PlayerID Then
            Magic(Index).X = Actor.X
            Magic(Index).Y = Actor.Y
            Magic(Index).CordX = Actor.CordX
            Magic(Index).CordY = Actor.CordY
        ElseIf Magic(Index).FollowPlayer = True And Player(PlayerGameIndex(Magic(Index).FollowPlayerID)).Exist Then
            Magic(Index).X = Player(PlayerGameIndex(Magic(Index).FollowPlayerID)).X
            Magic(Index).Y = Player(PlayerGameIndex(Magic(Index).FollowPlayerID)).Y
            Magic(Index).CordX = Player(PlayerGameIndex(Magic(Index).FollowPlayerID)).CordX
            Magic(Index).CordY = Player(PlayerGameIndex(Magic(Index).FollowPlayerID)).CordY
        ElseIf Magic(Index).FollowMob = True Then
            Magic(Index).X = Mob(MobGameIndex(Magic(Index).FollowMobID)).X
            Magic(Index).Y = Mob(MobGameIndex(Magic(Index).FollowMobID)).Y
            Magic(Index).CordX = Mob(MobGameIndex(Magic(Index).FollowMobID)).CordX
            Magic(Index).CordY = Mob(MobGameIndex(Magic(Index).FollowMobID)).CordY
        End If

        ' Animation counts frames from StartFrame: StartFrame 1191 with Animation 3 shows frame
        ' 1194.
        CurrentFrame = Magic(Index).StartFrame + Magic(Index).Animation
        ' DrawLayers opens the magic batch without SetBlend, so these states give every effect the
        ' same additive blend as the overlays.
        D3D.RenderState.SourceBlend = Blend.SourceColor
        D3D.RenderState.DestinationBlend = Blend.One

        ' The cache is keyed by file and frame, and the flag is set first so each frame loads at
        ' most once. For MagicFile 1 it loads from Magic1.gil, at one-based index CurrentFrame +
        ' 1.
        If MagicTextureLoaded(Magic(Index).MagicFile, CurrentFrame) = False Then
            MagicTextureLoaded(Magic(Index).MagicFile, CurrentFrame) = True
            MagicTexture(Magic(Index).MagicFile, CurrentFrame) = LoadTextureFromFile("Magic" & CStr(Magic(Index).MagicFile) & ".gil", CurrentFrame + 1, 13, Magic(Index).MagicFile, True)
        End If

        ' Uses the same tile-to-pixel mapping as the player overlay, measured from the actor's
        ' tile.
        TempXX = ScreenWidth / 2 + 32.0F * 1.5F * (Magic(Index).CordX - BaseX) - 30 + MagicReturnOffsetX(Magic(Index).MagicFile, CurrentFrame)
        ' The vertical constants net to -77: with ScreenHeight 600, the actor's row and offset 0,
        ' TempYY is 223.
        TempYY = ScreenHeight / 2 + 32.0F * (Magic(Index).CordY - BaseY) - 38.0 - 37.0 + MagicReturnOffsetY(Magic(Index).MagicFile, CurrentFrame) + 8 - 10

        If MagicTextureLoaded(Magic(Index).MagicFile, CurrentFrame) = True Then
            GameSprite.Draw(MagicTexture(Magic(Index).MagicFile, CurrentFrame), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(TempXX, TempYY, 0), Color.White)
        End If

    End Sub

    ''' <summary>
    ''' Takes the lowest free slot among 0 to 1000; when all are in use, the effect is dropped
    ''' without notice.
    ''' </summary>
    Public Sub AddMagic(ByVal MagicFile As Short, ByVal MagicStart As Integer, ByVal MagicEnd As Integer, ByVal CordX As Short, ByVal CordY As Short, ByVal LinkedToPlayer As Boolean, ByVal LinkedToMob As Boolean, ByVal LinkedToPlayerID As Integer, ByVal LinkedToMobID As Integer, ByVal MagicLight As Short, ByVal TickMiss As Short, Optional ByVal SpecialType As Integer = 0)
        Dim CurrentIndex As Integer

        For CurrentIndex = 0 To 1000
            If Magic(CurrentIndex).Exist = False Then
                Magic(CurrentIndex).Exist = True
                Magic(CurrentIndex).TickMiss = TickMiss
                Magic(CurrentIndex).CordX = CordX
                Magic(CurrentIndex).CordY = CordY
                ' Both position pairs start at the given tile; following effects overwrite them on
                ' each draw.
                Magic(CurrentIndex).X = CordX
                Magic(CurrentIndex).Y = CordY
                Magic(CurrentIndex).EndFrame = MagicEnd
                Magic(CurrentIndex).StartFrame = MagicStart
                Magic(CurrentIndex).MagicFile = MagicFile
                Magic(CurrentIndex).Light = MagicLight
                Magic(CurrentIndex).FollowMob = LinkedToMob
                Magic(CurrentIndex).FollowPlayer = LinkedToPlayer
                Magic(CurrentIndex).FollowMobID = LinkedToMobID
                Magic(CurrentIndex).FollowPlayerID = LinkedToPlayerID
                Magic(CurrentIndex).Animation = 0
                ' TotalMagic must equal the number of live slots, because DrawLayers ends its
                ' magic scan once that many have been found.
                TotalMagic = TotalMagic + 1

                ' Only effects with a positive Light get an engine light; its index is kept so
                ' RemoveMagic can release it.
                If Magic(CurrentIndex).Light > 0 Then
                    Magic(CurrentIndex).LightIndex = Engine.AddLight(6, 0, 0, CurrentIndex)
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Expects a live slot and one call per effect: the counter drops unconditionally and must stay
    ''' equal to the number of existing slots.
    ''' </summary>
    Public Sub RemoveMagic(ByVal Index As Integer)
        Magic(Index).Exist = False
        ' Releases the light AddMagic attached, using the same Light > 0 test.
        If Magic(Index).Light > 0 Then
            Engine.RemoveLight(Magic(Index).LightIndex)
        End If
        TotalMagic = TotalMagic - 1
    End Sub

    ''' <summary>
    ''' The sound always plays. The effect follows the actor when the server ID is the actor's,
    ''' otherwise an existing player, and is skipped when neither matches. It uses light level 1 and
    ''' frames 1191 to 1210 of file 1.
    ''' </summary>
    Public Sub MakeLevelUpMagic(ByVal PlayerServerID As Integer)
        PlaySound("levelup.wav")

        If PlayerServerID = Actor.PlayerID Then
            AddMagic(1, 1191, 1210, Actor.X, Actor.Y, True, False, PlayerServerID, 0, 1, 2)
        ElseIf Player(PlayerGameIndex(PlayerServerID)).Exist Then
            AddMagic(1, 1191, 1210, Player(PlayerGameIndex(PlayerServerID)).X, Player(PlayerGameIndex(PlayerServerID)).Y, True, False, PlayerServerID, 0, 1, 2)
        End If
    End Sub

    ''' <summary>
    ''' This and the helpers below place an unlinked effect at a tile with light 2, so each also
    ''' gets an engine light; the arguments are file, first frame and last frame.
    ''' </summary>
    Public Sub MakeFlameFieldMagic(ByVal CordX As Short, ByVal CordY As Short)
        PlaySound("M45-0.wav")
        AddMagic(1, 911, 933, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    Public Sub MakeThunderStormMagic(ByVal CordX As Short, ByVal CordY As Short)
        PlaySound("M24-1.wav")
        AddMagic(0, 1681, 1690, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    ''' <summary>
    ''' Unlike the second stage, this first stage plays no sound.
    ''' </summary>
    Public Sub MakeThunderBoltMagic1(ByVal CordX As Short, ByVal CordY As Short)
        AddMagic(1, 21, 23, CordX, CordY, False, False, 0, 0, 2, 2)
    End Sub

    Public Sub MakeThunderBoltMagic2(ByVal CordX As Short, ByVal CordY As Short)
        PlaySound("M11-2.WAV")
        AddMagic(1, 11, 14, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    Public Sub MakeFlameDisrupterMagic1(ByVal CordX As Short, ByVal CordY As Short)
        AddMagic(1, 131, 136, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    Public Sub MakeFlameDisrupterMagic2(ByVal CordX As Short, ByVal CordY As Short)
        PlaySound("M35-1.WAV")
        AddMagic(1, 141, 150, CordX, CordY, False, False, 0, 0, 2, 2)
    End Sub

    Public Sub MakeLionsRoarMagic(ByVal CordX As Short, ByVal CordY As Short)
        PlaySound("M43-0.WAV")
        AddMagic(1, 711, 730, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    Public Sub MakeEntrapmentMagic1(ByVal CordX As Short, ByVal CordY As Short)
        AddMagic(1, 991, 1000, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    Public Sub MakeEntrapmentMagic2(ByVal CordX As Short, ByVal CordY As Short)
        AddMagic(1, 1011, 1028, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    Public Sub MakeTwinDrakeBladeMagic(ByVal CordX As Short, ByVal CordY As Short)
        AddMagic(1, 621, 630, CordX, CordY, False, False, 0, 0, 2, 1)
    End Sub

    ''' <summary>
    ''' Direction 0 to 7 selects one of eight 15-frame ranges spaced 20 apart; direction 2, for
    ''' example, gives 781 to 795. Any other value adds nothing and plays no sound. TickMiss is 0
    ''' for every direction.
    ''' </summary>
    Public Sub MakeBladeAvalanceMagic(ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short)
        If Direction = 0 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 741, 755, CordX, CordY, False, False, 0, 0, 2, 0)
        ElseIf Direction = 1 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 761, 775, CordX, CordY, False, False, 0, 0, 2, 0)
        ElseIf Direction = 2 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 781, 795, CordX, CordY, False, False, 0, 0, 2, 0)
        ElseIf Direction = 3 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 801, 815, CordX, CordY, False, False, 0, 0, 2, 0)
        ElseIf Direction = 4 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 821, 835, CordX, CordY, False, False, 0, 0, 2, 0)
        ElseIf Direction = 5 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 841, 855, CordX, CordY, False, False, 0, 0, 2, 0)
        ElseIf Direction = 6 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 861, 875, CordX, CordY, False, False, 0, 0, 2, 0)
        ElseIf Direction = 7 Then
            PlaySound("M44-0.WAV")
            AddMagic(1, 881, 895, CordX, CordY, False, False, 0, 0, 2, 0)
        End If
    End Sub

    ''' <summary>
    ''' Eight 6-frame ranges in file 0 spaced 10 apart; direction 3 gives 2221 to 2226. Out-of-range
    ''' directions do nothing.
    ''' </summary>
    Public Sub MakeThrustingMagic(ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short)
        If Direction = 0 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2191, 2196, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 1 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2201, 2206, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 2 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2211, 2216, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 3 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2221, 2226, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 4 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2231, 2236, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 5 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2241, 2246, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 6 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2251, 2256, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 7 Then
            PlaySound("M12-1.wav")
            AddMagic(0, 2261, 2266, CordX, CordY, False, False, 0, 0, 2, 1)
        End If

    End Sub

    ''' <summary>
    ''' Same layout as the thrusting ranges, starting at 2561: direction 7 gives 2631 to 2636.
    ''' </summary>
    Public Sub MakeHalfMoonMagic(ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short)
        If Direction = 0 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2561, 2566, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 1 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2571, 2576, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 2 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2581, 2586, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 3 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2591, 2596, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 4 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2601, 2606, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 5 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2611, 2616, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 6 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2621, 2626, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 7 Then
            PlaySound("M25-1.wav")
            AddMagic(0, 2631, 2636, CordX, CordY, False, False, 0, 0, 2, 1)
        End If

    End Sub

    ''' <summary>
    ''' The sound depends only on Sex (0 or any other value). It plays even when Direction is
    ''' outside 0 to 7, in which case no effect is added.
    ''' </summary>
    Public Sub MakeSlayingMagic(ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short, ByVal Sex As Short)
        If Sex = 0 Then
            PlaySound("M7-1.wav")
        Else
            PlaySound("M7-2.wav")
        End If

        If Direction = 0 Then
            AddMagic(0, 1821, 1826, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 1 Then
            AddMagic(0, 1831, 1836, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 2 Then
            AddMagic(0, 1841, 1846, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 3 Then
            AddMagic(0, 1851, 1856, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 4 Then
            AddMagic(0, 1861, 1866, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 5 Then
            AddMagic(0, 1871, 1876, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 6 Then
            AddMagic(0, 1881, 1886, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 7 Then
            AddMagic(0, 1891, 1896, CordX, CordY, False, False, 0, 0, 2, 1)
        End If

    End Sub

    ''' <summary>
    ''' Ranges start at 3481 in file 0, spaced 10 apart; directions outside 0 to 7 give no sound and
    ''' no effect.
    ''' </summary>
    Public Sub MakeFlamingSwordMagic(ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short)
        If Direction = 0 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3481, 3486, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 1 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3491, 3496, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 2 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3501, 3506, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 3 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3511, 3516, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 4 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3521, 3526, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 5 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3531, 3536, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 6 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3541, 3546, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 7 Then
            PlaySound("M26-3.wav")
            AddMagic(0, 3551, 3556, CordX, CordY, False, False, 0, 0, 2, 1)
        End If
    End Sub

    ''' <summary>
    ''' File 1 ranges start at 41, spaced 10 apart, with no sound; direction 4 gives 81 to 86.
    ''' </summary>
    Public Sub MakeCrossHalfMoonMagic(ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short)
        If Direction = 0 Then
            AddMagic(1, 41, 46, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 1 Then
            AddMagic(1, 51, 56, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 2 Then
            AddMagic(1, 61, 66, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 3 Then
            AddMagic(1, 71, 76, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 4 Then
            AddMagic(1, 81, 86, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 5 Then
            AddMagic(1, 91, 96, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 6 Then
            AddMagic(1, 101, 106, CordX, CordY, False, False, 0, 0, 2, 1)
        ElseIf Direction = 7 Then
            AddMagic(1, 111, 116, CordX, CordY, False, False, 0, 0, 2, 1)
        End If

    End Sub

End Module
