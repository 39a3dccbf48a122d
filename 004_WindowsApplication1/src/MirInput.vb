''' <summary>
''' Turns mouse and keyboard events into client state changes for the menu and in-game screens.
''' MenuMouseInput and GameMouseInput each record the button and cursor in shared globals, then run
''' hit tests in a fixed priority order; each test either consumes the event or lets it fall
''' through, ending with character movement. Clicks are debounced against the shared ButtonLastClick
''' tick stamp, and a press that starts in the game world sets MouseGameDown so window checks are
''' skipped while it is held. UseKey routes keys by Screen, Background and ChatModeOn. AddChat and
''' FindChatSender maintain a seven-line visible chat buffer backed by a history array.
''' </summary>
Module MirInput
    Sub MenuMouseInput(ByVal Buttons As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
        ' Stores the button and cursor in globals so the hit tests called below can read them
        ' without parameters.
        MouseButtonType = Buttons
        CursorX2 = X
        CursorY2 = Y

        ' Only one background-specific check runs for a given Background value; the menu buttons
        ' are tested on every background afterwards.
        If Background = 0 Then
            CheckMouseOverBack1(X, Y)
        End If
        If Background = 1 Then
            CheckMouseNewCharClick(X, Y)
        End If

        If Background = 2 Then
            CheckMouseOverBack2(X, Y)
        End If

        CheckMouseOverMenuButtons(X, Y)
    End Sub
    Sub CheckMouseNewCharClick(ByVal X As Integer, ByVal Y As Integer)
        ' The hit box is 14 by 17 pixels at offset (248, 32) inside window 4, and it only counts
        ' while that window is visible.
        If X >= GUI(4).X + 248 And Y >= GUI(4).Y + 32 And X <= GUI(4).X + 248 + 14 And Y <= GUI(4).Y + 32 + 17 And GUI(4).Visible = True Then
            If MouseButtonDown = True Then
                CharNewShow = False
                GUI(4).Visible = False
                ' The per-slot show flags are cleared only for character slots whose name is still
                ' empty, so slots that already hold a character keep their flag.
                If Actor.Character1.Name = "" Then
                    CharNewShow1 = False
                End If
                If Actor.Character2.Name = "" Then
                    CharNewShow2 = False
                End If
                MirSound.PlaySound(My.Application.Info.DirectoryPath & "\Wav\103.wav")
            End If
        End If
    End Sub
    Function ChatClick(ByVal X As Integer, ByVal Y As Integer)
        ' Tests seven chat rows, each 14 pixels tall. The fixed terms add up to −100, so row i
        ' spans GUI(3).Y − 100 + 14i to GUI(3).Y − 86 + 14i; for example, row 0 ends 86 pixels
        ' above the window's Y. The caller only uses this while chat is extended.
        For i As Integer = 0 To 6
            If X > GUI(3).X + 22 And X < GUI(3).X + 24 + 300 And Y >= GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11 And Y <= GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11 + 14 Then
                FindChatSender(i)
                Return True
            End If
        Next
    End Function
    Function CheckNPCChatClick(ByVal X As Integer, ByVal Y As Integer)
        ' The close button is a 33 by 33 pixel square at offset (352, 264). Stamping
        ' ButtonLastClick makes GameMouseInput wait before the same press can also move the
        ' character.
        If GUI(8).Visible = True And MouseButtonDown = True Then
            If X >= GUI(8).X + 352 And X <= GUI(8).X + 352 + 33 And Y >= GUI(8).Y + 264 And Y <= GUI(8).Y + 264 + 33 Then
                GUI(8).Visible = False
                CheckNPCChatClick = True
                ButtonLastClick = Date.Now.Ticks
                MirSound.PlaySound(My.Application.Info.DirectoryPath & "\Wav\103.wav")

            End If
        End If
    End Function
    Function CheckMouseOverActor(ByVal X As Integer, ByVal Y As Integer)
        ' Twenty pixels are trimmed from the right edge of the sprite's box before testing.
        ' HighlightType 1 marks the local actor, 2 a player and 3 an NPC; HighlightIndex picks the
        ' slot.
        If X >= Actor.MainLeft And X <= Actor.MainLeft + Actor.MainWidth - 20 And Y >= Actor.MainTop And Y <= Actor.MainTop + Actor.MainHeight Then
            HighlightOn = True
            HighlightType = 1
            Return True
        End If
    End Function
    Function CheckMouseOverPlayer(ByVal X As Integer, ByVal Y As Integer)
        ' Scans all 101 player slots and stops at the first existing one under the cursor. It
        ' returns True only while the button is down, so hovering highlights the player but lets
        ' GameMouseInput carry on to its later checks.
        For i As Integer = 0 To 100
            If X >= Player(i).MainLeft And X <= Player(i).MainLeft + Player(i).MainWidth - 20 And Y >= Player(i).MainTop And Y <= Player(i).MainTop + Player(i).MainHeight And Player(i).Exist = True Then
                HighlightOn = True
                HighlightType = 2
                HighlightIndex = i

                If MouseButtonDown = True Then
                    Return True
                End If
                Exit For
            End If
        Next
    End Function
    Function CheckMouseOverNPC(ByVal X As Integer, ByVal Y As Integer)
        ' Works the same way as the player scan, over the 101 NPC slots. A press on an NPC returns
        ' True and stops the event from also moving the character.
        For i As Integer = 0 To 100
            If X >= NPC(i).MainLeft And X <= NPC(i).MainLeft + NPC(i).MainWidth - 20 And Y >= NPC(i).MainTop And Y <= NPC(i).MainTop + NPC(i).MainHeight And NPC(i).Exist = True Then
                HighlightOn = True
                HighlightType = 3
                HighlightIndex = i

                If MouseButtonDown = True Then
                    Return True
                End If
                Exit For
            End If
        Next
    End Function
    Sub GameMouseInput(ByVal Buttons As MouseButtons, ByVal X As Integer, ByVal Y As Integer)

        MouseButtonType = Buttons

        CursorX2 = X
        CursorY2 = Y

        ' The highlight is reset on every call, so it stays on only while one of the hover checks
        ' below sets it again.
        HighlightOn = False

        ' Chat lines are clickable only when chat is extended and the press did not begin in the
        ' game world; a hit fills the chat box with a reply prefix and ends handling.
        If ChatExtended = True And MouseButtonDown = True And MouseGameDown = False Then
            If ChatClick(X, Y) = True Then
                Exit Sub
            End If
        End If

        ' The order sets priority: chat toggle, NPC dialog close, windows, self, NPCs, then
        ' players. A True from the chat toggle ends the chain with no further action.
        If ChatExtendClick() = True Then

        ElseIf CheckNPCChatClick(X, Y) = True Then
            Exit Sub
        ElseIf CheckMouseOverGUI(X, Y) = True Then
            Exit Sub
        ElseIf CheckMouseOverActor(X, Y) = True Then
            Exit Sub
        ElseIf CheckMouseOverNPC(X, Y) = True Then
            Exit Sub
        ElseIf CheckMouseOverPlayer(X, Y) = True Then
            Exit Sub
        Else
            ' DateTime ticks are 100 ns, so 1,000,000 ticks means movement waits 0.1 s after the
            ' last button click. This stops the click that pressed a button from also walking.
            If ButtonLastClick + 1000000 < Date.Now.Ticks = True Then
                ActorMoveInput()

                If MouseButtonDown = True Then
                    ' Marks the press as started in the world. From then on, CheckMouseOverGUI and
                    ' ChatExtendClick return at once, so dragging across a window keeps steering
                    ' the character.
                    MouseGameDown = True
                End If
            End If
        End If
    End Sub
    Function CheckMouseOverGUI(ByVal X As Integer, ByVal Y As Integer)

        ' When no window matches, the function returns its default value, which the callers' =
        ' True tests treat as not handled.
        If MouseGameDown = True Then Exit Function
        Dim i As Integer
        Dim DragStarted As Integer = -1
        For i = 0 To 50
            If GUI(i).Exist = True And GUI(i).Visible = True And GUI(i).Screen = Screen Then
                If GUI(i).Dragable = True And GUI(i).DragOn = True And MouseButtonType = MouseButtons.Left And GUI(i).Visible = True Then
                    ' A window being dragged follows the cursor at the offset stored when the drag
                    ' began. For example, with the window at X 100 and the cursor at 130, DragX is
                    ' −30, and a cursor at 200 moves the window to 170.
                    GUI(i).X = CursorX + GUI(i).DragX
                    GUI(i).Y = CursorY + GUI(i).DragY
                    CheckMouseOverGUI = True
                Else
                    ' And binds tighter than Or. The second alternative covers window 3 while chat
                    ' is extended, whose hit area reaches 129 pixels (−156 + 16 + 11) above its Y.
                    If GUI(i).Selectable = True And X >= GUI(i).X And Y >= GUI(i).Y And X <= GUI(i).X + GUI(i).Width And Y <= GUI(i).Y + GUI(i).Height And Not (i = 3 And ChatExtended = True) Or GUI(i).Selectable = True And X >= GUI(i).X And Y >= GUI(i).Y - 156 + 16 + 11 And X <= GUI(i).X + GUI(i).Width And Y <= GUI(i).Y + GUI(i).Height And i = 3 And ChatExtended = True Then
                        GUISelected = i
                        If MouseButtonDown = True Then
                            If i = GUISelected And GUI(i).Dragable = True And GUI(i).DragOn = False And MouseButtonType = MouseButtons.Left And GUI(i).Visible = True Then
                                GUI(i).DragX = GUI(i).X - CursorX
                                GUI(i).DragY = GUI(i).Y - CursorY

                                ' Only one drag can start in a single call; a drag begun on an
                                ' earlier window in this loop is cancelled in favour of the later
                                ' index.
                                If DragStarted >= 0 Then GUI(DragStarted).DragOn = False
                                DragStarted = i
                                GUI(i).DragOn = True
                            End If
                        End If
                        CheckMouseOverGUI = True
                    ElseIf X >= GUI(i).X And Y >= GUI(i).Y And X <= GUI(i).X + GUI(i).Width And Y <= GUI(i).Y + GUI(i).Height And Not (i = 3 And ChatExtended = True) Or X >= GUI(i).X And Y >= GUI(i).Y - 156 + 16 + 11 And X <= GUI(i).X + GUI(i).Width And Y <= GUI(i).Y + GUI(i).Height And i = 3 And ChatExtended = True Then
                        CheckMouseOverGUI = True
                    End If
                End If
            End If
        Next
    End Function

    Function ChatExtendClick()
        ' The toggle button is a 17 by 25 pixel strip at offset 344 on the chat window's top edge.
        ' It uses the global cursor rather than parameters.
        If MouseGameDown = True Then Exit Function
        If GUI(3).Visible = True And GUI(3).Exist = True Then
            If CursorX >= GUI(3).X + 344 And CursorX <= GUI(3).X + 344 + 17 And CursorY >= GUI(3).Y And CursorY <= GUI(3).Y + 25 Then
                If MouseButtonDown = True Then
                    ' 5,000,000 ticks is 0.5 s, so each press flips the state at most once per
                    ' half second. Inside that window the press still returns True and is
                    ' consumed.
                    If ChatExtended = True And Date.Now.Ticks > ButtonLastClick + 5000000 Then
                        ButtonLastClick = Date.Now.Ticks
                        ChatExtended = False
                        MirSound.PlaySound(My.Application.Info.DirectoryPath & "\Wav\103.wav")
                    ElseIf Date.Now.Ticks > ButtonLastClick + 5000000 Then
                        ButtonLastClick = Date.Now.Ticks
                        ChatExtended = True
                        MirSound.PlaySound(My.Application.Info.DirectoryPath & "\Wav\103.wav")
                    End If
                    Return True
                End If
            End If
        End If
    End Function


    Sub InputDirection()
        ' FindTarget is expected to fill SelectCordX and SelectCordY with the target tile that the
        ' angle is measured to.
        FindTarget()

        Dim directionAntiClock As Double
        Dim directionClock As Double

        If Actor.X < SelectCordX Then
            ' The GetAngle result is offset by 90 when the target lies to the right and by 270
            ' when it lies to the left, giving a 0–360 bearing. Straight up is 0 and straight down
            ' is 180, so a target directly below gives direction 4.
            directionAntiClock = 90 + GetAngle(Actor.X, Actor.Y, SelectCordX, SelectCordY)
        ElseIf Actor.X > SelectCordX Then
            directionAntiClock = 270 + GetAngle(Actor.X, Actor.Y, SelectCordX, SelectCordY)
        ElseIf Actor.X = SelectCordX And Actor.Y > SelectCordY Then
            directionAntiClock = 0
        ElseIf Actor.X = SelectCordX And Actor.Y < SelectCordY Then
            directionAntiClock = 180
        End If

        ' Maps the bearing to eight sectors, numbered 0 (up) to 7 clockwise. A value exactly on a
        ' limit such as 20 or 70 matches no branch, so TempPlayerDirection keeps its previous
        ' value. If the actor stands on the target, the bearing stays 0 and direction 0 is used.
        If directionAntiClock > 340 Or directionAntiClock < 20 Then
            TempPlayerDirection = 0
        ElseIf directionAntiClock > 20 And directionAntiClock < 70 Then
            TempPlayerDirection = 1
        ElseIf directionAntiClock > 70 And directionAntiClock < 110 Then
            TempPlayerDirection = 2
        ElseIf directionAntiClock > 110 And directionAntiClock < 160 Then
            TempPlayerDirection = 3
        ElseIf directionAntiClock > 160 And directionAntiClock < 200 Then
            TempPlayerDirection = 4
        ElseIf directionAntiClock > 200 And directionAntiClock < 250 Then
            TempPlayerDirection = 5
        ElseIf directionAntiClock > 250 And directionAntiClock < 290 Then
            TempPlayerDirection = 6
        ElseIf directionAntiClock > 290 And directionAntiClock < 340 Then
            TempPlayerDirection = 7
        End If

        Actor.CastDirection = TempPlayerDirection
    End Sub

    Sub ActorMoveInput()

        ' The direction is always recomputed, so CastDirection follows the cursor even while no
        ' button is held.
        InputDirection()

        If MouseButtonDown = False Then Exit Sub

        ' MoveSpeed * 10000 ticks equals MoveSpeed milliseconds. A step needs the actor to be
        ' idle, that delay to have passed since MoveTick, and the tile one step ahead to be free
        ' of collision.
        If Actor.ActionState = ActionCast.None And MouseButtonDown = True And Actor.MoveTick + (MoveSpeed * 10000) < Date.Now.Ticks Then
            If CollisionDetect(1, TempPlayerDirection) = False Then
                ' MoveTick is stamped before the packet is sent, so the next step is timed from
                ' this request. The packet carries the direction, a step count of 1 and the target
                ' tile from InfrontX and InfrontY.
                Actor.MoveTick = Date.Now.Ticks

                modOutgoing.Packets.SendMove(CByte(TempPlayerDirection), 1, CShort(InfrontX(1, TempPlayerDirection)), CShort(InfrontY(1, TempPlayerDirection)))

            End If
        ElseIf Actor.Dir <> TempPlayerDirection And Actor.ActionState = ActionCast.None And MouseButtonDown = True And Actor.LockDirection = False Then

        End If
    End Sub

    Sub CheckMouseOverMenuButtons(ByVal X As Integer, ByVal Y As Integer)


        Dim i As Integer
        For i = 0 To 100
            ' The flag is cleared for each index, so after the loop it is True only when a button
            ' was found.
            ButtonIsSelected = False
            ' With And binding tighter than Or, a button qualifies in one of two ways. Either it
            ' is a normal button (not index 100) on the current screen and background while no
            ' info box is shown, or the info box is shown and it is one of indices 97–100.
            If MenuButton(i).Exist = True And InfoBoxShow = False And MenuButton(i).Visible = True And MenuButton(i).Screen = Screen And MenuButton(i).Background = Background And Not i = 100 Or MenuButton(i).Visible = True And InfoBoxShow = True And (i = 100 Or i = 99 Or i = 98 Or i = 97) Then
                If X >= MenuButton(i).X And Y >= MenuButton(i).Y And X <= MenuButton(i).X + MenuButton(i).Width And Y <= MenuButton(i).Y + MenuButton(i).Height Then
                    ButtonSelected = i
                    ButtonIsSelected = True
                    If MouseButtonDown = True Then
                        If Date.Now.Ticks > ButtonLastClick + 5000000 Then
                            ButtonLastClick = Date.Now.Ticks
                            ' The first matching button wins and the loop exits. Clicks are
                            ' limited to one per 0.5 s through ButtonLastClick.
                            MenuButtonClick(i, False)
                        End If
                    End If
                    Exit Sub
                End If
            End If

        Next
    End Sub
    Sub CheckMouseOverBack1(ByVal X As Integer, ByVal Y As Integer)

        ' LoginSelText is 0 when nothing is hovered and 1–3 for the three fixed-position links at
        ' the bottom of the screen, used for hover feedback.
        LoginSelText = 0

        If X >= 30 And Y >= 531 And X <= 110 And Y <= 543 Then
            LoginSelText = 1
            If MouseButtonDown = True Then
                ' The first two links don't switch the background directly; they set
                ' ChangeBackMode with the target background (2 or 3) for another routine to apply.
                ChangeBackMode = True
                ChangeBackLink = 2
            End If
        ElseIf X >= 150 And Y >= 531 And X <= 260 And Y <= 543 Then
            LoginSelText = 2
            If MouseButtonDown = True Then
                ChangeBackMode = True
                ChangeBackLink = 3
            End If
        ElseIf X >= 736 And Y >= 531 And X <= 776 And Y <= 543 Then
            LoginSelText = 3
            If MouseButtonDown = True And Date.Now.Ticks > ButtonLastClick + 5000000 Then
                ButtonLastClick = Date.Now.Ticks
                Login(LoginInput, PasswordInput)
            End If
        End If
    End Sub

    Sub CheckMouseOverBack2(ByVal X As Integer, ByVal Y As Integer)
        ' Hovering, not clicking, picks the focused field. Rows 0–4 are 114 pixels wide and rows
        ' 5–8 are 156 pixels, measured from window 1. Outside every row, SelectBox is left
        ' unchanged.
        If X >= GUI(1).X + 124 And Y >= GUI(1).Y + 82 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 82 + 14 Then
            SelectBox = 0
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 104 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 104 + 14 Then
            SelectBox = 1
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 125 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 125 + 14 Then
            SelectBox = 2
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 153 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 153 + 14 Then
            SelectBox = 3
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 174 And X <= GUI(1).X + 124 + 114 And Y <= GUI(1).Y + 174 + 14 Then
            SelectBox = 4
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 195 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 195 + 14 Then
            SelectBox = 5
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 223 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 223 + 14 Then
            SelectBox = 6
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 243 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 243 + 14 Then
            SelectBox = 7
        ElseIf X >= GUI(1).X + 124 And Y >= GUI(1).Y + 264 And X <= GUI(1).X + 124 + 156 And Y <= GUI(1).Y + 264 + 14 Then
            SelectBox = 8
        End If

    End Sub
    Sub UseKey(ByVal E As KeyEventArgs)
        Dim TextInput As String
        Dim TextName As String
        If Screen = 0 Then
            If Background = 0 Then
                If E.KeyCode = Keys.Escape Then
                    Running = False
                ElseIf E.KeyCode = Keys.Back And Len(LoginInput) <> 0 And SelectBox = 0 And ChangeBackMode = False Then
                    LoginInput = Mid(LoginInput, 1, Len(LoginInput) - 1)
                ElseIf E.KeyCode = Keys.Back And Len(PasswordInput) <> 0 And SelectBox = 1 And ChangeBackMode = False Then
                    PasswordInput = Mid(PasswordInput, 1, Len(PasswordInput) - 1)
                ElseIf E.KeyCode = Keys.Tab And ChangeBackMode = False Then
                    If SelectBox = 1 Then SelectBox = 0 Else SelectBox = 1
                ElseIf E.KeyCode = Keys.Enter And InfoBoxShow = False And Date.Now.Ticks > ButtonLastClick + 5000000 Then
                    ButtonLastClick = Date.Now.Ticks
                    Login(LoginInput, PasswordInput)
                ElseIf E.KeyCode = Keys.Enter And InfoBoxShow = True Then
                    InfoBoxShow = False
                End If

            ElseIf Background = 2 Then
                If E.KeyCode = Keys.Escape Then
                    Running = False
                ElseIf E.KeyCode = Keys.Tab And ChangeBackMode = False Then
                    ' Tab cycles through the nine fields 0–8, the same rows CheckMouseOverBack2
                    ' maps. Space is appended by hand here, and it is never added to fields 0 and
                    ' 8.
                    If SelectBox = 8 Then SelectBox = 0 Else SelectBox = SelectBox + 1
                ElseIf E.KeyCode = Keys.Back And Len(AccountInput(SelectBox)) <> 0 Then
                    AccountInput(SelectBox) = Mid(AccountInput(SelectBox), 1, Len(AccountInput(SelectBox)) - 1)

                ElseIf E.KeyCode = Keys.Space And Not SelectBox = 0 And Not SelectBox = 8 Then
                    AccountInput(SelectBox) = AccountInput(SelectBox) & " "
                End If
            ElseIf Background = 1 Then
                If E.KeyCode = Keys.Escape Then
                    Running = False
                ElseIf E.KeyCode = Keys.Back And Len(CharNewInput) <> 0 And CharNewShow = True Then

                    CharNewInput = Mid(CharNewInput, 1, Len(CharNewInput) - 1)

                ElseIf E.KeyCode = Keys.Enter And InfoBoxShow = True Then
                    InfoBoxShow = False

                End If

            ElseIf Background = 3 Then
                If E.KeyCode = Keys.Escape Then
                    Running = False

                End If

            End If
        ElseIf Screen = 1 Then
            If ChatModeOn = False Then
                If E.KeyCode = Keys.Escape Then
                    Running = False
                ElseIf E.KeyCode = Keys.NumPad8 Then
                    ' The numpad keys shift the actor's coordinates directly without sending
                    ' anything. F12, F11 and F10 flip debug and walk flags.
                    Actor.CordY = Actor.CordY - 1
                ElseIf E.KeyCode = Keys.NumPad2 Then
                    Actor.CordY = Actor.CordY + 1
                ElseIf E.KeyCode = Keys.NumPad6 Then
                    Actor.CordX = Actor.CordX + 1
                ElseIf E.KeyCode = Keys.NumPad4 Then
                    Actor.CordX = Actor.CordX - 1
                ElseIf E.KeyCode = Keys.F12 Then

                    If DebugAlpha = False Then DebugAlpha = True Else DebugAlpha = False
                ElseIf E.KeyCode = Keys.F11 Then

                    If DebugLastMove = False Then DebugLastMove = True Else DebugLastMove = False
                ElseIf E.KeyCode = Keys.F10 Then
                    If UseServerWalk = False Then UseServerWalk = True Else UseServerWalk = False
                ElseIf E.KeyCode = Keys.F1 Then

                ElseIf E.KeyCode = Keys.Enter Or E.KeyCode = Keys.Space Then
                    ' Enter, Space, Shift+1 and Shift+` each open chat input with an empty line
                    ' and refresh StayLight.
                    ChatModeOn = True
                    InputChat = ""
                    StayLight = Date.Now.Ticks
                ElseIf ShiftDown = True And E.KeyCode = Keys.D1 Then
                    ChatModeOn = True
                    InputChat = ""
                    StayLight = Date.Now.Ticks
                ElseIf ShiftDown = True And E.KeyCode = Keys.Oemtilde Then
                    ChatModeOn = True
                    InputChat = ""
                    StayLight = Date.Now.Ticks
                ElseIf E.KeyCode = Keys.OemQuestion Then
                    ChatModeOn = True
                    ' The / key starts a reply to the last player messaged, prefilling "/Name "
                    ' and setting MsgedPlayer.
                    If Not Actor.MsgingPlayer = "" Then
                        InputChat = "/" & Actor.MsgingPlayer & " "
                        MsgedPlayer = True
                    Else
                        InputChat = ""
                    End If
                    StayLight = Date.Now.Ticks

                End If
            Else
                If E.KeyCode = Keys.Escape Then
                    ChatModeOn = False
                    InputChat = ""
                ElseIf E.KeyCode = Keys.Space Then
                    InputChat = InputChat & " "
                ElseIf E.KeyCode = Keys.Enter Then
                    ChatModeOn = False
                    If Not InputChat = "" Then
                        ' A line beginning with / is a whisper. The first token, without slashes,
                        ' becomes MsgingPlayer and the rest is echoed locally in blue. For
                        ' example, "/Bob hello" gives TextName "Bob"; Substring(5, 5) yields
                        ' "hello", so "Bob: hello" is shown. The whole line is still sent
                        ' unchanged.
                        If InputChat.StartsWith("/") Then
                            TextName = GetTok(InputChat, 0, " ")
                            TextName = TextName.Replace("/", "")
                            Actor.MsgingPlayer = TextName
                            If Not InputChat.Length = TextName.Length + 1 Or InputChat.Length = TextName.Length + 2 Then
                                TextInput = InputChat.Substring(TextName.Length + 2, InputChat.Length - TextName.Length - 2)
                                AddChat(TextName & ": " & TextInput, ChatColours.Blue)
                            Else
                                AddChat(TextName, ChatColours.Blue)
                            End If
                        End If
                        Packets.SendChat(InputChat)
                    End If
                    InputChat = ""
                ElseIf E.KeyCode = Keys.Back And Len(InputChat) <> 0 Then
                    InputChat = Mid(InputChat, 1, Len(InputChat) - 1)
                ElseIf CtrlDown = True And E.KeyCode = Keys.V Then
                    ' The width check measures the current text plus the whole clipboard against
                    ' 298 pixels, but only the clipboard's first line is appended.
                    If Not FindTextWidth(InputChat & Clipboard.GetText, TempText3.Size8.SystemNormal) > 298 Then
                        InputChat = InputChat & GetTok(Clipboard.GetText, 0, vbNewLine)
                    End If
                ElseIf (CtrlDown = True And E.KeyCode = Keys.A) Or (ShiftDown = True And E.KeyCode = Keys.Home) Then
                    ' Ctrl+A or Shift+Home marks the line as selected; copy and cut act on the
                    ' whole line only after that.
                    InputChatSelected = True
                ElseIf CtrlDown = True And E.KeyCode = Keys.C And InputChatSelected = True And Not Len(InputChat) = 0 Then
                    Clipboard.SetText(InputChat)
                ElseIf CtrlDown = True And E.KeyCode = Keys.X And InputChatSelected = True And Not Len(InputChat) = 0 Then
                    Clipboard.SetText(InputChat)
                    InputChat = ""
                End If

            End If
        End If
    End Sub
    Sub FindChatSender(ByVal Line As Integer)
        ' Any error while parsing jumps to the label at the end, so the click does nothing.
        On Error GoTo errorhandler
        Dim Name$


        If Not ChatText(Line) = "" Then
            Name = ChatText(Line)
            ' The sender is taken from the first space-separated word. "Bob: hi" gives "Bob:" and
            ' then "Bob", and a leading "(!)" is stripped. A word containing "=>" is cut before
            ' that marker. The chat box opens with "/Bob " ready for a reply.
            Name = GetTok(Name, 0, " ")

            If Name.Contains(":") Then
                Name = GetTok(Name, 0, ":")
                If Name.StartsWith("(!)") Then Name = Name.Replace("(!)", "")
            ElseIf Name.Contains("=>") Then
                Name = GetTok(Name, 0, "=>")
            End If


            InputChat = "/" & Name & " "
            ChatModeOn = True
        End If

errorhandler:
    End Sub
    Sub AddChat(ByVal Text As String, ByVal Colour As ChatColours)
        Dim i As Integer, n1 As Integer
        Dim Added As Boolean

        ' Empty text is ignored, so the loop below always has something to place.
        If Text = "" Then Exit Sub

        Do
            StayLight = Date.Now.Ticks

            ' For adding chat
            For i = 0 To 6
                ' Text goes into the first free slot of the seven visible lines. Exit Do leaves
                ' the outer loop at once, so Added only ends the loop after a shift.
                If ChatShow(i) = False Then
                    ChatShow(i) = True
                    ChatText(i) = Text
                    ChatColour(i) = Colour
                    ChatLines = ChatLines + 1
                    Added = True
                    Exit Do
                End If
            Next i

            If Not Added Then
                ' For adding chat history
                For i = 0 To 3000
                    If ChatHistoryShow(i) = False Then
                        ChatHistoryShow(i) = True
                        ' When all seven lines are full, the oldest line (slot 0) is copied into
                        ' the first free slot of the 3001-entry history. If history is full, that
                        ' line is dropped.
                        ChatHistoryText(i) = ChatText(0)
                        ChatHistoryColour(i) = ChatColour(0)
                        Exit For
                    End If
                Next i

                ' For moving up
                For i = 0 To 5
                    ChatText(i) = ChatText(i + 1)
                    ChatColour(i) = ChatColour(i + 1)
                Next i
                ChatShow(6) = False
            End If
        Loop While Added = False
    End Sub
End Module
