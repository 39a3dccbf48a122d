''' <summary>
''' Turns mouse and keyboard events into changes of shared client state and into server requests,
''' for the menu backgrounds and for the in-game screen. MenuMouseInput and GameMouseInput first
''' record the button and cursor in module state, then run hit-test routines in a fixed priority
''' order; in the game handler, a routine that returns True ends the pass, so a click taken by a
''' window never reaches the map. UseKey does the same for keys, branching on Screen, Background and
''' ChatModeOn. The routines share flags such as MouseButtonDown, MouseGameDown, HoldingItem with
''' its type and index, DragOn and GUIOnTop, and they throttle repeated clicks by comparing
''' Date.Now.Ticks with ButtonLastClick. CheckForTextOverlay reads the selection state these
''' routines leave behind to build the tooltip lines.
''' </summary>
Module MirInput

#Region "Menu Mouse Control"
    Public Sub MenuMouseInput(ByVal Buttons As MouseButtons, ByVal X As Integer, ByVal Y As Integer)

        ' The button and cursor are stored before any hit test runs, because the tests below and
        ' CheckMouseOverMenuButtons read the module-level copies as well as their X and Y
        ' arguments.
        MouseButtonType = Buttons
        CursorX = X
        CursorY = Y

        If Background = modEnums.GameScreens.Login Then 'Log in

            ' Only the routine for the current Background runs. The Login routine works in
            ' absolute screen coordinates, while the other two are placed relative to GUI windows
            ' 4 and 1.
            CheckMouseOverBack1(X, Y)

        End If

        If Background = modEnums.GameScreens.NewCharacter Then 'Create new

            CheckMouseNewCharClick(X, Y)

        End If

        If Background = modEnums.GameScreens.Selection Then 'Selection

            CheckMouseOverBack2(X, Y)

        End If

        ' Menu buttons are scanned on every background, and last, so flags that a background
        ' routine set in this same call (for example ChangeBackMode from a login link) are already
        ' in place when a button reacts.
        CheckMouseOverMenuButtons(X, Y)

    End Sub
    Public Sub CheckMouseNewCharClick(ByVal X As Integer, ByVal Y As Integer)

        ' The close box is a 14 by 17 pixel area at offset (248, 32) from window 4. Because the
        ' bounds are inclusive it spans X+248..X+262 and Y+32..Y+49, and it only reacts while
        ' window 4 is visible and the button is down.
        If X >= GUI(4).X + 248 And Y >= GUI(4).Y + 32 And X <= GUI(4).X + 248 + 14 And Y <= GUI(4).Y + 32 + 17 And GUI(4).Visible = True Then
            If MouseButtonDown = True Then
                CharNewShow = False
                GUI(4).Visible = False
                ' Closing the creation window also clears the show flag of each character slot
                ' whose name is empty. A slot that was only being filled in goes back to hidden,
                ' while a slot that holds a named character keeps its flag.
                If Actor.Character1.Name = "" Then CharNewShow1 = False
                If Actor.Character2.Name = "" Then CharNewShow2 = False
                PlaySound("103.wav")
            End If
        End If

    End Sub
#End Region

#Region "Game Mouse Control"

    ''' <summary>
    ''' Maps a click on the extended chat to the visible chat line under it and passes that line's
    ''' index to FindChatSender. Up to seven lines are shown, ending at ChatPointer - 1. Returns
    ''' True on a hit. If nothing is hit, no value is assigned, so this untyped Function returns
    ''' Nothing. GameMouseInput ignores the result either way.
    ''' </summary>
    Public Function ChatClick(ByVal X As Integer, ByVal Y As Integer)
        Dim i As Integer
        Dim LineOffset As Short
        Dim VisibleLines As Short

        ' Only ChatPointer lines exist before the pointer, so with ChatPointer 4 the visible lines
        ' are indices 0..3. From 7 upward the count is capped at 7.
        If ChatPointer > 6 Then
            VisibleLines = 7
        Else
            VisibleLines = ChatPointer
        End If
        If ChatLines > 7 Then LineOffset = ChatLines - 7

        ' The drawing row is i - LineOffset - (ChatPointer - ChatLines), and the band top is
        ' GUI(3).Y - 100 + row * 14, since 29 - 156 + 16 + 11 = -100. Each band is 14 pixels tall.
        ' Example with ChatLines 10 and ChatPointer 10: LineOffset is 3, i runs 3..9 and the rows
        ' are 0..6. Scrolled to ChatPointer 8, i runs 1..7 and the rows are still 0..6, so the
        ' bands stay put while the lines under them change.
        For i = ChatPointer - VisibleLines To ChatPointer - 1
            If X > GUI(3).X + 22 And X < GUI(3).X + 24 + 300 And Y >= GUI(3).Y + 29 + (i - LineOffset - (ChatPointer - ChatLines)) * 14 - 156 + 16 + 11 And Y <= GUI(3).Y + 29 + (i - LineOffset - (ChatPointer - ChatLines)) * 14 - 156 + 16 + 11 + 14 Then
                If ChatLines > 7 Then LineOffset = ChatLines - 7
                FindChatSender(i)
                Return True
            End If
        Next i
    End Function

    ''' <summary>
    ''' Closes the NPC dialog, window 8, when its 33 by 33 close button at offset (352, 264) is
    ''' pressed. Unlike the inventory, equipment and hero-skill checks, this one does not require
    ''' the window to be GUIOnTop. The click stamp means that during the next 0.3 s GameMouseInput
    ''' clears MouseButtonDown instead of walking.
    ''' </summary>
    Public Function CheckNPCChatClick(ByVal X As Integer, ByVal Y As Integer)
        If GUI(8).Visible = True And MouseButtonDown = True Then
            If X >= GUI(8).X + 352 And X <= GUI(8).X + 352 + 33 And Y >= GUI(8).Y + 264 And Y <= GUI(8).Y + 264 + 33 Then
                GUI(8).Visible = False
                CheckNPCChatClick = True
                ' ButtonLastClick is shared by every click handler in the module. Stamping it here
                ' delays the other debounced actions too: floor pickup (0.1 s), belt and equipment
                ' clicks (0.2 s), the map step (0.3 s) and menu buttons (0.5 s).
                ButtonLastClick = Date.Now.Ticks
                PlaySound("103.wav")
            End If
        End If
    End Function

    ''' <summary>
    ''' Same close pattern for the inventory, window 11, with its button at offset (232, 416). It
    ''' also requires window 11 to be GUIOnTop, so a close button hidden under another window cannot
    ''' be hit.
    ''' </summary>
    Public Function CheckInventoryClick(ByVal X As Integer, ByVal Y As Integer)
        If GUI(11).Visible = True And MouseButtonDown = True And GUIOnTop = 11 Then
            If X >= GUI(11).X + 232 And X <= GUI(11).X + 232 + 33 And Y >= GUI(11).Y + 416 And Y <= GUI(11).Y + 416 + 33 Then
                GUI(11).Visible = False
                CheckInventoryClick = True
                ButtonLastClick = Date.Now.Ticks
                PlaySound("103.wav")
            End If
        End If
    End Function

    ''' <summary>
    ''' Close button of the hero-skill panel, window 20, at offset (344, 200). It requires the panel
    ''' to be GUIOnTop.
    ''' </summary>
    Public Function CheckHeroSKillClick(ByVal X As Integer, ByVal Y As Integer)
        If GUI(20).Visible = True And MouseButtonDown = True And GUIOnTop = 20 Then
            If X >= GUI(20).X + 344 And X <= GUI(20).X + 344 + 33 And Y >= GUI(20).Y + 200 And Y <= GUI(20).Y + 200 + 33 Then
                GUI(20).Visible = False
                CheckHeroSKillClick = True
                ButtonLastClick = Date.Now.Ticks
                PlaySound("103.wav")
            End If
        End If
    End Function

    ''' <summary>
    ''' Close button of the equipment window, window 10, at offset (192, 288). It requires the
    ''' window to be GUIOnTop.
    ''' </summary>
    Public Function CheckCharEquipClick(ByVal X As Integer, ByVal Y As Integer)
        If GUI(10).Visible = True And MouseButtonDown = True And GUIOnTop = 10 Then
            If X >= GUI(10).X + 192 And X <= GUI(10).X + 192 + 33 And Y >= GUI(10).Y + 288 And Y <= GUI(10).Y + 288 + 33 Then
                GUI(10).Visible = False
                CheckCharEquipClick = True
                ButtonLastClick = Date.Now.Ticks
                PlaySound("103.wav")
            End If
        End If
    End Function

    ''' <summary>
    ''' Close button of the magic window, window 9, at offset (280, 400). Like the NPC dialog, it
    ''' acts even when another window is on top.
    ''' </summary>
    Public Function CheckCharMagicClick(ByVal X As Integer, ByVal Y As Integer)
        If GUI(9).Visible = True And MouseButtonDown = True Then
            If X >= GUI(9).X + 280 And X <= GUI(9).X + 280 + 33 And Y >= GUI(9).Y + 400 And Y <= GUI(9).Y + 400 + 33 Then
                GUI(9).Visible = False
                CheckCharMagicClick = True
                ButtonLastClick = Date.Now.Ticks
                PlaySound("103.wav")
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks for the first existing floor item, scanning slots 0..1000, that lies on the map cell
    ''' held in SelectCordX/SelectCordY. A pickup is requested only when the player stands on that
    ''' same cell, nothing is held, the button is down and more than 1,000,000 ticks (0.1 s) have
    ''' passed since ButtonLastClick.
    ''' </summary>
    Public Function CheckMouseOverFloorItem(ByVal X As Integer, ByVal Y As Integer)
        Dim i As Integer

        For i = 0 To 1000
            If FloorItem(i).Exist = True And FloorItem(i).CordX = SelectCordX And FloorItem(i).CordY = SelectCordY Then
                ' All pickup conditions are checked here, inside the cell match, so the loop still
                ' stops at the first item on the cell even when no pickup happens. One click
                ' therefore requests at most one item, even if several items share the cell.
                If HoldingItem = False And ButtonLastClick + 1000000 < Date.Now.Ticks And MouseButtonDown = True Then
                    If FloorItem(i).CordX = Actor.X And FloorItem(i).CordY = Actor.Y Then
                        ButtonLastClick = Date.Now.Ticks
                        CheckMouseOverFloorItem = True
                        ' PickupItem is given the item's ServerIndex, not the local slot number i.
                        PickupItem(FloorItem(i).ServerIndex)
                    End If
                End If
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' The hit box for the player's own character covers only the left half of the sprite width but
    ''' the full height. Example: with MainLeft 300 and CurrentWidth 64, X must be in 300..332. A
    ''' hit returns True even without a press, which ends GameMouseInput before NPCs, players, mobs
    ''' and walking, so clicking on your own character never starts a step.
    ''' </summary>
    Public Function CheckMouseOverActor(ByVal X As Integer, ByVal Y As Integer)
        If X >= Actor.MainLeft And X <= Actor.MainLeft + Actor.CurrentWidth / 2 And Y >= Actor.MainTop And Y <= Actor.MainTop + Actor.CurrentHeight Then
            HighlightOn = True
            HighlightType = 1
            Return True
        End If
    End Function

    ''' <summary>
    ''' Scans player slots 0..100 for the first existing player whose half-width box contains the
    ''' cursor, and records highlight type 2 and the slot. It returns True only for a press without
    ''' Shift. With Shift held it returns nothing, so GameMouseInput goes on to ActorMoveInput,
    ''' whose Shift branch sends an attack in the current direction.
    ''' </summary>
    Public Function CheckMouseOverPlayer(ByVal X As Integer, ByVal Y As Integer)
        Dim i As Integer

        For i = 0 To 100
            If X >= Player(i).MainLeft And X <= Player(i).MainLeft + Player(i).CurrentWidth / 2 And Y >= Player(i).MainTop And Y <= Player(i).MainTop + Player(i).CurrentHeight And Player(i).Exist = True Then
                HighlightOn = True
                HighlightType = 2
                HighlightIndex = i
                If MouseButtonDown = True And ShiftDown = False Then CheckMouseOverPlayer = True
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Mobs use the full CurrentWidth, unlike players and the player's own character. This routine
    ''' sets highlight type 4 and the slot index but never assigns a return value, so after a mob
    ''' hover GameMouseInput always continues to the walk or attack step.
    ''' </summary>
    Public Function CheckMouseOverMob(ByVal X As Integer, ByVal Y As Integer)
        Dim i As Integer

        For i = 0 To 1000
            If X >= Mob(i).MainLeft And X <= Mob(i).MainLeft + Mob(i).CurrentWidth And Y >= Mob(i).MainTop And Y <= Mob(i).MainTop + Mob(i).CurrentHeight And Mob(i).Exist = True Then
                HighlightOn = True
                HighlightType = 4
                HighlightIndex = i
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' NPC boxes use the full sprite width and set highlight type 3. A press with any button
    ''' returns True, which keeps the click from also walking the player. Only the left button sends
    ''' a click packet, and only when no map press is in progress.
    ''' </summary>
    Public Function CheckMouseOverNPC(ByVal X As Integer, ByVal Y As Integer)
        Dim i As Integer

        For i = 0 To 100
            If X >= NPC(i).MainLeft And X <= NPC(i).MainLeft + NPC(i).CurrentWidth And Y >= NPC(i).MainTop And Y <= NPC(i).MainTop + NPC(i).CurrentHeight And NPC(i).Exist = True Then
                HighlightOn = True
                HighlightType = 3
                HighlightIndex = i
                If MouseButtonDown = True Then
                    CheckMouseOverNPC = True
                    ' HighlightOn and HighlightType were set just above, so those two terms always
                    ' hold here. The real gates are MouseGameDown, the 1,000,000-tick (0.1 s) gap
                    ' since ButtonLastClick, and the left button.
                    If MouseGameDown = False And HighlightOn = True And HighlightType = 3 And ButtonLastClick + 1000000 < Date.Now.Ticks And MouseButtonType = MouseButtons.Left Then
                        ButtonLastClick = Date.Now.Ticks
                        Packets.SendClickNpc(NPC(HighlightIndex).ServerIndex)
                    End If
                End If
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Handles every mouse event on the game screen. The order of the checks sets their priority:
    ''' window-level checks first, then map entities, then dropping a held item, and finally walking
    ''' or attacking. Each check that returns True ends the call.
    ''' </summary>
    Public Sub GameMouseInput(ByVal Buttons As MouseButtons, ByVal X As Integer, ByVal Y As Integer)

        MouseButtonType = Buttons
        CursorX = X
        CursorY = Y

        'Misc. 
        HighlightOn = False

        ' Clicks on chat lines are handled first and do not end the call. The same click can
        ' therefore still be seen by the window checks below, including the extended hit area of
        ' window 3 in GUICheckDrag.
        If ChatExtended = True Then
            If MouseButtonDown = True And MouseGameDown = False Then
                ChatClick(X, Y)
            End If
        End If

        ' MouseGameDown is set once a press has reached the walk step (see below). While it holds,
        ' all window and panel checks are skipped, so a held map press keeps counting as map input
        ' even when the cursor passes over a window.
        If MouseGameDown = False Then
            If ChatExtendClick() = True Then Exit Sub
            If CheckNPCChatClick(X, Y) = True Then Exit Sub
            If CheckCharEquipClick(X, Y) = True Then Exit Sub
            If CheckCharMagicClick(X, Y) = True Then Exit Sub
            If CheckInventoryClick(X, Y) = True Then Exit Sub
            If CheckHeroSKillClick(X, Y) = True Then Exit Sub
            ' Inventory, equipment and belt checks consume the event only while no window is being
            ' dragged; during a drag the event falls through to CheckMouseOverGUI, which moves the
            ' window. CheckMouseOverInventory never assigns a return value, so its line only
            ' refreshes InventoryX, InventoryY and InventorySelect and never ends the call.
            If CheckMouseOverInventory(X, Y) = True And DragOn = False Then Exit Sub
            If CheckMouseOverEquip(X, Y) = True And DragOn = False Then Exit Sub
            If CheckMouseOverBelt(X, Y) = True And DragOn = False Then Exit Sub
            If CheckMouseOverGUI(X, Y) = True Then Exit Sub
        End If

        ' Map Events
        CheckMouseOverFloorItem(X, Y)
        ' Entities are tried in this order: floor-item pickup (which never ends the call), the
        ' player's own character, NPCs, other players, then mobs. The first three that match set
        ' the highlight, and their True results end the call under the conditions documented on
        ' each routine.
        If CheckMouseOverActor(X, Y) = True Then Exit Sub
        If CheckMouseOverNPC(X, Y) = True Then Exit Sub
        If CheckMouseOverPlayer(X, Y) = True Then Exit Sub
        If CheckMouseOverMob(X, Y) = True Then Exit Sub

        ' A press while holding something, more than 3,000,000 ticks (0.3 s) after the last stamp,
        ' sends a drop request. Only inventory holds (type 1) send one, using the item at the held
        ' grid position. Equipment (type 2) and belt (type 3) holds take the press without any
        ' request.
        If HoldingItem = True And ButtonLastClick + 3000000 < Date.Now.Ticks And MouseButtonDown = True Then
            ButtonLastClick = Date.Now.Ticks

            If HoldingItemType = 1 Then
                DropItem(Actor.InventoryItem(HoldingItemX, HoldingItemY).ServerIndex)
            End If

        ElseIf ButtonLastClick + 3000000 < Date.Now.Ticks Then
            ' Walking or attacking needs the same 0.3 s gap. Once a press gets this far,
            ' MouseGameDown marks it as a map press for the events that follow.
            ActorMoveInput()
            If MouseButtonDown = True Then MouseGameDown = True
        Else
            ' Within 0.3 s of a stamped click the down flag is cleared, so a press that just
            ' closed a window, swapped an item or opened a dialog does not also start a step.
            MouseButtonDown = False
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the tooltip on every call. TextOverlay is cleared and slots 0..10 emptied, then the
    ''' sources are tried in this order: hovered equipment slot, hero-skill icon, inventory cell,
    ''' menu-bar button, and finally floor items, but only if nothing else turned the overlay on. A
    ''' later source overwrites the position and the slots it writes, and slots it does not write
    ''' keep earlier text. TextOverlayType is 0 for item, button and floor text and 1 for hero-skill
    ''' text.
    ''' </summary>
    Public Sub CheckForTextOverlay()

        Dim i As Short
        Dim j As Short

        TextOverlay = False

        For i = 0 To 10
            TextOverlayText(i) = ""
        Next i

        If GUI(10).Visible = True Then
            If EquipSelect = True And Actor.EquipItem(EquipSelectIndex).Exist = True Then
                TextOverlay = True
                ' The tooltip is skipped when the hovered slot is the one currently picked up, but
                ' TextOverlay stays True in that case. The box is drawn 35 px below the slot's top
                ' edge (31 for the slot height plus 4).
                If TextOverlay = True And Not (EquipSelectIndex = HoldingItemIndex And HoldingItem = True) Then
                    TextOverlayX = EquipSelectX
                    TextOverlayY = EquipSelectY + 31 + 4
                    TextOverlayType = 0
                    TextOverlayText(0) = Actor.EquipItem(EquipSelectIndex).Name
                    ' After the name in slot 0, the AddEquipItem routines add the stat lines in
                    ' this fixed order.
                    AddEquipItemACMAC()
                    AddEquipItemDCMCSC()
                    AddEquipItemHoly()
                    AddEquipItemMagicEvasion()
                    AddEquipItemAttackSpeed()
                    AddEquipItemAccuracy()
                    AddEquipItemAgility()
                    AddEquipItemPotionHP()
                    AddEquipItemPotionMP()
                    AddEquipItemHPRecovery()
                    AddEquipItemMPRecovery()
                    AddEquipItemReq()
                    AddEquipItemWeightDura()
                End If

            End If
        End If

        ' The hero-skill panel holds nine 50 by 50 icons in a 3 by 3 grid with a 52 px pitch,
        ' starting at offset (24, 64). Bounds are strict, so the 2 px gaps and the icon edges show
        ' no tooltip. Row one holds skills 0..2, row two 3..5 and row three 6..8. Each tooltip is
        ' anchored at its icon's left edge, 52 px below the icon's top.
        If GUI(20).Visible = True Then
            If CursorX > GUI(20).X + 24 And CursorX < GUI(20).X + 24 + 50 And CursorY > GUI(20).Y + 64 And CursorY < GUI(20).Y + 64 + 50 Then
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24
                TextOverlayY = GUI(20).Y + 64 + 52

                ' Each skill tooltip has the same layout. Fixed slots hold the title, a blank line
                ' and the description, ending in a blank. The remaining lines each go into the
                ' first empty slot: the current bonus when the level is above 0, the next bonus
                ' and the required level while the level is below the cap of 20, then a blank line
                ' and the activation key.
                TextOverlayText(0) = "Imperium"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily increases the attributes"
                TextOverlayText(3) = "of the hero."
                TextOverlayText(4) = " "

                ' Worked example for Imperium at level 4. Slot 5 gets "Current Level: DC + 4",
                ' slot 6 "Next Level: DC + 5", slot 7 "Required Level: 12", slot 8 a blank and
                ' slot 9 the key line, and the title becomes "Imperium - Level 4". At level 20
                ' only the current line is added, so the blank lands in slot 6 and the key line in
                ' slot 7.
                If Actor.HeroSkils(0).Level <> 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: DC + " & Actor.HeroSkils(0).Level
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(0).Level <> 20 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: DC + " & Actor.HeroSkils(0).Level + 1
                            Exit For
                        End If
                    Next i
                End If

                ' The required level shown is the current level times 3, so level 4 shows 12. At
                ' level 0 the first branch fails and the ElseIf shows 1. At level 20 neither
                ' branch runs, so no requirement line is added.
                If Actor.HeroSkils(0).Level <> 20 And Actor.HeroSkils(0).Level <> 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(0).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(0).Level <> 20 And Actor.HeroSkils(0).Level = 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If

                ' The blank goes into the first empty slot and the key hint into the slot after
                ' it. For the first three skills the search stops at slot 9, so the hint lands at
                ' most in slot 10.
                For i = 0 To 9
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad7"
                        Exit For
                    End If
                Next i

                ' The level suffix is added last, so slot 0 reads, for example, "Imperium - Level
                ' 4". Level 0 leaves the bare name.
                If Actor.HeroSkils(0).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(0).Level

                'Arcane
            ElseIf CursorX > GUI(20).X + 24 + 52 And CursorX < GUI(20).X + 24 + 50 + 52 And CursorY > GUI(20).Y + 64 And CursorY < GUI(20).Y + 64 + 50 Then
                ' Second column of row one. The cursor must lie strictly between X+76 and X+126
                ' (24 + 52 and 24 + 50 + 52). The bonus line works like Imperium's, with MC
                ' instead of DC.
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24 + 52
                TextOverlayY = GUI(20).Y + 64 + 52

                TextOverlayText(0) = "Arcane"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily increases the attributes"
                TextOverlayText(3) = "of the hero."
                TextOverlayText(4) = " "

                If Actor.HeroSkils(1).Level <> 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: MC + " & Actor.HeroSkils(1).Level
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(1).Level <> 20 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: MC + " & Actor.HeroSkils(1).Level + 1
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(1).Level <> 20 And Actor.HeroSkils(1).Level <> 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(1).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(1).Level <> 20 And Actor.HeroSkils(1).Level = 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If

                For i = 0 To 9
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad8"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(1).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(1).Level

                'Divine
            ElseIf CursorX > GUI(20).X + 24 + 52 + 52 And CursorX < GUI(20).X + 24 + 50 + 52 + 52 And CursorY > GUI(20).Y + 64 And CursorY < GUI(20).Y + 64 + 50 Then
                ' Third column of row one, strictly between X+128 and X+178. The bonus is SC, plus
                ' 1 per level.
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24 + 52 + 52
                TextOverlayY = GUI(20).Y + 64 + 52

                TextOverlayText(0) = "Divine"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily increases the attributes"
                TextOverlayText(3) = "of the hero."
                TextOverlayText(4) = " "

                If Actor.HeroSkils(2).Level <> 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: SC + " & Actor.HeroSkils(2).Level
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(2).Level <> 20 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: SC + " & Actor.HeroSkils(2).Level + 1
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(2).Level <> 20 And Actor.HeroSkils(2).Level <> 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(2).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(2).Level <> 20 And Actor.HeroSkils(2).Level = 0 Then
                    For i = 0 To 9
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If

                For i = 0 To 9
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad9"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(2).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(2).Level

                'Brute
            ElseIf CursorX > GUI(20).X + 24 And CursorX < GUI(20).X + 24 + 50 And CursorY > GUI(20).Y + 64 + 52 And CursorY < GUI(20).Y + 64 + 50 + 52 Then
                ' First icon of row two, strictly between Y+116 and Y+166. The bonus is 10 HP and
                ' 1 AC per level, so level 3 reads "HP + 30  AC + 3" and its next line "HP + 40
                ' AC + 4". From this skill on, the empty-slot searches run up to slot 10.
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24
                TextOverlayY = GUI(20).Y + 64 + 52 + 52

                TextOverlayText(0) = "Brute"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily increases the health"
                TextOverlayText(3) = "and physical defence of the hero."
                TextOverlayText(4) = " "

                If Actor.HeroSkils(3).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: HP + " & Actor.HeroSkils(3).Level * 10 & "  AC + " & Actor.HeroSkils(3).Level
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(3).Level <> 20 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: HP + " & (Actor.HeroSkils(3).Level + 1) * 10 & "  AC + " & Actor.HeroSkils(3).Level + 1
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(3).Level <> 20 And Actor.HeroSkils(3).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(3).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(3).Level <> 20 And Actor.HeroSkils(3).Level = 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If
                For i = 0 To 10
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad4"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(3).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(3).Level

                'Voodoo
            ElseIf CursorX > GUI(20).X + 24 + 52 And CursorX < GUI(20).X + 24 + 50 + 52 And CursorY > GUI(20).Y + 64 + 52 And CursorY < GUI(20).Y + 64 + 50 + 52 Then
                ' Middle of row two. Mana rises by 12 per level and MAC by 1, so level 5 reads "MP
                ' + 60  MAC + 5" and its next level "MP + 72  MAC + 6".
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24 + 52
                TextOverlayY = GUI(20).Y + 64 + 52 + 52

                TextOverlayText(0) = "Voodoo"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily increases the mana"
                TextOverlayText(3) = "and magical defence of the hero."
                TextOverlayText(4) = " "

                If Actor.HeroSkils(4).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: MP + " & Actor.HeroSkils(4).Level * 12 & "  MAC + " & Actor.HeroSkils(4).Level
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(4).Level <> 20 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: MP + " & (Actor.HeroSkils(4).Level + 1) * 12 & "  MAC + " & Actor.HeroSkils(4).Level + 1
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(4).Level <> 20 And Actor.HeroSkils(4).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(4).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(4).Level <> 20 And Actor.HeroSkils(4).Level = 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If
                For i = 0 To 10
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad5"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(4).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(4).Level

                'Rejuvenate
            ElseIf CursorX > GUI(20).X + 24 + 52 + 52 And CursorX < GUI(20).X + 24 + 50 + 52 + 52 And CursorY > GUI(20).Y + 64 + 52 And CursorY < GUI(20).Y + 64 + 50 + 52 Then
                ' The description takes one extra line, so the fixed text fills slots 0..5 and the
                ' dynamic lines start at slot 6. Both regeneration bonuses are 10% per level, so
                ' level 2 shows "HP + 20%  MP + 20%".
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24 + 52 + 52
                TextOverlayY = GUI(20).Y + 64 + 52 + 52

                TextOverlayText(0) = "Rejuvenate"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily increases the health"
                TextOverlayText(3) = "and mana regeneration of the "
                TextOverlayText(4) = "hero."
                TextOverlayText(5) = " "

                If Actor.HeroSkils(5).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: HP + " & Actor.HeroSkils(5).Level * 10 & "%  MP + " & Actor.HeroSkils(5).Level * 10 & "%"
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(5).Level <> 20 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: HP + " & (Actor.HeroSkils(5).Level + 1) * 10 & "%  MP + " & (Actor.HeroSkils(5).Level + 1) * 10 & "%"
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(5).Level <> 20 And Actor.HeroSkils(5).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(5).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(5).Level <> 20 And Actor.HeroSkils(5).Level = 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If
                For i = 0 To 10
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad6"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(5).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(5).Level
                'Lavish
            ElseIf CursorX > GUI(20).X + 24 And CursorX < GUI(20).X + 24 + 50 And CursorY > GUI(20).Y + 64 + 52 + 52 And CursorY < GUI(20).Y + 64 + 50 + 52 + 52 Then
                ' First icon of row three, strictly between Y+168 and Y+218. The tooltip is
                ' anchored at Y+220. The bonus is 4% per level, so level 5 reads "20% experience
                ' of gold".
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24
                TextOverlayY = GUI(20).Y + 64 + 52 + 52 + 52

                TextOverlayText(0) = "Lavish"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily gives the hero extra gold"
                TextOverlayText(3) = "from every monster killed. The gold"
                TextOverlayText(4) = "recieved depends on the monster."
                TextOverlayText(5) = " "

                If Actor.HeroSkils(6).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: " & Actor.HeroSkils(6).Level * 4 & "% experience of gold"
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(6).Level <> 20 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: " & (Actor.HeroSkils(6).Level + 1) * 4 & "% experience of gold"
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(6).Level <> 20 And Actor.HeroSkils(6).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(6).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(6).Level <> 20 And Actor.HeroSkils(6).Level = 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If
                For i = 0 To 10
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad1"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(6).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(6).Level
                'Imbibe
            ElseIf CursorX > GUI(20).X + 24 + 52 And CursorX < GUI(20).X + 24 + 50 + 52 And CursorY > GUI(20).Y + 64 + 52 + 52 And CursorY < GUI(20).Y + 64 + 50 + 52 + 52 Then
                ' Middle of row three. The bonus is 3% per level, so level 7 reads "21% experience
                ' increase", with the next level at 24% and a required level of 21.
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24 + 52
                TextOverlayY = GUI(20).Y + 64 + 52 + 52 + 52

                TextOverlayText(0) = "Imbibe"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily gives the hero extra"
                TextOverlayText(3) = "experience from any monsters"
                TextOverlayText(4) = "killed."
                TextOverlayText(5) = " "

                If Actor.HeroSkils(7).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: " & Actor.HeroSkils(7).Level * 3 & "% experience increase"
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(7).Level <> 20 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: " & (Actor.HeroSkils(7).Level + 1) * 3 & "% experience increase"
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(7).Level <> 20 And Actor.HeroSkils(7).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(7).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(7).Level <> 20 And Actor.HeroSkils(7).Level = 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If
                For i = 0 To 10
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad2"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(7).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(7).Level
                'Aptitude
            ElseIf CursorX > GUI(20).X + 24 + 52 + 52 And CursorX < GUI(20).X + 24 + 50 + 52 + 52 And CursorY > GUI(20).Y + 64 + 52 + 52 And CursorY < GUI(20).Y + 64 + 50 + 52 + 52 Then
                ' Last icon. The bonus is 6% per level, so level 10 reads 60%, with the next level
                ' at 66% and a required level of 30.
                TextOverlayType = 1
                TextOverlay = True

                TextOverlayX = GUI(20).X + 24 + 52 + 52
                TextOverlayY = GUI(20).Y + 64 + 52 + 52 + 52

                TextOverlayText(0) = "Aptitude"
                TextOverlayText(1) = " "
                TextOverlayText(2) = "Temporarily gives the hero extra"
                TextOverlayText(3) = "experience from usage of any"
                TextOverlayText(4) = "spells."
                TextOverlayText(5) = " "

                If Actor.HeroSkils(8).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Current Level: " & Actor.HeroSkils(8).Level * 6 & "% experience increase"
                            Exit For
                        End If
                    Next i
                End If
                If Actor.HeroSkils(8).Level <> 20 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Next Level: " & (Actor.HeroSkils(8).Level + 1) * 6 & "% experience increase"
                            Exit For
                        End If
                    Next i
                End If

                If Actor.HeroSkils(8).Level <> 20 And Actor.HeroSkils(8).Level <> 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: " & Actor.HeroSkils(8).Level * 3
                            Exit For
                        End If
                    Next i
                ElseIf Actor.HeroSkils(8).Level <> 20 And Actor.HeroSkils(8).Level = 0 Then
                    For i = 0 To 10
                        If TextOverlayText(i) = "" Then
                            TextOverlayText(i) = "Required Level: 1"
                            Exit For
                        End If
                    Next i
                End If
                For i = 0 To 10
                    If TextOverlayText(i) = "" Then
                        TextOverlayText(i) = " "
                        TextOverlayText(i + 1) = "To active press NumPad3"
                        Exit For
                    End If
                Next i

                If Actor.HeroSkils(8).Level > 0 Then TextOverlayText(0) = TextOverlayText(0) & " - Level " & Actor.HeroSkils(8).Level

            ElseIf CursorX >= GUI(20).X And CursorY >= GUI(20).Y And CursorX <= GUI(20).X + GUI(20).Width And CursorY <= GUI(20).Y + GUI(20).Height Then
                TextOverlay = False
            End If
        End If
        ' InventorySelect is refreshed only while the inventory is visible and on top (see
        ' CheckMouseOverInventory). While another window covers the inventory, the last hover
        ' state is reused here.
        If GUI(11).Visible = True Then
            If InventorySelect = True And Actor.InventoryItem(InventoryX, InventoryY).Exist = True Then
                TextOverlay = True
                ' When the hovered cell is the picked-up item, the Else clears TextOverlay, which
                ' also removes any equipment or hero-skill overlay set above.
                If TextOverlay = True And Not (InventoryX = HoldingItemX And InventoryY = HoldingItemY And HoldingItem = True) Then
                    TextOverlayX = GUI(11).X + 19 + InventoryX * 38
                    ' The tooltip sits at the cell's left edge and 4 px below its bottom. Column
                    ' 2, row 0 gives X + 19 + 76 = X + 95 and Y + 71 + 38 + 4 = Y + 113.
                    TextOverlayY = GUI(11).Y + 7 + 64 + (InventoryY + 1) * 38 + 4
                    TextOverlayType = 0
                    TextOverlayText(0) = Actor.InventoryItem(InventoryX, InventoryY).Name
                    AddInventoryItemACMAC()
                    AddInventoryItemDCMCSC()
                    AddInventoryItemHoly()
                    AddInventoryItemMagicEvasion()
                    AddInventoryItemAttackSpeed()
                    AddInventoryItemAccuracy()
                    AddInventoryItemAgility()
                    AddInventoryItemPotionHP()
                    AddInventoryItemPotionMP()
                    AddInventoryItemHPRecovery()
                    AddInventoryItemMPRecovery()
                    AddInventoryItemReq()
                    AddInventoryItemWeightDura()
                Else
                    TextOverlay = False
                End If
            End If
        End If

        ' Menu-bar hints sit 35 px left of and 30 px above the button's stored position. Only
        ' indices 0, 1, 2 and 5 get text. For any other selected button the overlay is turned on
        ' with whatever slot 0 already holds.
        If GUIButtonIsSelected = True Then
            TextOverlay = True
            TextOverlayX = GUIButtonX - 35
            TextOverlayY = GUIButtonY - 30
            TextOverlayType = 0
            If GUIButtonSelected = 0 Then
                TextOverlayText(0) = "Equipment (F10)"
            ElseIf GUIButtonSelected = 1 Then
                TextOverlayText(0) = "Inventory (F9)"
            ElseIf GUIButtonSelected = 2 Then
                TextOverlayText(0) = "Skills Book (F11)"
            ElseIf GUIButtonSelected = 5 Then
                TextOverlayText(0) = "Map (Tab)"
            End If
        End If

        If TextOverlay = False Then
            'MOUSE OVER FLOOR ITEMS
            FindTarget()
            ' Floor names show only when no other source claimed the overlay. FindTarget is called
            ' just before this scan reads SelectCordX/SelectCordY. Every item on the cell
            ' overwrites slot 0, so with several items the highest matching slot's name is shown,
            ' while j counts the matches.
            i = 0
            For i = 0 To 1000
                If FloorItem(i).Exist = True Then
                    If FloorItem(i).CordX = SelectCordX And FloorItem(i).CordY = SelectCordY Then
                        TextOverlayType = 0
                        TextOverlayText(0) = FloorItem(i).Name
                        j = j + 1
                    End If
                End If

                ' The early exit compares the number of matches on this cell with TotalFloorItems.
                ' It fires only when every floor item lies on this cell, or after slot 0 when
                ' TotalFloorItems is 0 and slot 0 did not match.
                If j = TotalFloorItems Then Exit For
            Next i
            ' The floor tooltip follows the cursor, offset 15 px right and 15 px down.
            If j <> 0 Then
                TextOverlay = True
                TextOverlayX = CursorX + 15
                TextOverlayY = CursorY + 15
            End If
        End If

    End Sub

    ''' <summary>
    ''' Eight 35 by 35 belt slots in window 19, at X offset 23 + 39 * n and Y offset 7; index 2, for
    ''' example, sits at offset 101. Hovering alone returns True, which ends GameMouseInput's pass
    ''' unless a window is being dragged. BeltSelect is cleared on entry, while BeltIndex keeps its
    ''' last value when no slot is hovered, which is why every click branch below also requires
    ''' BeltSelect.
    ''' </summary>
    Public Function CheckMouseOverBelt(ByVal X As Integer, ByVal Y As Integer)

        BeltSelect = False

        If GUI(19).Visible = True And GUIOnTop = 19 Then

            If X >= GUI(19).X + 23 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 23 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 1
                BeltSelectX = GUI(19).X + 23
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 0
                CheckMouseOverBelt = True
            ElseIf X >= GUI(19).X + 62 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 62 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 2
                BeltSelectX = GUI(19).X + 62
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 1
                CheckMouseOverBelt = True
            ElseIf X >= GUI(19).X + 101 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 101 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 3
                BeltSelectX = GUI(19).X + 101
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 2
                CheckMouseOverBelt = True
            ElseIf X >= GUI(19).X + 140 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 140 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 4
                BeltSelectX = GUI(19).X + 140
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 3
                CheckMouseOverBelt = True
            ElseIf X >= GUI(19).X + 179 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 179 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 5
                BeltSelectX = GUI(19).X + 179
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 4
                CheckMouseOverBelt = True
            ElseIf X >= GUI(19).X + 218 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 218 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 6
                BeltSelectX = GUI(19).X + 218
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 5
                CheckMouseOverBelt = True
            ElseIf X >= GUI(19).X + 257 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 257 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 7
                BeltSelectX = GUI(19).X + 257
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 6
                CheckMouseOverBelt = True
            ElseIf X >= GUI(19).X + 296 And Y >= GUI(19).Y + 7 And X <= GUI(19).X + 296 + 35 And Y <= GUI(19).Y + 7 + 35 Then
                'Belt 8
                BeltSelectX = GUI(19).X + 296
                BeltSelectY = GUI(19).Y + 7
                BeltSelect = True
                BeltIndex = 7
                CheckMouseOverBelt = True
            End If

            ' Clicks need the left button and more than 2,000,000 ticks (0.2 s) since
            ' ButtonLastClick, and they are tried in order. First: pick up the hovered belt item
            ' as type 3. Second: click its own slot again to release it. Third: drop a held
            ' inventory item onto the slot. Fourth: drop a held belt item onto another slot to
            ' swap. Because the second case comes before the fourth, releasing on the origin slot
            ' never calls SwopBeltItemToBeltSlot. A held equipment item (type 2) matches no case.
            If MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = False And Actor.BeltItem(BeltIndex).Exist = True And Date.Now.Ticks > ButtonLastClick + 2000000 And BeltSelect = True Then
                ButtonLastClick = Date.Now.Ticks
                HoldingItemIndex = BeltIndex
                HoldingItem = True
                HoldingItemImage = Actor.BeltItem(BeltIndex).Look
                HoldingItemType = 3
                Return True
            ElseIf MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = True And HoldingItemIndex = BeltIndex And Date.Now.Ticks > ButtonLastClick + 2000000 And BeltSelect = True And HoldingItemType = 3 Then
                ButtonLastClick = Date.Now.Ticks
                HoldingItem = False
                Return True
            ElseIf MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = True And Date.Now.Ticks > ButtonLastClick + 2000000 And BeltSelect = True And HoldingItemType = 1 Then
                ButtonLastClick = Date.Now.Ticks
                HoldingItem = False
                ' The inventory item is identified by its grid position,
                ' HoldingItemX/HoldingItemY, not by a server index.
                SwopInventoryItemToBeltSlot(BeltIndex, HoldingItemX, HoldingItemY)
                Return True
            ElseIf MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = True And Date.Now.Ticks > ButtonLastClick + 2000000 And BeltSelect = True And HoldingItemType = 3 Then
                ButtonLastClick = Date.Now.Ticks
                HoldingItem = False
                SwopBeltItemToBeltSlot(HoldingItemIndex, BeltIndex)
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Thirteen slots of window 10, indices 0..12, with a 38 px column pitch. Row Y+191 holds 0 and
    ''' 1, row Y+227 holds 2..6, and row Y+263 holds 7..10. Slots 11 and 12 sit higher, at (99, 96)
    ''' and (56, 104). Each test is a separate If, so where hit boxes overlapped the later slot
    ''' would win. Hovering alone returns True. EquipSelectWidth and EquipSelectHeight are always 34
    ''' and 31, whatever the hit box size.
    ''' </summary>
    Public Function CheckMouseOverEquip(ByVal X As Integer, ByVal Y As Integer)
        EquipSelect = False
        If GUI(10).Visible = True And GUIOnTop = 10 Then

            If X >= GUI(10).X + 21 And Y >= GUI(10).Y + 191 And X <= GUI(10).X + 21 + 35 And Y <= GUI(10).Y + 191 + 32 Then
                'Head
                EquipSelectX = GUI(10).X + 21
                EquipSelectY = GUI(10).Y + 191
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 0
                CheckMouseOverEquip = True
            End If
            If X >= GUI(10).X + 173 And Y >= GUI(10).Y + 191 And X <= GUI(10).X + 173 + 35 And Y <= GUI(10).Y + 191 + 32 Then
                'Neck
                EquipSelectX = GUI(10).X + 173
                EquipSelectY = GUI(10).Y + 191
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 1
                CheckMouseOverEquip = True
            End If
            If X >= GUI(10).X + 21 And Y >= GUI(10).Y + 227 And X <= GUI(10).X + 21 + 35 And Y <= GUI(10).Y + 227 + 32 Then
                'Weapon
                EquipSelectX = GUI(10).X + 21
                EquipSelectY = GUI(10).Y + 227
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 2
                CheckMouseOverEquip = True
            End If
            If X >= GUI(10).X + 59 And Y >= GUI(10).Y + 227 And X <= GUI(10).X + 59 + 35 And Y <= GUI(10).Y + 227 + 32 Then
                'Shield
                EquipSelectX = GUI(10).X + 59
                EquipSelectY = GUI(10).Y + 227
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 3
                CheckMouseOverEquip = True
            End If
            If X >= GUI(10).X + 97 And Y >= GUI(10).Y + 227 And X <= GUI(10).X + 97 + 35 And Y <= GUI(10).Y + 227 + 32 Then
                'Necklace
                EquipSelectX = GUI(10).X + 97
                EquipSelectY = GUI(10).Y + 227
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 4
                CheckMouseOverEquip = True
            End If
            If X >= GUI(10).X + 135 And Y >= GUI(10).Y + 227 And X <= GUI(10).X + 135 + 35 And Y <= GUI(10).Y + 227 + 32 Then
                'Armlet
                EquipSelectX = GUI(10).X + 135
                EquipSelectY = GUI(10).Y + 227
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 5
                CheckMouseOverEquip = True

            End If
            If X >= GUI(10).X + 173 And Y >= GUI(10).Y + 227 And X <= GUI(10).X + 173 + 35 And Y <= GUI(10).Y + 227 + 32 Then
                'Clothes
                EquipSelectX = GUI(10).X + 173
                EquipSelectY = GUI(10).Y + 227
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 6
                CheckMouseOverEquip = True
            End If

            If X >= GUI(10).X + 21 And Y >= GUI(10).Y + 263 And X <= GUI(10).X + 21 + 35 And Y <= GUI(10).Y + 263 + 32 Then
                EquipSelectX = GUI(10).X + 21
                EquipSelectY = GUI(10).Y + 263
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 7
                CheckMouseOverEquip = True
            End If

            If X >= GUI(10).X + 59 And Y >= GUI(10).Y + 263 And X <= GUI(10).X + 59 + 35 And Y <= GUI(10).Y + 263 + 32 Then
                'BOOTS
                EquipSelectX = GUI(10).X + 59
                EquipSelectY = GUI(10).Y + 263
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 8
                CheckMouseOverEquip = True
            End If
            If X >= GUI(10).X + 97 And Y >= GUI(10).Y + 263 And X <= GUI(10).X + 97 + 35 And Y <= GUI(10).Y + 263 + 32 Then
                EquipSelectX = GUI(10).X + 97
                EquipSelectY = GUI(10).Y + 263
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 9
                CheckMouseOverEquip = True
            End If

            If X >= GUI(10).X + 135 And Y >= GUI(10).Y + 263 And X <= GUI(10).X + 135 + 35 And Y <= GUI(10).Y + 263 + 32 Then
                EquipSelectX = GUI(10).X + 135
                EquipSelectY = GUI(10).Y + 263
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 10
                CheckMouseOverEquip = True
            End If
            'POISON ITEM (HONEY)
            If X >= GUI(10).X + 99 And Y >= GUI(10).Y + 96 And X <= GUI(10).X + 99 + 31 And Y <= GUI(10).Y + 96 + 34 Then
                EquipSelectX = GUI(10).X + 99
                EquipSelectY = GUI(10).Y + 96
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 11
                CheckMouseOverEquip = True
            End If
            'GHOST ITEM
            If X >= GUI(10).X + 56 And Y >= GUI(10).Y + 104 And X <= GUI(10).X + 56 + 34 And Y <= GUI(10).Y + 104 + 34 Then
                EquipSelectX = GUI(10).X + 56
                EquipSelectY = GUI(10).Y + 104
                EquipSelectHeight = 31
                EquipSelectWidth = 34
                EquipSelect = True
                EquipSelectIndex = 12
                CheckMouseOverEquip = True
            End If

            ' Clicks need the left button and more than 0.2 s since ButtonLastClick. The cases
            ' are: pick up an equipped item as type 2; release it on its own slot; an inventory
            ' item over an occupied slot only posts a chat message, without stamping
            ' ButtonLastClick; an inventory item onto an empty slot sends RequestItemMove with
            ' first argument 0; an equipment item onto a slot sends RequestItemMove with first
            ' argument 1.
            If MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = False And Actor.EquipItem(EquipSelectIndex).Exist = True And Date.Now.Ticks > ButtonLastClick + 2000000 And EquipSelect = True Then
                ButtonLastClick = Date.Now.Ticks
                HoldingItemIndex = EquipSelectIndex
                HoldingItem = True
                HoldingItemImage = Actor.EquipItem(EquipSelectIndex).Look
                HoldingItemType = 2
                Return True
            ElseIf MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = True And HoldingItemIndex = EquipSelectIndex And Date.Now.Ticks > ButtonLastClick + 2000000 And EquipSelect = True And HoldingItemType = 2 Then
                ButtonLastClick = Date.Now.Ticks
                HoldingItem = False
                Return True
            ElseIf MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = True And Date.Now.Ticks > ButtonLastClick + 2000000 And EquipSelect = True And HoldingItemType = 1 And Actor.EquipItem(EquipSelectIndex).Exist Then
                MirText.AddChat("You must first remove the item that is equipped!", ChatColours.White, -1)
            ElseIf MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = True And Date.Now.Ticks > ButtonLastClick + 2000000 And EquipSelect = True And HoldingItemType = 1 And Not Actor.EquipItem(EquipSelectIndex).Exist Then
                ButtonLastClick = Date.Now.Ticks
                Dim ToSlot As Boolean
                ' This branch already requires the target slot to be empty, so ToSlot is always
                ' True here.
                If Not Actor.EquipItem(EquipSelectIndex).Exist Then ToSlot = True
                RequestItemMove(0, Actor.InventoryItem(HoldingItemX, HoldingItemY).ServerIndex, Actor.EquipItem(EquipSelectIndex).ServerIndex, ToSlot, EquipSelectIndex, 0, 0)
                Return True
            ElseIf MouseButtonDown = True And MouseButtonType = MouseButtons.Left And HoldingItem = True And Date.Now.Ticks > ButtonLastClick + 2000000 And EquipSelect = True And HoldingItemType = 2 Then
                ButtonLastClick = Date.Now.Ticks
                Dim ToSlot As Boolean
                ' ToSlot is True only for an empty target. The target's ServerIndex is passed
                ' either way.
                If Not Actor.EquipItem(EquipSelectIndex).Exist Then ToSlot = True
                RequestItemMove(1, Actor.EquipItem(HoldingItemIndex).ServerIndex, Actor.EquipItem(EquipSelectIndex).ServerIndex, ToSlot, EquipSelectIndex, 0, 0)
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' The inventory grid is 6 columns by 8 rows of 38 px cells, starting at offset (19, 71) (7 +
    ''' 64). Bounds are strict, so a cursor exactly on a cell edge matches neither neighbour: X =
    ''' GUI(11).X + 57 is in neither column 0 nor column 1. InventoryX and InventoryY keep their
    ''' previous values when the cursor is off the grid on that axis, so readers must check
    ''' InventorySelect first. No return value is ever assigned.
    ''' </summary>
    Public Function CheckMouseOverInventory(ByVal X As Integer, ByVal Y As Integer)

        Dim i As Integer
        Dim XOn As Boolean
        Dim YON As Boolean

        If GUI(11).Visible = True And GUIOnTop = 11 Then
            For i = 0 To 5
                If X > GUI(11).X + 19 + i * 38 And X < GUI(11).X + 19 + (i + 1) * 38 Then
                    XOn = True
                    InventoryX = i
                End If
            Next i
            For i = 0 To 7
                If Y > GUI(11).Y + 7 + 64 + i * 38 And Y < GUI(11).Y + 7 + 64 + (i + 1) * 38 Then
                    YON = True
                    InventoryY = i
                End If
            Next i
            ' A cell counts as hovered only when both axes matched during this call.
            If XOn = True And YON = True Then
                InventorySelect = True
            Else
                InventorySelect = False
            End If
        End If

    End Function

#End Region

#Region "GUI & Chat Management"

    Public Function GUICheckDrag(ByVal I As Integer, ByVal x As Integer, ByVal y As Integer) As Integer '1 for over
        If GUI(I).Exist = True And GUI(I).Visible And GUI(I).Screen = Screen Then
            ' A drag continues only with the left button, more than 4,000,000 ticks (0.4 s) since
            ' ButtonLastClick, and more than 1,000,000 ticks (0.1 s) since the drag started. The
            ' new position is the cursor plus the stored offset: a window at X 100 grabbed with
            ' the cursor at 130 stores DragX -30, and with the cursor at 200 it moves to 170.
            If GUI(I).Dragable = True And DragOn = True And DragItem = I And MouseButtonType = MouseButtons.Left And GUI(I).Visible And Date.Now.Ticks > ButtonLastClick + 4000000 And Date.Now.Ticks > GUI(I).DragTick + 1000000 Then
                GUI(I).X = CursorX + GUI(I).DragX
                GUI(I).Y = CursorY + GUI(I).DragY
                GUICheckDrag = True
                GUISelected = I
                GUISelect = True
                Return 2
            ElseIf (GUI(I).Selectable = True And x >= GUI(I).X And y >= GUI(I).Y And x <= GUI(I).X + GUI(I).Width And y <= GUI(I).Y + GUI(I).Height And Not (I = 3 And ChatExtended = True)) Or (GUI(I).Selectable = True And x >= GUI(I).X And y >= GUI(I).Y - 156 + 16 + 11 And x <= GUI(I).X + GUI(I).Width And y <= GUI(I).Y + GUI(I).Height And I = 3 And ChatExtended = True) And Date.Now.Ticks > ButtonLastClick + 4000000 Then
                GUISelected = I
                GUISelect = True
                GUIOnTop = I
                If MouseButtonDown = True Then
                    ' A press on a draggable window arms a drag: it stamps DragTick, stores the
                    ' window-minus-cursor offset and sets DragOn and DragItem. The window only
                    ' moves on later calls, through the first branch, once 0.1 s has passed.
                    If I = GUISelected And GUI(I).Dragable = True And DragOn = False And MouseButtonType = MouseButtons.Left And GUI(I).Visible And Date.Now.Ticks > ButtonLastClick + 4000000 Then
                        GUI(I).DragTick = Date.Now.Ticks
                        GUI(I).DragX = GUI(I).X - CursorX
                        GUI(I).DragY = GUI(I).Y - CursorY
                        DragOn = True
                        DragItem = I
                    End If
                End If
                Return 1
            ElseIf (x >= GUI(I).X And y >= GUI(I).Y And x <= GUI(I).X + GUI(I).Width And y <= GUI(I).Y + GUI(I).Height And Not (I = 3 And ChatExtended = True)) Or (x >= GUI(I).X And y >= GUI(I).Y - 156 + 16 + 11 And x <= GUI(I).X + GUI(I).Width And y <= GUI(I).Y + GUI(I).Height And I = 3 And ChatExtended = True) Then
                Return 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Tests the top window first so it wins where windows overlap, then every other window in
    ''' 0..50. Returns True when any window is hit; otherwise no value is assigned.
    ''' </summary>
    Public Function CheckMouseOverGUI(ByVal X As Integer, ByVal Y As Integer)
        Dim i As Integer

        GUISelect = False

        ' The ElseIf calls GUICheckDrag again for the same window, so its tests and side effects
        ' run a second time whenever the first call did not return 1.
        If GUICheckDrag(GUIOnTop, X, Y) = 1 Then
            Return True
        ElseIf GUICheckDrag(GUIOnTop, X, Y) = 2 Then
            Return True
        Else
            ' In this loop a hover result does not stop the scan, so a later selectable window
            ' under the cursor replaces GUIOnTop. A drag result stops the scan.
            For i = 0 To 50
                If GUIOnTop <> i Then
                    If GUICheckDrag(i, X, Y) = 1 Then
                        CheckMouseOverGUI = True
                    ElseIf GUICheckDrag(i, X, Y) = 2 Then
                        CheckMouseOverGUI = True
                        Exit For
                    End If
                End If
            Next i
        End If


    End Function

    ''' <summary>
    ''' Toggles ChatExtended through the 17 by 25 button at offset 344 on window 3, and is skipped
    ''' entirely during a map press. A toggle needs 5,000,000 ticks (0.5 s) since ButtonLastClick,
    ''' but any press on the button returns True. A repeat press within that half second is
    ''' therefore swallowed without toggling.
    ''' </summary>
    Public Function ChatExtendClick()
        If MouseGameDown = True Then
            Exit Function
        End If

        If GUI(3).Visible = True And GUI(3).Exist = True Then

            If CursorX >= GUI(3).X + 344 And CursorX <= GUI(3).X + 344 + 17 And CursorY >= GUI(3).Y And CursorY <= GUI(3).Y + 25 Then

                If MouseButtonDown = True Then

                    If ChatExtended = True And Date.Now.Ticks > ButtonLastClick + 5000000 Then
                        ButtonLastClick = Date.Now.Ticks
                        ChatExtended = False
                        PlaySound("103.wav")
                    ElseIf Date.Now.Ticks > ButtonLastClick + 5000000 Then
                        ButtonLastClick = Date.Now.Ticks
                        ChatExtended = True
                        PlaySound("103.wav")
                    End If
                    Return True

                End If

            End If

        End If

    End Function
#End Region

#Region "Actor Input"


    ''' <summary>
    ''' Converts the bearing from the player's cell to the targeted cell into a direction 0..7,
    ''' stored in TempPlayerDirection and Actor.CastDirection. FindTarget is called before
    ''' SelectCordX/SelectCordY are read. GetAngle's result is offset by 90 for a target with larger
    ''' X and by 270 for smaller X. In the same column the angle is 0 for a target with smaller Y
    ''' and 180 for larger Y, and the same cell leaves Angle at 0, giving direction 0.
    ''' </summary>
    Public Sub InputDirection()
        Dim Angle As Double
        FindTarget()


        If Actor.X < SelectCordX Then
            Angle = 90 + GetAngle(Actor.X, Actor.Y, SelectCordX, SelectCordY)
        ElseIf Actor.X > SelectCordX Then
            Angle = 270 + GetAngle(Actor.X, Actor.Y, SelectCordX, SelectCordY)
        ElseIf Actor.X = SelectCordX And Actor.Y > SelectCordY Then
            Angle = 0
        ElseIf Actor.X = SelectCordX And Actor.Y < SelectCordY Then
            Angle = 180
        End If

        ' Direction 0 covers above 340 or below 20, and 1..7 follow in bands of increasing angle.
        ' Bounds are strict, so an Angle of exactly 20, 70, 110, 160, 200, 250, 290 or 340 matches
        ' no branch and TempPlayerDirection keeps its previous value. Example: a target with
        ' larger X for which GetAngle yields 0 gives 90 and direction 2.
        If Angle > 340 Or Angle < 20 Then
            TempPlayerDirection = 0
        ElseIf Angle > 20 And Angle < 70 Then
            TempPlayerDirection = 1
        ElseIf Angle > 70 And Angle < 110 Then
            TempPlayerDirection = 2
        ElseIf Angle > 110 And Angle < 160 Then
            TempPlayerDirection = 3
        ElseIf Angle > 160 And Angle < 200 Then
            TempPlayerDirection = 4
        ElseIf Angle > 200 And Angle < 250 Then
            TempPlayerDirection = 5
        ElseIf Angle > 250 And Angle < 290 Then
            TempPlayerDirection = 6
        ElseIf Angle > 290 And Angle < 340 Then
            TempPlayerDirection = 7
        End If

        Actor.CastDirection = TempPlayerDirection

    End Sub
    ''' <summary>
    ''' Refreshes the direction on every call, even without a press, so CastDirection follows the
    ''' cursor. A press then walks, or attacks when Shift is held, in either case only while the
    ''' player is Standing and alive. The cooldown is MoveSpeed * 10,000 ticks, which is MoveSpeed
    ''' milliseconds; MoveSpeed 600 needs 0.6 s since MoveTick for a step or since AttackTick for an
    ''' attack.
    ''' </summary>
    Public Sub ActorMoveInput()

        InputDirection()

        If MouseButtonDown = False Then
            Exit Sub
        End If

        If Actor.ActionState = modEnums.PlayerStates.Standing And Not ShiftDown And MouseButtonDown = True And Actor.MoveTick + MoveSpeed * 10000 < Date.Now.Ticks And Actor.IsDead = False Then
            ' A step is sent only when CollisionDetect reports the cell one step ahead as free.
            ' The packet carries the direction, distance 1 and that cell's coordinates. MoveTick
            ' is stamped only when a step is sent, so a blocked step is tried again on the next
            ' event.
            If CollisionDetect(1, TempPlayerDirection) = False Then
                Packets.SendMove(TempPlayerDirection, 1, InfrontX(1, TempPlayerDirection), InfrontY(1, TempPlayerDirection))
                Actor.MoveTick = Date.Now.Ticks
            End If

        ElseIf Actor.ActionState = modEnums.PlayerStates.Standing And ShiftDown And MouseButtonDown = True And Actor.AttackTick + MoveSpeed * 10000 < Date.Now.Ticks And Actor.IsDead = False Then
            ' In ghost form the attack is refused with a chat notice and AttackTick is not
            ' stamped.
            If Actor.GhostForm = False Then
                Packets.SendAttack(TempPlayerDirection)
                Actor.AttackTick = Date.Now.Ticks
            Else
                MirText.AddChat("Not available in Ghost Form", ChatColours.White, -1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds the first menu button in 0..100 under the cursor and fires it on a press, at most once
    ''' per 5,000,000 ticks (0.5 s).
    ''' </summary>
    Public Sub CheckMouseOverMenuButtons(ByVal X As Integer, ByVal Y As Integer)

        Dim i As Integer

        For i = 0 To 100
            ' Resetting the flag at the top of each pass means that after the loop it is True only
            ' if the loop exited on a hit.
            ButtonIsSelected = False
            ' Normally any visible, existing button for the current Screen and Background except
            ' 100 qualifies. While InfoBoxShow is set, only visible buttons 97..100 qualify, so
            ' those are the only buttons that can be hovered or clicked.
            If (MenuButton(i).Exist = True And InfoBoxShow = False And MenuButton(i).Visible And MenuButton(i).Screen = Screen And MenuButton(i).Background = Background And i <> 100) Or (MenuButton(i).Visible = True And InfoBoxShow = True And (i = 100 Or i = 99 Or i = 98 Or i = 97)) Then
                If X >= MenuButton(i).X And Y >= MenuButton(i).Y And X <= MenuButton(i).X + MenuButton(i).Width And Y <= MenuButton(i).Y + MenuButton(i).Height Then

                    ButtonSelected = i
                    ButtonIsSelected = True

                    If MouseButtonDown = True And Date.Now.Ticks > ButtonLastClick + 5000000 Then
                        ButtonLastClick = Date.Now.Ticks
                        MenuButtonClick(i, False)
                    End If

                    Exit For
                End If
            End If
        Next i

    End Sub
#End Region

#Region "Backgrounds Control"

    ''' <summary>
    ''' Login-screen hit areas, in absolute screen coordinates. LoginSelText records which of three
    ''' text links is hovered, with 0 meaning none. The first two links only set ChangeBackMode,
    ''' ChangeBackLink and ChangePasswordMode, without any debounce; this routine does not change
    ''' Background itself.
    ''' </summary>
    Public Sub CheckMouseOverBack1(ByVal X As Integer, ByVal Y As Integer)

        LoginSelText = 0

        If X >= 30 And Y >= 531 And X <= 110 And Y <= 543 Then
            LoginSelText = 1
            If MouseButtonDown = True Then
                ChangeBackMode = True
                ChangeBackLink = GameScreens.NewAccount
                ChangePasswordMode = False
            End If
        End If
        ' The change-password screen is the account form in password mode: fields 0, 1 and 2 take
        ' the login, the old and the new password.
        If X >= 150 And Y >= 531 And X <= 260 And Y <= 543 Then
            LoginSelText = 2
            If MouseButtonDown = True Then
                ChangeBackMode = True
                ChangeBackLink = GameScreens.ChangePassword
                ChangePasswordMode = True
            End If
        End If
        If X >= 736 And Y >= 531 And X <= 776 And Y <= 543 Then
            LoginSelText = 3
            ' The third link submits LoginInput and PasswordInput, at most once per 0.5 s, the
            ' same path UseKey takes on Enter.
            If MouseButtonDown = True And Date.Now.Ticks > ButtonLastClick + 5000000 Then
                ButtonLastClick = Date.Now.Ticks
                Login(LoginInput, PasswordInput)
            End If
        End If
        ' Hovering over one of the two input boxes selects it as SelectBox 0 or 1 without a click.
        ' UseKey reads SelectBox for Backspace, and Tab switches it.
        If X >= 478 And X <= 631 And Y >= 573 And Y <= 586 Then
            SelectBox = 0
        ElseIf X >= 638 And X <= 791 And Y >= 573 And Y <= 586 Then
            SelectBox = 1
        End If


    End Sub

    ''' <summary>
    ''' Selects one of nine account-form fields on window 1 by click, as SelectBox 0..8, which
    ''' UseKey then uses as the AccountInput index for Backspace and Space. Rows are 14 px tall at Y
    ''' offsets 82, 104, 125, 153, 174, 195, 223, 243 and 264. Fields 0..4 are 114 px wide and
    ''' fields 5..8 are 156 px wide.
    ''' </summary>
    Public Sub CheckMouseOverBack2(ByVal X As Integer, ByVal Y As Integer)

        If X >= GUI(1).X + 124 And Y >= GUI(1).Y + 82 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 82 + 14 And MouseButtonDown = True Then
            SelectBox = 0
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 104 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 104 + 14 And MouseButtonDown = True Then
            SelectBox = 1
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 125 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 125 + 14 And MouseButtonDown = True Then
            SelectBox = 2
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 153 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 153 + 14 And MouseButtonDown = True Then
            SelectBox = 3
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 174 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 174 + 14 And MouseButtonDown = True Then
            SelectBox = 4
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 195 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 195 + 14 And MouseButtonDown = True Then
            SelectBox = 5
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 223 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 223 + 14 And MouseButtonDown = True Then
            SelectBox = 6
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 243 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 243 + 14 And MouseButtonDown = True Then
            SelectBox = 7
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 264 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 264 + 14 And MouseButtonDown = True Then
            SelectBox = 8
        End If

    End Sub

#End Region


#Region "Keyboard Events"

    ''' <summary>
    ''' Routes a key press by Screen, then by Background on the menu screen or by ChatModeOn in
    ''' game. Case labels such as "Keys.Back And &lt;conditions&gt;" are ordinary expressions, not
    ''' guards: VB And-s the key value with each Boolean (True is -1, all bits set; False is 0).
    ''' When every condition holds, the label equals the key code; when any fails, it becomes 0,
    ''' which is Keys.None, so the case does not match.
    ''' </summary>
    Public Sub UseKey(ByVal E As Windows.Forms.KeyEventArgs)

        Select Case Screen
            Case modEnums.GameScreens.MirScreen
                Select Case Background
                    Case GameScreens.Login
                        Select Case E.KeyCode 'Log in
                            Case Windows.Forms.Keys.Escape
                                Running = False
                            ' Worked example: Back is 8. With LoginInput empty, Not (Len = 0) is
                            ' False, 8 And 0 gives 0, and Backspace does nothing. With text in the
                            ' login box and SelectBox 0, the label stays 8 and the last character
                            ' is removed.
                            Case Windows.Forms.Keys.Back And Not Len(LoginInput) = 0 And SelectBox = 0 And Not ChangeBackMode 'back space

                                LoginInput = Mid(LoginInput, 1, Len(LoginInput) - 1)

                            Case Windows.Forms.Keys.Back And Not Len(PasswordInput) = 0 And SelectBox = 1 And Not ChangeBackMode

                                PasswordInput = Mid(PasswordInput, 1, Len(PasswordInput) - 1)

                            ' Tab switches between the two login fields, and any other SelectBox
                            ' value goes to 1. It is disabled while ChangeBackMode is set.
                            Case Windows.Forms.Keys.Tab And Not ChangeBackMode

                                If SelectBox = 1 Then
                                    SelectBox = 0
                                Else
                                    SelectBox = 1
                                End If

                            ' Enter logs in when no info box is open and 0.5 s have passed. With
                            ' an info box open this label becomes 0 and the next one, 13 And
                            ' InfoBoxShow (13 being Enter), matches instead and dismisses the box.
                            Case Windows.Forms.Keys.Enter And Not InfoBoxShow And Date.Now.Ticks > ButtonLastClick + 5000000
                                ButtonLastClick = Date.Now.Ticks
                                Login(LoginInput, PasswordInput)
                            Case 13 And
                            InfoBoxShow
                                InfoBoxShow = False
                                ' Dismissing a box that reads "Connection Closed..." also sets
                                ' Running to False, just as Escape does.
                                If InfoBoxText = "Connection Closed..." Then Running = False


                        End Select
                    Case GameScreens.NewCharacter
                        Select Case E.KeyCode
                            Case Windows.Forms.Keys.Escape
                                Running = False

                            ' Backspace edits the character name only while the creation window is
                            ' shown and the name is not empty.
                            Case Windows.Forms.Keys.Back And Not Len(CharNewInput) = 0 And CharNewShow

                                CharNewInput = Mid(CharNewInput, 1, Len(CharNewInput) - 1)

                            Case 13 And
                            InfoBoxShow
                                InfoBoxShow = False
                                If InfoBoxText = "Connection Closed..." Then Running = False
                        End Select


                    Case GameScreens.Selection

                        Select Case E.KeyCode 'Log in
                            Case Windows.Forms.Keys.Escape
                                Running = False
                            ' Tab cycles SelectBox 0..8 and wraps from 8 to 0, matching the nine
                            ' fields laid out in CheckMouseOverBack2.
                            Case Windows.Forms.Keys.Tab And Not ChangeBackMode
                                If SelectBox = 8 Then
                                    SelectBox = 0
                                Else
                                    SelectBox = SelectBox + 1
                                End If
                            Case Windows.Forms.Keys.Back And Not Len(AccountInput(SelectBox)) = 0
                                AccountInput(SelectBox) = Mid(AccountInput(SelectBox), 1, Len(AccountInput(SelectBox)) - 1)
                            ' Space is appended to any field except 0 and 8.
                            Case Windows.Forms.Keys.Space And Not SelectBox = 0 And Not SelectBox = 8
                                AccountInput(SelectBox) = AccountInput(SelectBox) & " "
                        End Select
                    Case GameScreens.GetDetails
                        Select Case E.KeyCode 'Log in
                            Case Windows.Forms.Keys.Escape
                                Running = False

                        End Select


                    Case GameScreens.NewAccount
                        Select Case E.KeyCode 'Log in
                            Case Windows.Forms.Keys.Escape
                                Running = False

                        End Select
                    Case GameScreens.ChangePassword
                        Select Case E.KeyCode 'Log in
                            Case Windows.Forms.Keys.Escape
                                Running = False

                        End Select
                End Select
            Case modEnums.GameScreens.GameScreen

                ' In game, outside chat mode, keys act as shortcuts; inside chat mode (the Else
                ' branch) they edit InputChat.
                If ChatModeOn = False Then
                    Select Case E.KeyCode
                        Case Windows.Forms.Keys.Escape
                            Running = False


                        ' F1 to F8 map in order to SendCast indices 0 to 7.
                        Case Windows.Forms.Keys.F1 'MIDDLE BUTTON 1

                            'FIREBALL
                            Packets.SendCast(0)


                        Case Windows.Forms.Keys.F2 'MIDDLE BUTTON 2
                            'TELEPORT
                            Packets.SendCast(1)

                        Case Windows.Forms.Keys.F3 'MIDDLE BUTTON 3
                            'SLOW
                            Packets.SendCast(2)

                        Case Windows.Forms.Keys.F4 'MIDDLE BUTTON 4
                            'CHANT OF BATTLE
                            Packets.SendCast(3)

                        Case Windows.Forms.Keys.F5 'MIDDLE BUTTON 5
                            'HEALING
                            Packets.SendCast(4)

                        Case Windows.Forms.Keys.F6 'MIDDLE BUTTON 6
                            'MINER
                            Packets.SendCast(5)

                        Case Windows.Forms.Keys.F7 'MIDDLE BUTTON 7
                            'FIREBOOM
                            Packets.SendCast(6)

                        Case Windows.Forms.Keys.F8 'MIDDLE BUTTON 8
                            'VAMPIRE
                            Packets.SendCast(7)

                        ' F9, F10 and F11 toggle windows 11, 10 and 9, the same windows whose
                        ' close buttons GameMouseInput checks. They are refused in ghost form and
                        ' behave the same in chat mode.
                        Case Windows.Forms.Keys.F9
                            If Actor.GhostForm = False Then
                                If GUI(11).Visible = False Then
                                    GUI(11).Visible = True
                                Else
                                    GUI(11).Visible = False
                                End If
                            Else
                                MirText.AddChat("Not available in Ghost Form", ChatColours.White, -1)
                            End If
                        Case Windows.Forms.Keys.F10
                            If Actor.GhostForm = False Then
                                If GUI(10).Visible = False Then
                                    GUI(10).Visible = True
                                Else
                                    GUI(10).Visible = False
                                End If
                            Else
                                MirText.AddChat("Not available in Ghost Form", ChatColours.White, -1)
                            End If
                        Case Windows.Forms.Keys.F11
                            If Actor.GhostForm = False Then
                                If GUI(9).Visible = False Then
                                    GUI(9).Visible = True
                                Else
                                    GUI(9).Visible = False
                                End If
                            Else
                                MirText.AddChat("Not available in Ghost Form", ChatColours.White, -1)
                            End If
                        Case Windows.Forms.Keys.Snapshot 'CHATCOLOUR

                        ' Enter, Space, Shift+1 and Shift+tilde all open chat input with an empty
                        ' line and stamp StayLight.
                        Case Windows.Forms.Keys.Enter 'START CHAT
                            ChatModeOn = True
                            InputChat = ""
                            StayLight = Date.Now.Ticks
                        ' Up and Down move ChatPointer within 1..ChatLines, which shifts the seven
                        ' lines that ChatClick maps to screen rows.
                        Case Windows.Forms.Keys.Up 'up
                            If Not ChatPointer = 1 Then
                                ChatPointer = ChatPointer - 1
                            End If

                        Case Windows.Forms.Keys.Down 'DOWN
                            If Not ChatPointer = ChatLines Then
                                ChatPointer = ChatPointer + 1
                            End If
                        Case Windows.Forms.Keys.Space 'start altermative input
                            ChatModeOn = True
                            InputChat = ""
                            StayLight = Date.Now.Ticks
                        Case Windows.Forms.Keys.D1 And ShiftDown
                            ChatModeOn = True
                            InputChat = ""
                            StayLight = Date.Now.Ticks

                        Case Windows.Forms.Keys.Tab
                            If SoundOn = False Then
                                SoundOn = True
                            Else
                                SoundOn = False
                            End If
                        Case Windows.Forms.Keys.End
                            ' End posts the fixed line "Hello" with sender id 0. PageUp calls
                            ' ProcessMobAction with the fixed arguments Attack, 0, 0, 300 and 300.
                            ' Home, PageDown and Snapshot have empty cases.
                            MirText.AddChat("Hello", ChatColours.White, 0)
                        Case Windows.Forms.Keys.Home

                        Case Windows.Forms.Keys.PageUp
                            ProcessMobAction(PlayerActionType.Attack, 0, 0, 300, 300)
                        Case Windows.Forms.Keys.PageDown

                        Case Windows.Forms.Keys.Oemtilde And ShiftDown
                            ChatModeOn = True
                            InputChat = ""
                            StayLight = Date.Now.Ticks
                        Case Windows.Forms.Keys.OemQuestion
                            ChatModeOn = True
                            ' When a whisper target is remembered, the slash key opens chat
                            ' prefilled with "/", that name and a space, and sets MsgedPlayer.
                            ' Otherwise the line starts empty.
                            If Not Actor.MsgingPlayer = "" Then
                                InputChat = "/" & Actor.MsgingPlayer & " "
                                MsgedPlayer = True
                            Else
                                InputChat = ""
                            End If
                            StayLight = Date.Now.Ticks


                    End Select
                Else
                    Select Case E.KeyCode
                        Case Windows.Forms.Keys.Up
                            If Not ChatPointer = 1 Then
                                ChatPointer = ChatPointer - 1
                            End If

                        Case Windows.Forms.Keys.Down
                            If Not ChatPointer = ChatLines Then
                                ChatPointer = ChatPointer + 1
                            End If
                        Case Windows.Forms.Keys.F9
                            If Actor.GhostForm = False Then
                                If GUI(11).Visible = False Then
                                    GUI(11).Visible = True
                                Else
                                    GUI(11).Visible = False
                                End If
                            Else
                                MirText.AddChat("Not available in Ghost Form", ChatColours.White, -1)
                            End If
                        Case Windows.Forms.Keys.F10
                            If Actor.GhostForm = False Then
                                If GUI(10).Visible = False Then
                                    GUI(10).Visible = True
                                Else
                                    GUI(10).Visible = False
                                End If
                            Else
                                MirText.AddChat("Not available in Ghost Form", ChatColours.White, -1)
                            End If
                        Case Windows.Forms.Keys.F11
                            If Actor.GhostForm = False Then
                                If GUI(9).Visible = False Then
                                    GUI(9).Visible = True
                                Else
                                    GUI(9).Visible = False
                                End If
                            Else
                                MirText.AddChat("Not available in Ghost Form", ChatColours.White, -1)
                            End If
                        Case Windows.Forms.Keys.Escape
                            ' Escape leaves chat mode and discards the typed line without sending
                            ' anything.
                            ChatModeOn = False
                            InputChat = ""
                        Case Windows.Forms.Keys.Space 'SPACE INPUT
                            InputChat = InputChat & " "
                        Case Windows.Forms.Keys.Enter
                            ChatModeOn = False

                            If Not InputChat = "" Then
                                If InputChat.StartsWith("/") Then
                                    ' NamePart is GetTok's index-0 piece of the line for a space
                                    ' separator, with every "/" removed. It becomes the whisper
                                    ' target that the slash key reuses.
                                    Dim NamePart As String = LoadTextures.GetTok(InputChat, 0, " ")
                                    NamePart = NamePart.Replace("/", "")
                                    Actor.MsgingPlayer = NamePart
                                    ' Not binds tighter than Or, so the test reads (length <> name
                                    ' + 1) Or (length = name + 2). Assuming GetTok yields "/Bob":
                                    ' "/Bob hi" (7 chars) echoes "Bob: hi" via Substring(5, 2);
                                    ' "/Bob" (4 chars) echoes just "Bob"; "/Bob " (5 chars) echoes
                                    ' "Bob: " with an empty message.
                                    If Not InputChat.Length = NamePart.Length + 1 Or InputChat.Length = NamePart.Length + 2 Then
                                        Dim MsgPart As String = InputChat.Substring(NamePart.Length + 2, InputChat.Length - (NamePart.Length) - 2)
                                        MirText.AddChat(NamePart & ": " & MsgPart, ChatColours.Blue, Actor.PlayerID)
                                    Else
                                        MirText.AddChat(NamePart, ChatColours.Blue, Actor.PlayerID)
                                    End If
                                End If

                                ' The whole line, including any "/name" prefix, is passed to
                                ' SendChat. The local echo above happens only for lines starting
                                ' with "/".
                                Packets.SendChat(InputChat)

                            End If


                            ' The input line is cleared whether or not anything was sent.
                            InputChat = ""
                        Case Windows.Forms.Keys.Back And Not Len(InputChat) = 0

                            InputChat = Mid(InputChat, 1, Len(InputChat) - 1)

                        Case Windows.Forms.Keys.V And CtrlDown

                            ' The width check uses the current text plus the whole clipboard text,
                            ' limited to 298 px in the Size8 SystemNormal font. Only the
                            ' clipboard's first line, split by GetTok on CR LF, is appended.
                            If Not FindTextWidth(InputChat & Clipboard.GetText, TempText3.Size8.SystemNormal) > 298 Then
                                InputChat = InputChat & LoadTextures.GetTok(Clipboard.GetText, 0, Chr(13) & Chr(10))
                            End If
                        ' Ctrl+A and Shift+Home mark the whole line as selected. Ctrl+C then
                        ' copies it and Ctrl+X cuts it, both only while it is selected and not
                        ' empty.
                        Case Windows.Forms.Keys.A And CtrlDown

                            InputChatSelected = True
                        Case Windows.Forms.Keys.Home And ShiftDown

                            InputChatSelected = True
                        Case Windows.Forms.Keys.C And CtrlDown And InputChatSelected And Not Len(InputChat) = 0

                            Clipboard.SetText(InputChat)
                        Case Windows.Forms.Keys.X And CtrlDown And InputChatSelected And Not Len(InputChat) = 0

                            Clipboard.SetText(InputChat)

                            InputChat = ""

                    End Select
                End If
        End Select

    End Sub

#End Region

#Region "Extras"


    ''' <summary>
    ''' Opens chat prefilled to reply to the sender of chat line Line. On Error jumps to the label
    ''' at the end, so any runtime error, such as an index outside ChatText, ends the routine
    ''' silently with only the steps before the failing line applied.
    ''' </summary>
    Public Sub FindChatSender(ByVal Line As Integer)
        On Error GoTo ErrorHandler

        If ChatText(Line) = "" Then Exit Sub
        Dim NamePart As String = ChatText(Line)
        ' The sender is taken from the line's first space-separated piece. If it contains ":", the
        ' part before it is used, with "(!)" removed. Otherwise, if it contains "=>", the part
        ' before that is used, and a piece with neither marker is used whole. Assuming GetTok
        ' yields leading pieces, "(!)Bob: hi" gives "(!)Bob:", then "(!)Bob", then "Bob", and
        ' InputChat becomes "/Bob ".
        NamePart = LoadTextures.GetTok(NamePart, 0, " ")

        If Not NamePart.Contains(":") Then
            If NamePart.Contains("=>") Then

                NamePart = LoadTextures.GetTok(NamePart, 0, "=>")
            End If
        Else
            NamePart = LoadTextures.GetTok(NamePart, 0, ":")
            If NamePart.StartsWith("(!)") Then
                NamePart = NamePart.Replace("(!)", "")
            End If
        End If
        InputChat = "/" & NamePart & " "
        ChatModeOn = True

ErrorHandler:
    End Sub

#End Region

End Module
