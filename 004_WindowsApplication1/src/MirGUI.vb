' Draws the GUI panels in an index range, each from a texture cached by its image number, and can
' wrap each panel in its own alpha-blended sprite pass whose opacity is the panel's Fade. Fade
' resets to DefaultFade on every draw and rises while the panel is selected or chat is active.
' Panels 6 and 7 are cropped into HP and MP bars. Panel 3 changes image and position with the
' extended chat, and panel 4 is placed by CharNewState, which the button layout in MirButtons
' follows.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirGUI
    Sub DrawGUI(ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByVal UseAlpha As Boolean)
        Dim Image, X, Y As Integer
        Dim Time As DateTime
        Dim SrcRect As System.Drawing.Rectangle
        For Image = StartIndex To EndIndex
            ' And binds tighter than Or, so panel 100 needs only a shown info box and no
            ' transition, while every other panel must exist, be visible and match the current
            ' Screen and Background.
            If GUI(Image).Exist And GUI(Image).Visible And _
               Screen = GUI(Image).Screen And Background = GUI(Image).Background And Not Image = 100 Or _
               Image = 100 And InfoBoxShow And Not ChangeBackMode Then
                X = GUI(Image).X
                Y = GUI(Image).Y
                If Image = 3 And ChatExtended = True Then
                    GUI(Image).Image = 6
                    Y = Y - 156 + 16 + 11
                    X = X + 1
                ElseIf Image = 3 And ChatExtended = False Then
                    GUI(Image).Image = 5
                End If
                If CharNewState = 1 And Image = 4 Then
                    GUI(4).Y = 16
                    GUI(4).X = 77 + 339
                ElseIf CharNewState = 0 And Image = 4 Then
                    GUI(4).Y = 16
                    GUI(4).X = 77
                End If
                If GUITextureLoaded(GUI(Image).Image) = False Then
                    GUITextureLoaded(GUI(Image).Image) = True
                    GUITexture(GUI(Image).Image) = LoadTextureFromFile("GUI.gil", GUI(Image).Image + 1, 8, , True)
                End If
                GUI(Image).Width = GUIReturnWidth(GUI(Image).Image)
                GUI(Image).Height = GUIReturnHeight(GUI(Image).Image)
                GUI(Image).Fade = GUI(Image).DefaultFade
                Time = Date.Now
                ' Because And binds tighter than Or, the two-second limit (StayLight plus
                ' 20,000,000 ticks) applies only to the chat branch. Since Fade was just reset, it
                ' rises at most 0.05 per draw, capped at 0.9.
                If (GUISelected = Image And GUI(Image).Selectable = True) Or (Image = 3 And ChatModeOn) And Time.Ticks <= StayLight + 20000000 Then
                    If GUI(Image).Fade < 0.9 Then
                        GUI(Image).Fade = GUI(Image).Fade + 0.05
                    Else
                        GUI(Image).Fade = 0.9
                    End If
                End If
                If UseAlpha = True Then GameSprite.Begin(SpriteFlags.AlphaBlend)
                If UseAlpha = True Then
                    SetBlend(GUI(Image).Fade)
                End If
                If Image = 6 Then
                    ' The bar is 180 pixels scaled by the ratio, e.g. HP 50 of 200 gives a width
                    ' of 45.
                    If Not Actor.MaxHP = 0 Then SrcRect.Width = (180 * (Actor.HP / Actor.MaxHP))
                    SrcRect.Height = 14
                ElseIf Image = 7 Then
                    SrcRect.Width = 0
                    If Not Actor.MaxMP = 0 Then SrcRect.Width = (180 * (Actor.MP / Actor.MaxMP))
                    SrcRect.Height = 14
                Else
                    SrcRect.Height = 0
                End If


                If SrcRect.Height = 0 Then
                    GameSprite.Draw(GUITexture(GUI(Image).Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), Color.White)
                Else
                    GameSprite.Draw(GUITexture(GUI(Image).Image), SrcRect, New Vector3(0, 0, 0), New Vector3(X, Y, 0), Color.White)
                End If
                If UseAlpha = True Then GameSprite.End()
            End If
        Next
    End Sub
End Module
