' Handles the menu and in-game button layer: it decides which buttons are visible, draws them from
' cached textures and maps clicks to game actions. DrawMenuButtons first calls
' CheckInfoBoxButtons, so slots 97–100 match the current info box before the draw loop filters
' every slot by screen, background and visibility. MenuButtonClick acts on shared character
' creation and selection state (CharNew fields, GUI(4), InfoBoxShow, EndResult), and deletion
' spans two clicks: case 6 sets EndResult to 1 and case 97 reads it. UpdateCharSelButtons lays out
' slots 8–13 relative to GUI(4), and DrawGUIButtons draws the toolbar buttons on GUI(0).
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirButtons
    ''' <summary>
    ''' All four info box slots are hidden first, so only the set for the current count stays
    ''' visible: count 1 shows 100, count 2 shows 100 and 99, count 3 shows 97 and 98. A hidden box
    ''' or any other count leaves all four hidden.
    ''' </summary>
    Sub CheckInfoBoxButtons()
        MenuButton(100).Visible = False
        MenuButton(99).Visible = False
        MenuButton(98).Visible = False
        MenuButton(97).Visible = False

        If InfoBoxShow = True And InfoBoxButtons = 1 Then
            MenuButton(100).Visible = True
        ElseIf InfoBoxShow = True And InfoBoxButtons = 2 Then
            MenuButton(100).Visible = True
            MenuButton(99).Visible = True
        ElseIf InfoBoxShow = True And InfoBoxButtons = 3 Then
            MenuButton(97).Visible = True
            MenuButton(98).Visible = True
        End If
    End Sub

    Sub DrawMenuButtons()
        Dim Image As Long, X, Y, I As Integer

        CheckInfoBoxButtons()

        For I = 0 To 100
            ' A slot is drawn in one of two cases: an ordinary button (not 100) that exists, is
            ' visible and matches the current Screen and Background, only while no info box is
            ' open; or a visible info box slot 97–100 while the box is shown, where Exist, Screen
            ' and Background are not checked.
            If (MenuButton(I).Exist = True And InfoBoxShow = False And MenuButton(I).Visible = True And MenuButton(I).Screen = Screen And MenuButton(I).Background = Background And Not I = 100) Or (MenuButton(I).Visible = True And InfoBoxShow And (I = 100 Or I = 99 Or I = 98 Or I = 97)) Then
                ' The selected button shows its second image, e.g. button 8 switches from image 14
                ' to 15.
                If ButtonSelected = I And ButtonIsSelected = True Then
                    Image = MenuButton(I).Image2
                Else
                    Image = MenuButton(I).Image
                End If

                If ButtonTextureLoaded(Image) = False Then
                    ButtonTextureLoaded(Image) = True
                    ' Textures are cached by image number, not by slot, so slots that share an
                    ' image share one texture.
                    ButtonTexture(Image) = LoadTextureFromFile("Buttons0.gil", Image + 1, 6, , True)
                End If
                ' Width and Height are refreshed on every draw, so they match whichever image is
                ' showing; the size lookups take Image + 1, like the archive entry.
                MenuButton(I).Width = MenuButtonReturnWidth(Image + 1)
                MenuButton(I).Height = MenuButtonReturnHeight(Image + 1)
                X = MenuButton(I).X
                Y = MenuButton(I).Y

                If ButtonTextureLoaded(Image) = True Then
                    GameSprite.Draw(ButtonTexture(Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), Color.White)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only the click sound is handled here; Index is not read.
    ''' </summary>
    Sub GameButtonClick(ByVal Index As Integer, Optional ByVal SkipSound As Boolean = False)
        If SkipSound = False Then PlaySound(My.Application.Info.DirectoryPath + "\Wav\103.wav")
    End Sub
    Sub MenuButtonClick(ByVal Index As Integer, Optional ByVal SkipSound As Boolean = False)
        Dim X, Y As Integer
        If SkipSound = False Then PlaySound(My.Application.Info.DirectoryPath + "\Wav\103.wav")

        Select Case Index
            Case 0 :
                ' AccountInput fields 1 and 2 must match before CreateAccount runs; the other
                ' fields are passed in the order 0, 1, 3, 8, 6, 7, 5, 4.
                If AccountInput(1) = AccountInput(2) Then
                    CreateAccount(AccountInput(0), AccountInput(1), AccountInput(3), AccountInput(8), AccountInput(6), AccountInput(7), AccountInput(5), AccountInput(4))
                Else
                    ShowMessage("Passwords do not match.", MessageStyle.OkOnly)
                End If

            Case 1 :
                ' Setting ChangeBackMode makes DrawOverlay draw; ChangeBackLink is recorded as 0
                ' (case 4 uses 5).
                ChangeBackMode = True
                ChangeBackLink = 0
            Case 2
                ' Slot 1 can be chosen only while the creation panel is closed, slot 1 holds a
                ' character and is not already selected. The other slot gets its stone flag, which
                ' DrawCharSel shows as image 16, only if that slot has a character.
                If GUI(4).Visible = False And Not Actor.Character1.Name = "" And Not CharNewSelect = 0 Then ' Select New Char 1
                    CharNewSelect = 0
                    CharNewStone1 = False
                    PlaySound(My.Application.Info.DirectoryPath + "\Wav\101.wav")
                    If Not Actor.Character2.Name = "" Then ' Enable Switching
                        CharNewStone2 = True
                    End If
                End If
            Case 3
                ' Same rules as case 2, for the second slot.
                If GUI(4).Visible = False And Not Actor.Character2.Name = "" And Not CharNewSelect = 1 Then ' Select New Char 2
                    CharNewSelect = 1
                    CharNewStone2 = False
                    PlaySound(My.Application.Info.DirectoryPath + "\Wav\101.wav")
                    If Not Actor.Character1.Name = "" Then ' Enable Switching
                        CharNewStone1 = True
                    End If
                End If

            Case 4
                ChangeBackMode = True
                ChangeBackLink = 5
                ' Add Character
            Case 5
                ' Opens the creation panel and targets the first empty slot: CharNewState 1 for
                ' slot 1, 0 for slot 2, which DrawGUI uses to place the panel at X 416 or 77. With
                ' both slots filled, the panel opens without resetting its choices.
                CharNewShow = True
                GUI(4).Visible = True
                If Actor.Character1.Name = "" Then
                    CharNewState = 1
                    CharNewClass = 0
                    CharNewSex = 0
                    CharNewCharSelect = 0
                    UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
                ElseIf Actor.Character2.Name = "" Then
                    CharNewState = 0
                    CharNewClass = 0
                    CharNewSex = 0
                    CharNewCharSelect = 1
                    UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
                End If
                ' Delete Character
            Case 6
                ShowMessage("Are you sure you want to delete " + Actor.GetSelectedCharName() + "?", MessageStyle.YesOrNo)
                ' EndResult 1 marks the Yes/No box as a delete request, which case 97 checks.
                EndResult = 1
                ' Exit Game
            Case 7
                Running = False

            Case 8
                ' Cases 8–12 change only the class or the sex and refresh the preview through
                ' UpdateNewChar, keeping the other choices.
                CharNewClass = 0
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 9
                CharNewClass = 1
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 10
                CharNewClass = 2
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)

            Case 11
                CharNewSex = 0
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 12
                CharNewSex = 1
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 13
                CreateNewChar(CharNewInput, 0, CharNewClass, CharNewSex)

            Case 14


                GoGame()

                ' In Game Info Boxes
            Case 100
                ' On background 4 this button also clears Running; on every screen it closes the
                ' box and clears EndResult.
                If Background = 4 Then
                    Running = False
                End If
                InfoBoxShow = False
                EndResult = 0
            Case 99
                InfoBoxShow = False
                EndResult = 0
            Case 97
                ' Only case 6 sets EndResult 1, so this button deletes the selected slot's
                ' character only after a delete prompt; otherwise it just closes the box. A
                ' CharNewSelect other than 0 or 1 deletes nothing.
                If EndResult = 1 Then
                    Select Case CharNewSelect
                        Case 0 : DeleteChar(Actor.Character1.Name)
                        Case 1 : DeleteChar(Actor.Character2.Name)
                    End Select
                End If
                InfoBoxShow = False
                EndResult = 0
            Case 98
                InfoBoxShow = False
                EndResult = 0
        End Select

    End Sub

    ''' <summary>
    ''' Slots 8–13 sit at fixed offsets from GUI(4), so calling this after the panel moves keeps
    ''' them aligned; e.g. with GUI(4).X at 77, button 9 sits at X 170. All six use Screen 0 and
    ''' Background 1.
    ''' </summary>
    Sub UpdateCharSelButtons()
        ' Male Fighter
        MenuButton(8).Exist = True
        MenuButton(8).Screen = 0
        MenuButton(8).Background = 1
        MenuButton(8).Image = 14
        MenuButton(8).Image2 = 15
        MenuButton(8).X = GUI(4).X + 48
        MenuButton(8).Y = GUI(4).Y + 157
        ' Male Wizard
        MenuButton(9).Exist = True
        MenuButton(9).Screen = 0
        MenuButton(9).Background = 1
        MenuButton(9).Image = 16
        MenuButton(9).Image2 = 17
        MenuButton(9).X = GUI(4).X + 93
        MenuButton(9).Y = GUI(4).Y + 157
        ' Male Monk
        MenuButton(10).Exist = True
        MenuButton(10).Screen = 0
        MenuButton(10).Background = 1
        MenuButton(10).Image = 18
        MenuButton(10).Image2 = 19
        MenuButton(10).X = GUI(4).X + 138
        MenuButton(10).Y = GUI(4).Y + 157
        ' Female Fighter
        MenuButton(11).Exist = True
        MenuButton(11).Screen = 0
        MenuButton(11).Background = 1
        MenuButton(11).Image = 20
        MenuButton(11).Image2 = 21
        MenuButton(11).X = GUI(4).X + 93
        MenuButton(11).Y = GUI(4).Y + 231
        ' Female Wizard
        MenuButton(12).Exist = True
        MenuButton(12).Screen = 0
        MenuButton(12).Background = 1
        MenuButton(12).Image = 22
        MenuButton(12).Image2 = 23
        MenuButton(12).X = GUI(4).X + 138
        MenuButton(12).Y = GUI(4).Y + 231
        MenuButton(13).Exist = True
        MenuButton(13).Screen = 0
        MenuButton(13).Background = 1
        MenuButton(13).Image = 0
        MenuButton(13).Image2 = 1
        MenuButton(13).X = GUI(4).X + 104
        MenuButton(13).Y = GUI(4).Y + 361

        ' The visibility of the six buttons follows GUI(4).Visible.
        If GUI(4).Visible = True Then
            For I = 8 To 13
                MenuButton(I).Visible = True
            Next
        Else
            For I = 8 To 13
                MenuButton(I).Visible = False
            Next
        End If
    End Sub

    Sub DrawGUIButtons()
        Dim Image, ButtonX, ButtonY As Integer
        If GUI(0).Visible = True Then
            For I = 0 To 7
                Image = I * 2
                If Image < 2 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 523
                ElseIf Image < 4 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 557
                ElseIf Image < 6 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 557 + 34
                ElseIf Image < 8 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 557 + 68
                ElseIf Image < 10 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 557 + 102
                ElseIf Image < 12 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 557 + 136
                ElseIf Image < 14 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 557 + 170
                ElseIf Image < 16 Then : ButtonY = GUI(0).Y + 16 : ButtonX = GUI(0).X + 557 + 204
                End If
                If GUIButtonTextureLoaded(Image) = False Then
                    GUIButtonTextureLoaded(Image) = True
                    GUIButtonTexture(Image) = LoadTextureFromFile("Buttons1.gil", Image + 1, 9, , True)
                End If
                ' A button is drawn only while the cursor is within its 28-pixel square, so only
                ' the hovered button appears.
                If CursorX >= ButtonX And CursorX <= ButtonX + 28 And CursorY >= ButtonY And CursorY <= ButtonY + 28 Then
                    If MouseButtonDown = False Then
                        If GUIButtonTextureLoaded(Image) = True Then
                            GameSprite.Draw(GUIButtonTexture(Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(ButtonX, ButtonY, 0), Color.White)
                        End If
                    Else
                        GameButtonClick(4000 + I, True)
                        Image = Image + 1
                        If GUIButtonTextureLoaded(Image) = False Then
                            GUIButtonTextureLoaded(Image) = True
                            GUIButtonTexture(Image) = LoadTextureFromFile("Buttons1.gil", Image + 1, 6, , True)
                        End If
                        If GUIButtonTextureLoaded(Image) = True Then
                            GameSprite.Draw(GUIButtonTexture(Image), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(ButtonX, ButtonY, 0), Color.White)
                        End If
                    End If
                End If
            Next

        End If
    End Sub
End Module
