''' <summary>
''' Turns the main window's keyboard and mouse events into shared game state and routes them to the
''' menu or game handlers, depending on Screen (0 for login, 1 for game). KeyDown and KeyUp keep the
''' ShiftDown, CtrlDown and KeyboardDown flags current, while KeyPress appends typed characters to
''' whichever text buffer is active. Load sets up the window, graphics and sound, then enters
''' GameLoop, so Load does not finish until that loop returns.
''' </summary>
Public Class FrmDirectX

    Private Sub FrmDirectX_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.ShiftKey
                ShiftDown = True
            Case Keys.ControlKey
                CtrlDown = True
        End Select
        ' UseKey gets every key event, after the modifier flags are set, so it can read the
        ' current Shift or Ctrl state.
        UseKey(e)
        KeyboardDown = True
    End Sub
    Private Sub FrmDirectX_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' ASCII encoding turns any non-ASCII character into '?' (63), so each character becomes
        ' exactly one byte.
        Dim KeyChar() As Byte = System.Text.Encoding.ASCII.GetBytes(e.KeyChar.ToString) 'turn char into byte
        Dim lKey As Integer = Val(KeyChar(0)) 'get the byte value of key


        If Screen = 1 Then '1 = Game Screen
            ' Backspace, space, Enter, Escape, Tab and the control codes 1, 3, 22, 24 and 26
            ' (Ctrl+A, C, V, X, Z) are never appended to chat here.
            If ChatModeOn = True And (lKey <> 26 And lKey <> 24 And lKey <> 22 And lKey <> 3 And lKey <> 1 And lKey <> 8 And lKey <> 32 And lKey <> 13 And lKey <> 27 And lKey <> 9) Then
                ' Measures the chat text together with the actor's name, so a longer name leaves
                ' less room: once the width passes 298 pixels, further characters are dropped.
                If FindTextWidth(InputChat & Actor.Name, TempText3.Size8.SystemNormal) > 298 Then Exit Sub
                ' This flag swallows exactly one keypress and then clears itself.
                If MsgedPlayer = True Then
                    MsgedPlayer = False
                    Exit Sub
                End If
                ' When the existing text is selected, the next typed character replaces it instead
                ' of being added to it.
                If InputChatSelected = True Then InputChat = "" : InputChatSelected = False
                InputChat = InputChat & Chr(lKey)
                ' Records the time of the last keystroke in ticks.
                StayLight = Date.Now.Ticks
            End If
        ElseIf Screen = 0 Then '0 = Login Screen
            If Background = 0 And SelectBox = SelectBoxType.Login Then
                If lKey <> 8 And lKey <> 32 And lKey <> 13 And lKey <> 27 And lKey <> 9 Then
                    ' The 10-character limit is checked before appending, so the 11th keypress is
                    ' ignored.
                    If Len(LoginInput) >= 10 Then Exit Sub
                    LoginInput = LoginInput & Chr(lKey)
                End If
            ElseIf Background = 0 And SelectBox = SelectBoxType.Password Then
                If lKey <> 8 And lKey <> 32 And lKey <> 13 And lKey <> 27 And lKey <> 9 Then
                    If Len(PasswordInput) >= 10 Then Exit Sub
                    PasswordInput = PasswordInput & Chr(lKey)
                End If
            ElseIf Background = 2 Then
                If lKey <> 8 And lKey <> 32 And lKey <> 13 And lKey <> 27 And lKey <> 9 Then
                    ' Each field has its own maximum length; for example, an Email value that
                    ' already has 14 characters rejects the 15th. Fields not listed here have no
                    ' length limit.
                    Select Case SelectBox
                        Case SelectBoxType.GID : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case SelectBoxType.Pass : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case SelectBoxType.PassConfirm : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case SelectBoxType.QnA : If Len(AccountInput(SelectBox)) >= 20 Then Exit Sub
                        Case SelectBoxType.Answer : If Len(AccountInput(SelectBox)) >= 10 Then Exit Sub
                        Case SelectBoxType.RealName : If Len(AccountInput(SelectBox)) >= 30 Then Exit Sub
                        Case SelectBoxType.Telephone : If Len(AccountInput(SelectBox)) >= 20 Then Exit Sub
                        Case SelectBoxType.MemberNumber : If Len(AccountInput(SelectBox)) >= 12 Then Exit Sub
                        Case SelectBoxType.Email : If Len(AccountInput(SelectBox)) >= 14 Then Exit Sub
                    End Select
                    AccountInput(SelectBox) = AccountInput(SelectBox) & Chr(lKey)
                End If
            ElseIf Background = 1 And CharNewShow = True Then
                If lKey <> 8 And lKey <> 32 And lKey <> 13 And lKey <> 27 And lKey <> 9 Then
                    ' The new character name has no length limit at this point.
                    CharNewInput = CharNewInput & Chr(lKey)
                End If
            End If
        End If 'game or login screen
    End Sub
    Private Sub FrmDirectX_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.ShiftKey
                ShiftDown = False
            Case Keys.ControlKey
                CtrlDown = False
        End Select
        KeyboardDown = False
    End Sub

#Region "Media"

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Running = True
        ' The form paints itself fully and opaquely, so Windows does not erase the background
        ' under the rendered frame.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.Opaque, True)
        FrmMain = Me

        LoadDefaults() 'load character defaults and options
        ' The loader starts only when the login screen opens on background 4.
        If Screen = 0 And Background = 4 Then LoadClient.Start() 'loading

        ' The form is shown before DirectX and DirectSound are set up with it, and the cursor is
        ' hidden, so only the game's own cursor is visible.
        Me.Show()
        Cursor.Hide()
        Initialize(Me) 'start directx
        InitalizeSound(Me) 'start directsound
        FormHandle = Me.Handle 'for sound 

        GameLoop() 'begin game loop
    End Sub

    Private Sub FrmDirectX_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        If HighlightOn = True And HighlightType = 3 Then
            ShowNPCChat(HighlightIndex, "This is a crazy test!!!")
        End If
    End Sub
    Private Sub FrmDirectX_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        MouseButtonDown = True

        ' Mouse presses and moves use the same routing by Screen. Any other Screen value sends
        ' mouse input nowhere.
        If Screen = 0 Then MenuMouseInput(e.Button, e.X, e.Y)
        If Screen = 1 Then GameMouseInput(e.Button, e.X, e.Y)
    End Sub
    Private Sub FrmDirectX_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
    End Sub
    Private Sub FrmDirectX_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
    End Sub
    Private Sub FrmDirectX_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Screen = 0 Then MenuMouseInput(e.Button, e.X, e.Y)
        If Screen = 1 Then GameMouseInput(e.Button, e.X, e.Y)
    End Sub
    Private Sub FrmDirectX_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        MouseButtonDown = False
        MouseGameDown = False
        ' Dragging ends for GUI entries 0 through 100 on any button release, so GUI must have at
        ' least 101 elements.
        For i = 0 To 100
            GUI(i).DragOn = False
        Next
    End Sub

#End Region

End Class
