''' <summary>
''' Draws the login, character-select and in-game buttons each frame and turns clicks on them into
''' changes of shared global state: MenuButton entries, GUI windows, character-creation fields and
''' the running flag. DrawMenuButtons filters the MenuButton table by screen, background and
''' info-box state, and MenuButtonClick acts on the chosen index. The in-game, hero-skill and
''' ghost-form buttons do their own hit testing while drawing, then call GameButtonClick. Textures
''' are loaded lazily into caches indexed by frame, each with a loaded flag. UpdateCharSelButtons
''' must run before the creation buttons can be drawn in the right place, and EndResult carries a
''' pending question from the Delete button to the Yes button.
''' </summary>
Module MirButtons
    ''' <summary>
    ''' Calls CheckInfoBoxButtons first, so the visibility of the dialog buttons matches the current
    ''' InfoBoxShow and InfoBoxButtons before the loop tests it.
    ''' </summary>
    Public Sub DrawMenuButtons()
        ' Check Info Screen Buttons
        CheckInfoBoxButtons()

        ' Draw
        Dim i As Integer
        ' The loop runs from 0 to 100 inclusive, so MenuButton needs at least 101 entries; indices
        ' 97 to 100 are kept for the info box.
        For i = 0 To 100
            ' While an info box is open, only the visible entries 97 to 100 draw and every other
            ' button is hidden. When no box is open, CheckInfoBoxButtons has hidden 97 to 100, so
            ' a button needs Exist, Visible and a matching Screen and Background.
            If (MenuButton(i).Exist = True And InfoBoxShow = False And MenuButton(i).Visible = True And MenuButton(i).Screen = Screen And MenuButton(i).Background = Background And i <> 100) Or (MenuButton(i).Visible = True And InfoBoxShow = True And (i = 100 Or i = 99 Or i = 98 Or i = 97)) Then
                Dim bImage As Long
                ' Uses the highlighted frame only for the button that ButtonSelected names while
                ' ButtonIsSelected is set; any other button uses its normal frame.
                If ButtonSelected = i And ButtonIsSelected = True Then
                    ' Get bImage to use
                    bImage = MenuButton(i).Image2
                Else
                    ' Get bImage to use
                    bImage = MenuButton(i).Image
                End If

                ' Load Button Textures
                If ButtonTextureLoaded(bImage) = False Then
                    ' The flag is set before the load, so each frame index is requested only once;
                    ' buttons that share an image number share one cached texture.
                    ButtonTextureLoaded(bImage) = True
                    ' Frames in the file are counted from one, so image 14 loads frame 15.
                    ButtonTexture(bImage) = LoadTextures.LoadTextureFromFile("Buttons0.gil", bImage + 1, 6, 0, True)
                End If

                ' Get Width & Height
                MenuButton(i).Width = LoadTextures.MenuButtonReturnWidth(bImage + 1)
                MenuButton(i).Height = LoadTextures.MenuButtonReturnHeight(bImage + 1)
                Dim ButtonX As Integer = MenuButton(i).X
                Dim ButtonY As Integer = MenuButton(i).Y

                ' Draw
                If ButtonTextureLoaded(bImage) Then GameSprite.Draw(ButtonTexture(bImage), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Hides all four dialog buttons first, then shows only those the current style needs: 1 shows
    ''' 100, 2 shows 100 and 99, 3 shows 97 and 98. A hidden box, or any other InfoBoxButtons value,
    ''' leaves all four hidden.
    ''' </summary>
    Public Sub CheckInfoBoxButtons()
        MenuButton(100).Visible = False
        MenuButton(99).Visible = False
        MenuButton(98).Visible = False
        MenuButton(97).Visible = False
        If InfoBoxShow = True And InfoBoxButtons = 1 Then
            ' Set OK Button
            MenuButton(100).Visible = True
        ElseIf InfoBoxShow = True And InfoBoxButtons = 2 Then
            ' Set Yes/No Buttons
            MenuButton(100).Visible = True
            MenuButton(99).Visible = True
        ElseIf InfoBoxShow = True And InfoBoxButtons = 3 Then
            ' Set Yes/No Buttons
            MenuButton(97).Visible = True
            MenuButton(98).Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Acts on a menu button index; 103.wav plays unless SkipSound is set.
    ''' </summary>
    Public Sub MenuButtonClick(ByVal Index As Integer, Optional ByVal SkipSound As Boolean = False)
        ' Play Sound
        If SkipSound = False Then PlaySound("103.wav")

        Select Case Index
            Case 0 'Create Account, or in password mode Change Password
                ' Change-password mode passes inputs 0 to 2 straight through, with no equality
                ' check.
                If ChangePasswordMode Then
                    ChangePassword(AccountInput(0), AccountInput(1), AccountInput(2))
                ElseIf AccountInput(1) = AccountInput(2) Then
                    CreateAccount(AccountInput(0), AccountInput(1), AccountInput(3), AccountInput(8), AccountInput(6), AccountInput(7), AccountInput(5), AccountInput(4))
                Else
                    ' Show password mismatch
                    ShowMessage("Passwords do not match.", MessageStyle.OkOnly)
                End If
            Case 1 'Back from account creation
                ' Change Background
                ChangeBackMode = True
                ChangeBackLink = 0
            Case 2 'New Char Slot 1 
                ' Select the character too
                If GUI(4).Visible = False Then
                    If Actor.Character1.Name <> "" Then
                        If CharNewSelect <> 0 Then
                            'Select
                            CharNewSelect = 0
                            CharNewStone1 = False
                            PlaySound("101.wav")
                            If Actor.Character2.Name <> "" Then
                                CharNewStone2 = True
                            End If
                        End If
                    End If
                End If
            Case 3 'New Char Slot 2 
                ' Select the character too
                If GUI(4).Visible = False Then
                    If Actor.Character2.Name <> "" Then
                        If CharNewSelect <> 1 Then
                            'Select
                            CharNewSelect = 1
                            CharNewStone2 = False
                            PlaySound("101.wav")
                            If Actor.Character1.Name <> "" Then
                                CharNewStone1 = True
                            End If
                        End If
                    End If
                End If
            Case 4 'Start Game
                ' If has 0 chars display error
                If Actor.CharCount = 0 Then
                    ShowMessage("You need to create a character before you can start playing. Do this" & vbNewLine & "by first clicking on the New Character button.", MessageStyle.OkOnly)
                Else
                    ChangeBackMode = True
                    ChangeBackLink = 5
                End If
            Case 5 'Create New Character
                ' Opens the creation window and resets class and sex for the first empty slot. An
                ' empty slot 1 gives select 0 and state 1; otherwise an empty slot 2 gives select
                ' 1 and state 0. With both slots full, the window opens and the previous values
                ' stay.
                CharNewShow = True
                GUI(4).Visible = True

                ' Refind and correct position
                If Actor.Character1.Name = "" Then
                    ' Slot 1 must be free
                    CharNewState = 1
                    CharNewClass = 0
                    CharNewSex = 0
                    CharNewCharSelect = 0
                    UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
                ElseIf Actor.Character2.Name = "" Then
                    ' Slot 2 must be free
                    CharNewState = 0
                    CharNewClass = 0
                    CharNewSex = 0
                    CharNewCharSelect = 1
                    UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
                End If
            Case 6 'Delete
                ShowMessage("Are you sure you want to delete " & Actor.GetSelectedCharName() & "?", MessageStyle.YesOrNo)
                ' Marks the open Yes/No question as a delete, so the Yes branch knows what to do;
                ' OK, No and Yes all reset it to 0.
                EndResult = 1
            Case 7 'Exit Game
                Running = False
            Case 8 'Class 1
                ' Each class or sex button changes one field, then redraws the preview with the
                ' current class, sex and slot.
                CharNewClass = 0
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 9 'Class 2
                CharNewClass = 1
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 10 'Class 3
                CharNewClass = 2
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 11 'Sex 0
                CharNewSex = 0
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 12 'Sex 1
                CharNewSex = 1
                UpdateNewChar(CharNewClass, CharNewSex, CharNewCharSelect, False)
            Case 13 'Create Char
                CreateNewChar(CharNewInput, 0, CharNewClass, CharNewSex)
            Case 14 'Go Game
                GoGame()

            Case 100 'Info OK
                ' OK ends the program on background 4, or when the box text equals "Connection
                ' Closed..." exactly. Any change to that wording removes the second exit.
                If Background = 4 Then Running = False
                InfoBoxShow = False
                EndResult = 0
                If InfoBoxText = "Connection Closed..." Then Running = False
            Case 99 'Info No
                InfoBoxShow = False
                EndResult = 0
            Case 97 'Yes/No Yes
                ' Deletes the character in the selected slot only when EndResult is 1; a
                ' CharNewSelect other than 0 or 1 deletes nothing, and the box closes in every
                ' case.
                If EndResult = 1 Then
                    ' Delete Character
                    Select Case CharNewSelect
                        Case 0
                            DeleteChar(Actor.Character1.Name)
                        Case 1
                            DeleteChar(Actor.Character2.Name)
                    End Select
                End If
                InfoBoxShow = False
                EndResult = 0
            Case 98 'Yes/No No
                InfoBoxShow = False
                EndResult = 0
        End Select
    End Sub
    ''' <summary>
    ''' Places the six creation-window buttons relative to GUI(4), so it must run again after that
    ''' window moves. Their visibility follows the window.
    ''' </summary>
    Public Sub UpdateCharSelButtons()
        ' Class 1
        MenuButton(8).Exist = True
        ' Screen 0 and Background 1 are what DrawMenuButtons compares, so these buttons draw only
        ' on that screen and background. Image is the normal frame and Image2 the highlighted one.
        MenuButton(8).Screen = 0
        MenuButton(8).Background = 1
        MenuButton(8).Image = 14
        MenuButton(8).Image2 = 15
        ' The class buttons are 45 pixels apart at x offsets 48, 93 and 138 on row 157. The sex
        ' buttons reuse 93 and 138 on row 231, so they sit under classes 2 and 3.
        MenuButton(8).X = GUI(4).X + 48
        MenuButton(8).Y = GUI(4).Y + 157

        ' Class 2
        MenuButton(9).Exist = True
        MenuButton(9).Screen = 0
        MenuButton(9).Background = 1
        MenuButton(9).Image = 16
        MenuButton(9).Image2 = 17
        MenuButton(9).X = GUI(4).X + 93
        MenuButton(9).Y = GUI(4).Y + 157

        ' Class 3
        MenuButton(10).Exist = True
        MenuButton(10).Screen = 0
        MenuButton(10).Background = 1
        MenuButton(10).Image = 18
        MenuButton(10).Image2 = 19
        MenuButton(10).X = GUI(4).X + 138
        MenuButton(10).Y = GUI(4).Y + 157

        ' Sex Male
        MenuButton(11).Exist = True
        MenuButton(11).Screen = 0
        MenuButton(11).Background = 1
        MenuButton(11).Image = 20
        MenuButton(11).Image2 = 21
        MenuButton(11).X = GUI(4).X + 93
        MenuButton(11).Y = GUI(4).Y + 231

        ' Sex Female
        MenuButton(12).Exist = True
        MenuButton(12).Screen = 0
        MenuButton(12).Background = 1
        MenuButton(12).Image = 22
        MenuButton(12).Image2 = 23
        MenuButton(12).X = GUI(4).X + 138
        MenuButton(12).Y = GUI(4).Y + 231

        ' "Create New Character" Button
        MenuButton(13).Exist = True
        MenuButton(13).Screen = 0
        MenuButton(13).Background = 1
        MenuButton(13).Image = 0
        MenuButton(13).Image2 = 1
        MenuButton(13).X = GUI(4).X + 104
        MenuButton(13).Y = GUI(4).Y + 361

        ' Update Button Visiblity
        If GUI(4).Visible = True Then
            Dim i As Integer
            For i = 8 To 13
                MenuButton(i).Visible = True
            Next
        ElseIf GUI(4).Visible = False Then
            Dim i As Integer
            For i = 8 To 13
                MenuButton(i).Visible = False
            Next
        End If
    End Sub
    ''' <summary>
    ''' Hit-tests and draws the eight buttons on the main in-game bar. A button is drawn only while
    ''' the cursor is over it, in its hover or its pressed frame.
    ''' </summary>
    Public Sub DrawGUIButtons()
        ' Actual GUI Buttons
        GUIButtonIsSelected = False
        Dim i As Integer
        Dim ButtonY As Integer
        Dim ButtonX As Integer
        ' Nothing is tested or drawn while the bar is hidden or MouseGameDown is set.
        If GUI(0).Visible = True And MouseGameDown = False Then
            For i = 0 To 7
                ' Button i uses frame 2i when hovered and 2i+1 when pressed, so the bar fills
                ' cache slots 0 to 15.
                Dim bImage As Integer = i * 2
                ' The first button sits at x offset 523; from the second on, buttons start at 557
                ' and step 34. Example: i = 3 gives bImage 6, the branch for values under 8, and x
                ' = 557 + 34 + 34 = 625; i = 7 gives 761. Every button is at y offset 16.
                If bImage < 2 Then 'Main window buttons
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 523
                ElseIf bImage < 4 Then
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 557
                ElseIf bImage < 6 Then
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 557 + 34
                ElseIf bImage < 8 Then
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 557 + 34 + 34
                ElseIf bImage < 10 Then
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 557 + 34 + 34 + 34
                ElseIf bImage < 12 Then
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 557 + 34 + 34 + 34 + 34
                ElseIf bImage < 14 Then
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 557 + 34 + 34 + 34 + 34 + 34
                ElseIf bImage < 16 Then
                    ButtonY = GUI(0).Y + 16
                    ButtonX = GUI(0).X + 557 + 34 + 34 + 34 + 34 + 34 + 34
                End If

                If GUIButtonTextureLoaded(bImage) = False Then
                    GUIButtonTextureLoaded(bImage) = True
                    GUIButtonTexture(bImage) = LoadTextures.LoadTextureFromFile("Buttons1.gil", bImage + 1, 9, 0, True)
                End If

                ' The hit box is 28 pixels with inclusive edges, so it covers 29 pixels each way.
                If CursorX >= ButtonX And CursorX <= ButtonX + 28 And CursorY >= ButtonY And CursorY <= ButtonY + 28 Then
                    ' Hover without a press records which button is selected and where, for use
                    ' elsewhere, and draws the hover frame.
                    If MouseButtonDown = False Then
                        GUIButtonIsSelected = True
                        GUIButtonSelected = i
                        GUIButtonX = ButtonX
                        GUIButtonY = ButtonY

                        If GUIButtonTextureLoaded(bImage) Then GameSprite.Draw(GUIButtonTexture(bImage), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
                    Else
                        ' Now.Ticks counts 100-nanosecond units, so 2,500,000 is a quarter second.
                        ' Holding the button repeats the click at that rate. ButtonLastClick is
                        ' shared with the ghost-form buttons, so a click on one delays the others.
                        If (Now.Ticks > (ButtonLastClick + 2500000)) Then
                            GameButtonClick(i, True)
                            ButtonLastClick = Now.Ticks
                        End If
                        ' Switches to the odd, pressed frame and loads it on first use.
                        bImage += 1
                        If GUIButtonTextureLoaded(bImage) = False Then
                            GUIButtonTextureLoaded(bImage) = True
                            GUIButtonTexture(bImage) = LoadTextures.LoadTextureFromFile("Buttons1.gil", bImage + 1, 9, 0, True)
                        End If

                        If GUIButtonTextureLoaded(bImage) Then GameSprite.Draw(GUIButtonTexture(bImage), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Draws the nine hero-skill buttons in GUI(20), picking per skill either an available frame
    ''' (even) or an unavailable frame (odd) from Buttons3.gil.
    ''' </summary>
    Public Sub DrawHeroSkillButtons()
        Dim i As Integer
        For i = 0 To 8
            ' Available means unspent points and a skill level with Level*3 at most the actor's
            ' level. Example: skill level 2 at actor level 6 gives 6 <= 6, so the even frame is
            ' drawn; at actor level 5 the odd frame is drawn.
            If Actor.HeroSkillPoints <> 0 And GUI(20).Visible = True And Actor.HeroSkils(i).Level * 3 <= Actor.Level Then
                If HeroSkillTextureLoaded(i * 2) = False Then
                    HeroSkillTextureLoaded(i * 2) = True
                    HeroSkillTexture(i * 2) = LoadTextures.LoadTextureFromFile("Buttons3.gil", i * 2 + 1, 18, 0, False)
                End If
                Dim tX As Short
                Dim tY As Short
                ' Three buttons across, 52 pixels apart, and each group of three is 52 pixels
                ' lower. Example: i = 4 gives tX 52 and tY 52, drawn at GUI(20).X + 76, GUI(20).Y
                ' + 116.
                If i < 3 Then
                    'Column 1
                    tX = 52 * i
                    tY = 0
                ElseIf i < 6 Then
                    'Column 2
                    tX = 52 * (i - 3)
                    tY = 52
                ElseIf i < 9 Then
                    'Column 3
                    tX = 52 * (i - 6)
                    tY = 52 + 52
                End If
                Dim ButtonX As Integer = GUI(20).X + 24 + tX
                Dim ButtonY As Integer = GUI(20).Y + 64 + tY
                GameSprite.Draw(HeroSkillTexture(i * 2), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
            ElseIf GUI(20).Visible = True And (Actor.HeroSkillPoints = 0 Or Actor.HeroSkils(i).Level * 3 >= Actor.Level) Then
                If HeroSkillTextureLoaded(i * 2 + 1) = False Then
                    HeroSkillTextureLoaded(i * 2 + 1) = True
                    HeroSkillTexture(i * 2 + 1) = LoadTextures.LoadTextureFromFile("Buttons3.gil", i * 2 + 1 + 1, 18, 0, False)
                End If
                Dim tX As Short
                Dim tY As Short
                If i < 3 Then
                    'Column 1
                    tX = 52 * i
                    tY = 0
                ElseIf i < 6 Then
                    'Column 2
                    tX = 52 * (i - 3)
                    tY = 52
                ElseIf i < 9 Then
                    'Column 3
                    tX = 52 * (i - 6)
                    tY = 52 + 52
                End If
                Dim ButtonX As Integer = GUI(20).X + 24 + tX
                Dim ButtonY As Integer = GUI(20).Y + 64 + tY
                GameSprite.Draw(HeroSkillTexture(i * 2 + 1), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Draws the Accept and Decline buttons of window GUI(18) and sends their presses to
    ''' GameButtonClick as 18 and 19.
    ''' </summary>
    Public Sub DrawGhostFormButtons()
        If GUI(18).Visible = True Then
            ' Uses GUIButtonTexture slots 18 to 21, above the 0 to 15 used by the bar. Frames 19
            ' and 20 of Buttons1.gil are Accept and Accept pressed; frames 17 and 18 are Decline
            ' and Decline pressed.
            If GUIButtonTextureLoaded(18) = False Then
                ' Accept
                GUIButtonTextureLoaded(18) = True
                GUIButtonTexture(18) = LoadTextures.LoadTextureFromFile("Buttons1.gil", 19, 9, 0, True)
            End If

            If GUIButtonTextureLoaded(19) = False Then
                ' Accept Selected
                GUIButtonTextureLoaded(19) = True
                GUIButtonTexture(19) = LoadTextures.LoadTextureFromFile("Buttons1.gil", 20, 9, 0, True)
            End If

            If GUIButtonTextureLoaded(20) = False Then
                ' Decline
                GUIButtonTextureLoaded(20) = True
                GUIButtonTexture(20) = LoadTextures.LoadTextureFromFile("Buttons1.gil", 17, 9, 0, True)
            End If

            If GUIButtonTextureLoaded(21) = False Then
                ' Decline Selected
                GUIButtonTextureLoaded(21) = True
                GUIButtonTexture(21) = LoadTextures.LoadTextureFromFile("Buttons1.gil", 18, 9, 0, True)
            End If

            ' Yes Button
            Dim ButtonX As Integer = GUI(18).X + 264
            ' Accept has an 80 by 26 hit box at offset (264, 168).
            Dim ButtonY As Integer = GUI(18).Y + 168
            ' The pressed frame shows only while the mouse is down inside the box; unlike the bar,
            ' there is no hover frame, and the button otherwise shows its normal frame.
            If CursorX >= ButtonX And CursorX <= ButtonX + 80 And CursorY >= ButtonY And CursorY <= ButtonY + 26 And MouseButtonDown Then
                If (Now.Ticks > (ButtonLastClick + 2500000)) Then
                    GameButtonClick(18, True)
                    ButtonLastClick = Now.Ticks
                End If
                GameSprite.Draw(GUIButtonTexture(19), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
            Else
                GameSprite.Draw(GUIButtonTexture(18), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
            End If
            ' No Button
            ButtonX = GUI(18).X + 168
            ' Decline sits 96 pixels left of Accept on the same row.
            ButtonY = GUI(18).Y + 168
            If CursorX >= ButtonX And CursorX <= ButtonX + 80 And CursorY >= ButtonY And CursorY <= ButtonY + 26 And MouseButtonDown = True Then
                If (Now.Ticks > (ButtonLastClick + 2500000)) Then
                    GameButtonClick(19, True)
                    ButtonLastClick = Now.Ticks
                End If
                GameSprite.Draw(GUIButtonTexture(21), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
            Else
                GameSprite.Draw(GUIButtonTexture(20), System.Drawing.Rectangle.Empty, New Microsoft.DirectX.Vector3(0.0F, 0.0F, 0.0F), New Microsoft.DirectX.Vector3(ButtonX, ButtonY, 0.0F), System.Drawing.Color.White)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts on in-game button indices from the bar and the ghost-form window; 103.wav plays unless
    ''' SkipSound is set.
    ''' </summary>
    Public Sub GameButtonClick(ByVal Index As Integer, Optional ByVal SkipSound As Boolean = False)
        ' Play Sound
        If SkipSound = False Then PlaySound("103.wav")

        If Index = 0 Then 'Show char window
            ' Each of the first three indices toggles one window, but not in ghost form, where a
            ' chat line explains why.
            If Actor.GhostForm = False Then
                Dim q As Boolean
                q = GUI(10).Visible
                If q = False Then
                    GUI(10).Visible = True
                Else
                    GUI(10).Visible = False
                End If
            Else
                ' Action not available in ghost form
                AddChat("Not available in Ghost Form", Modenums.ChatColours.White, -1)
            End If
            Exit Sub
        ElseIf Index = 1 Then 'Show skill window
            If Actor.GhostForm = False Then
                Dim q As Boolean
                q = GUI(11).Visible
                If q = False Then
                    GUI(11).Visible = True
                Else
                    GUI(11).Visible = False
                End If
            Else
                ' Action not available in ghost form
                AddChat("Not available in Ghost Form", Modenums.ChatColours.White, -1)
            End If
            Exit Sub
        ElseIf Index = 2 Then 'Show bag window
            If Actor.GhostForm = False Then
                Dim q As Boolean
                q = GUI(9).Visible
                If q = False Then
                    GUI(9).Visible = True
                Else
                    GUI(9).Visible = False
                End If
            Else
                ' Action not available in ghost form
                AddChat("Not available in Ghost Form", Modenums.ChatColours.White, -1)
            End If
            Exit Sub
        ElseIf Index = 5 Then 'Change Map
            ' Cycles MiniMapOption 0 to 1 to 2 to 0. GUI(2) is hidden on the step to 1 and shown
            ' again on the step back to 0, so it stays hidden at 2. Any other value is left as it
            ' is.
            Dim q As Boolean
            q = (Map.MiniMapOption = 0)
            If q = True Then
                Map.MiniMapOption = 1
                GUI(2).Visible = False
                Exit Sub
            Else
                q = (Map.MiniMapOption = 1)
                If q = True Then
                    Map.MiniMapOption = 2
                    Exit Sub
                Else
                    q = (Map.MiniMapOption = 2)
                    If q = True Then
                        Map.MiniMapOption = 0
                        GUI(2).Visible = True
                        Exit Sub
                    End If
                End If
            End If
            Exit Sub
        ElseIf Index = 18 Then 'Guild Acceptance 
            Exit Sub
        ElseIf Index = 19 Then 'Guild Declined
            Exit Sub
        End If
    End Sub
End Module
