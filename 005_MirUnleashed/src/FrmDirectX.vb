''' <summary>
''' The game window: it turns keyboard and mouse events into shared flags and calls to the menu and
''' game handlers, and its Load handler prepares sound, defaults, rendering and the game loop.
''' Screen picks the mode: 0 is the menu and login pages, where Background and SelectBox pick the
''' text field, and 1 is in-game. Typed characters are appended to the chat line or to login,
''' account or new-character fields. Mouse presses and moves go to MenuMouseInput or GameMouseInput,
''' while MouseClick handles inventory pick-up, drop and swap. Flags such as MouseButtonDown,
''' HoldingItem and ButtonLastClick carry state from one handler to the next.
''' </summary>
Public Class FrmDirectX

    ''' <summary>
    ''' Shift and Ctrl flags are set here and cleared in KeyUp, so other code can test them while
    ''' the key is held; KeyboardDown follows the same pattern.
    ''' </summary>
    Private Sub FrmDirectX_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.ShiftKey : ShiftDown = True
            Case Keys.ControlKey : CtrlDown = True
        End Select
        MirInput.UseKey(e)
        KeyboardDown = True
    End Sub
    Private Sub FrmDirectX_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        Dim WordString() As Byte
        Dim ChValue As Integer


        ' ASCII encoding turns any non-ASCII character into '?' (63), so only the first byte is
        ' read and ChValue stays within 0 to 127.
        WordString = System.Text.Encoding.ASCII.GetBytes(e.KeyChar.ToString)
        ChValue = Val(WordString(0))

        If Screen = 1 Then
            ' The excluded codes are Ctrl+Z, Ctrl+X, Ctrl+V, Ctrl+C, Ctrl+A, backspace, space,
            ' enter, escape and tab, so none of them is appended to the chat line.
            If ChatModeOn And ChValue <> 26 And ChValue <> 24 And ChValue <> 22 And ChValue <> 3 And ChValue <> 1 And ChValue <> 8 And ChValue <> 32 And ChValue <> 13 And ChValue <> 27 And ChValue <> 9 Then
                ' The limit is a pixel width, not a character count: the text plus the actor's
                ' name must measure no more than 298 in the small system font before another
                ' character is accepted.
                If FindTextWidth(InputChat & Actor.Name, TempText3.Size8.SystemNormal) > 298 Then Exit Sub
                ' One keystroke is dropped while MsgedPlayer is set, and the flag is cleared so
                ' the next key types normally.
                If MsgedPlayer = True Then MsgedPlayer = False : Exit Sub
                ' Selected chat text is replaced by the first character typed rather than added
                ' to.
                If InputChatSelected = True Then InputChat = "" : InputChatSelected = False
                InputChat &= Chr(ChValue)
                ' StayLight takes the current time in ticks each time a character is added.
                StayLight = Now.Ticks
            End If
        ElseIf Screen = 0 Then

            If Background = 0 And SelectBox = 0 Then
                ' The same control and space codes are filtered on the login page; this field is
                ' capped at 10 characters.
                If ChValue <> 8 And ChValue <> 32 And ChValue <> 13 And ChValue <> 27 And ChValue <> 9 Then

                    If Len(LoginInput) >= 10 Then Exit Sub
                    LoginInput &= Chr(ChValue)

                End If

            ElseIf Background = 0 And SelectBox = 1 Then

                If ChValue <> 8 And ChValue <> 32 And ChValue <> 13 And ChValue <> 27 And ChValue <> 9 Then

                    If Len(PasswordInput) >= 10 Then Exit Sub
                    PasswordInput &= Chr(ChValue)

                End If

            ElseIf Background = 2 Then

                If ChValue <> 8 And ChValue <> 32 And ChValue <> 13 And ChValue <> 27 And ChValue <> 9 Then

                    ' Each account field has its own cap, for example field 5 takes 30 characters,
                    ' so a 31st is dropped. A SelectBox value above 8 has no cap.
                    Select Case SelectBox
                        Case 0 : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case 1 : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case 2 : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case 3 : If Len(AccountInput(SelectBox)) >= 20 Then Exit Sub
                        Case 4 : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case 5 : If Len(AccountInput(SelectBox)) >= 30 Then Exit Sub
                        Case 6 : If Len(AccountInput(SelectBox)) >= 20 Then Exit Sub
                        Case 7 : If Len(AccountInput(SelectBox)) >= 12 Then Exit Sub
                        Case 8 : If Len(AccountInput(SelectBox)) >= 14 Then Exit Sub
                    End Select

                    AccountInput(SelectBox) &= Chr(ChValue)

                End If

            ElseIf Background = 1 And CharNewShow Then

                ' New character names have no length check here.
                If ChValue <> 8 And ChValue <> 32 And ChValue <> 13 And ChValue <> 27 And ChValue <> 9 Then
                    CharNewInput &= Chr(ChValue)

                End If

            End If

        End If

    End Sub

    Private Sub FrmDirectX_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Select Case e.KeyCode
            Case Keys.ShiftKey : ShiftDown = False
            Case Keys.ControlKey : CtrlDown = False
        End Select
        KeyboardDown = False
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Running = True
        ' UserPaint, AllPaintingInWmPaint and Opaque stop Windows from erasing the background, so
        ' all drawing is left to the game's renderer.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.Opaque, True)
        Variables.FrmMain = Me

        Call InitalizeSound(Me)

        LoadDefaults()

        ' The map is loaded and the client started at load time only when the menu opens with
        ' Background 4.
        If Screen = 0 And Background = 4 Then

            MirMap.LoadMap()
            StartClient()

        End If

        DirectX.Initialize(Me)

        Me.Show()
        Me.Activate()

        ' The handle is read after Show, so the window already exists.
        FormHandle = Me.Handle

        ' GameLoop starts once Load has returned, so the window is shown and takes the keyboard.
        BeginInvoke(New MethodInvoker(AddressOf GameLoop))

    End Sub

    Private Sub FrmDirectX_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim MoveToEmpty As Boolean

        If InventorySelect Then
            ' Ticks are 100 ns, so 2,000,000 is a 0.2 s gap between accepted clicks.
            ' HoldingItemType tells where the held item came from: 1 for an inventory slot, 2 for
            ' equipment, 3 for the belt. Clicking the same slot again puts an inventory item down,
            ' and clicking another slot swaps the two.
            If MouseButtonDown And MouseButtonType = Windows.Forms.MouseButtons.Left And Not HoldingItem And Actor.InventoryItem(InventoryX, InventoryY).Exist And Now.Ticks > ButtonLastClick + 2000000 And InventorySelect Then
                ButtonLastClick = Now.Ticks
                HoldingItemX = InventoryX
                HoldingItemY = InventoryY
                HoldingItem = True
                HoldingItemImage = Actor.InventoryItem(InventoryX, InventoryY).Look
                HoldingItemType = 1
            ElseIf MouseButtonDown And MouseButtonType = Windows.Forms.MouseButtons.Left And HoldingItem And HoldingItemX = InventoryX And HoldingItemY = InventoryY And Now.Ticks > ButtonLastClick + 2000000 And InventorySelect And HoldingItemType = 1 Then
                ButtonLastClick = Now.Ticks
                HoldingItem = False
            ElseIf MouseButtonDown And MouseButtonType = Windows.Forms.MouseButtons.Left And HoldingItem And Now.Ticks > ButtonLastClick + 2000000 And InventorySelect And HoldingItemType = 1 Then
                ButtonLastClick = Now.Ticks
                HoldingItem = False
                SwopInventoryItemToInventorySlot(HoldingItemX, HoldingItemY, InventoryX, InventoryY)
            ElseIf MouseButtonDown And MouseButtonType = Windows.Forms.MouseButtons.Left And HoldingItem And Now.Ticks > ButtonLastClick + 2000000 And InventorySelect And HoldingItemType = 2 And Actor.InventoryItem(InventoryX, InventoryY).Exist Then
                AddChat("You must first remove the item that is equipped!", ChatColours.White, -1)
            ElseIf MouseButtonDown And MouseButtonType = Windows.Forms.MouseButtons.Left And HoldingItem And Now.Ticks > ButtonLastClick + 2000000 And InventorySelect And HoldingItemType = 2 And Not Actor.InventoryItem(InventoryX, InventoryY).Exist Then
                ButtonLastClick = Now.Ticks
                If Not Actor.InventoryItem(InventoryX, InventoryY).Exist Then MoveToEmpty = True
                ' In this branch the target slot is always empty, so MoveToEmpty is always True
                ' here.
                RequestItemMove(2, Actor.EquipItem(HoldingItemIndex).ServerIndex, Actor.InventoryItem(InventoryX, InventoryY).ServerIndex, MoveToEmpty, 0, InventoryX, InventoryY)
            ElseIf MouseButtonDown And MouseButtonType = Windows.Forms.MouseButtons.Left And HoldingItem And Now.Ticks > ButtonLastClick + 2000000 And InventorySelect And HoldingItemType = 3 Then
                ButtonLastClick = Now.Ticks
                HoldingItem = False
                SwopBeltItemToInventorySlot(HoldingItemIndex, InventoryX, InventoryY)
            End If
        End If
    End Sub

    Private Sub FrmDirectX_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick

    End Sub

    ''' <summary>
    ''' WinForms raises MouseDown before MouseClick and MouseUp after it, so MouseButtonDown is
    ''' still True when MouseClick tests it.
    ''' </summary>
    Private Sub FrmDirectX_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        MouseButtonDown = True
        If Screen = 0 Then Call MenuMouseInput(e.Button, e.X, e.Y)
        If Screen = 1 Then Call GameMouseInput(e.Button, e.X, e.Y)
    End Sub

    Private Sub FrmDirectX_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseHover

    End Sub

    Private Sub FrmDirectX_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave

    End Sub

    ''' <summary>
    ''' Moves use the same handlers as presses, with e.Button showing which buttons are held during
    ''' a drag.
    ''' </summary>
    Private Sub FrmDirectX_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If Screen = 0 Then Call MenuMouseInput(e.Button, e.X, e.Y)
        If Screen = 1 Then Call GameMouseInput(e.Button, e.X, e.Y)
    End Sub

    Private Sub FrmDirectX_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        ' Releasing any button ends pressing, game-area holding and dragging together.
        MouseButtonDown = False
        MouseGameDown = False
        DragOn = False
    End Sub
End Class
