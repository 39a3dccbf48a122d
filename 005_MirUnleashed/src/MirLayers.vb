' Renders the visible map row by row, from a few rows above the actor to a band below it, so later
' rows overlap earlier ones. For each row it draws map objects first. On rows near enough it then
' draws floor items, the actor, other players, monsters, NPCs and spell effects on that row, using
' the shared entity arrays. The fading actor is drawn last.
Imports Microsoft.DirectX.Direct3D

Module MirLayers

    Public Sub DrawLayers()
        Dim CountElements As Integer
        Dim NewX As Single
        Dim NewY As Single
        Dim DrawVerticalPbjects As Integer
        Dim DrawHorizontalPbjects As Integer
        Dim i As Long
        Dim Index As Integer
        Dim Top As Long

        'Set limit to landscape prevent drawn beyond sides of landscape
        If Actor.CordY < 10 Then
            DrawVerticalPbjects = Actor.CordY
        Else
            DrawVerticalPbjects = 9
        End If
        ' Rows below are capped at 30 and shrink near the bottom edge: Height 100 and CordY 80
        ' gives 20, ending at row 100.
        If Actor.CordY > Map.Height - 31 Then
            DrawHorizontalPbjects = Map.Height - Actor.CordY
        Else
            DrawHorizontalPbjects = 30
        End If

        NewX = Actor.CordX
        NewY = Actor.CordY

        ' Top to bottom, so each nearer row is painted over the rows before it.
        For i = Actor.CordY - DrawVerticalPbjects To Actor.CordY + DrawHorizontalPbjects
            GameSprite.Begin(SpriteFlags.AlphaBlend)
            SetBlend(1)
            DrawObjects(i, NewX, NewY)
            GameSprite.End()

            ' Objects reach 30 rows below, but entities are drawn only up to 11 rows below the
            ' actor.
            If i <= Actor.CordY + 11 Then
                'Draw all players above
                If TotalFloorItems <> 0 Then
                    GameSprite.Begin(SpriteFlags.AlphaBlend)
                    SetBlend(1)
                    DrawFloorItems(CShort(i)) ' draw all items laying on bottom layer 
                    GameSprite.End()
                End If

                If Actor.Y = i Then
                    DrawActor()
                End If

                CountElements = 0
                ' The count only covers matches on this row, so the early exit fires only when
                ' every player is on row i, or right after slot 0 when TotalPlayer is 0.
                For Index = 0 To 1000
                    If Player(Index).Exist And Player(Index).Y = i Then
                        DrawPlayer(Index, NewX, NewY)
                        CountElements = CountElements + 1
                    End If
                    If CountElements = TotalPlayer Then
                        Exit For
                    End If
                Next

                CountElements = 0

                GameSprite.Begin(SpriteFlags.AlphaBlend)
                SetBlend(1)
                For Index = 0 To 1000
                    If Mob(Index).Exist And Mob(Index).Y = i Then
                        DrawMob(Index)
                        CountElements = CountElements + 1
                    End If
                    If CountElements = TotalMob Then
                        Exit For
                    End If
                Next
                GameSprite.End()

                CountElements = 0

                GameSprite.Begin(SpriteFlags.AlphaBlend)
                SetBlend(1)
                For Index = 0 To 1000
                    If NPC(Index).Exist And NPC(Index).CordY = i Then
                        DrawNPC(Index)
                        CountElements = CountElements + 1
                    End If
                    If CountElements = TotalNPC Then
                        Exit For
                    End If
                Next
                GameSprite.End()

                CountElements = 0
                ' No SetBlend(1) for this batch; DrawMagic sets its own blend states.
                GameSprite.Begin(SpriteFlags.AlphaBlend)
                For Index = 0 To 1000
                    If Magic(Index).Exist And Magic(Index).Y = i Then
                        DrawMagic(Index)
                        CountElements = CountElements + 1
                    End If
                    If CountElements = TotalMagic Then
                        Exit For
                    End If
                Next
                GameSprite.End()
            End If
        Next

        ' Drawn after the loop so it lies above every row.
        DrawActorFade()

    End Sub

End Module
