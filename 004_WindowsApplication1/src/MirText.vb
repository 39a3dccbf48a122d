' Draws every text label of the game's screens through shared Direct3D fonts onto the shared
' GameSprite, reading positions from the GUI array and values from globals such as Actor, Player,
' NPC and the chat arrays. DrawGameText is the in-game entry point: it draws the title bar and
' then calls the status, info, chat, highlight and NPC text routines in a fixed order.
' DrawMenuText is the counterpart for the pre-game screens and picks one layout from the value of
' Background. No routine changes game data; the only writes are the HighlightLeft, HighlightTop
' and HighlightText globals in DrawHighlightText.
Imports Microsoft.DirectX.Direct3D

Module MirText
    Public Sub DrawGameText()
        ' MAIN BAR
        If UseServerWalk = False Then
            ' The title line shows the FPSShow value and gets an extra "OFFLINE WALKING ON" suffix
            ' only when UseServerWalk is True.
            TempText.Size10.D3DNormal.DrawText(GameSprite, "MIR-UNLEASHED - " & FPSShow & " FPS - ALPHA TEST ", 10, 10, Color.FromArgb(255, 255, 225))
        Else
            TempText.Size10.D3DNormal.DrawText(GameSprite, "MIR-UNLEASHED - " & FPSShow & " FPS - ALPHA TEST - OFFLINE WALKING ON", 10, 10, Color.FromArgb(255, 255, 225))
        End If

        ' Text drawn later lands on top of earlier text, so the hovered name and then the NPC
        ' dialogue are drawn last and overlay the panel labels.
        StatusText()
        InfoGUI()
        ChatGUI()
        DrawHighlightText()
        DrawNPCText()
    End Sub

    ''' <summary>
    ''' Draws the NPC dialogue only while GUI(8) is visible: a bold header with NPCChatName, a
    ''' one-pixel grey rule 40 px below the panel top, then NPCChatText beneath it.
    ''' </summary>
    Public Sub DrawNPCText()
        If GUI(8).Visible Then
            TempText.Size9.D3DBold.DrawText(GameSprite, "NPC: " & NPCChatName & " says:", GUI(8).X + 32, GUI(8).Y + 22, Color.FromArgb(255, 255, 225))
            DrawLine(GUI(8).X + 24, GUI(8).X + 360, GUI(8).Y + 40, GUI(8).Y + 40, 1, Color.FromArgb(150, 150, 150))
            TempText.Size9.D3DNormal.DrawText(GameSprite, NPCChatText, GUI(8).X + 22, GUI(8).Y + 48, Color.FromArgb(255, 255, 225))
        End If
    End Sub

    ''' <summary>
    ''' Positions and draws the name of the hovered actor, player or NPC, using HighlightType 1, 2
    ''' or 3 and HighlightIndex for the Player or NPC array.
    ''' </summary>
    Public Sub DrawHighlightText()
        Dim TempHigh As Integer, w As Integer

        If HighlightOn = True Then
            ' When HighlightType is not 1, 2 or 3, no case runs and the name from the previous
            ' frame is drawn again at its stored position.
            Select Case HighlightType
                Case 1
                    w = FindTextWidth(Actor.Name, TempText.Size9.SystemBold)
                    ' Centres the name over the sprite and puts it half a sprite height above
                    ' MainTop; for example MainLeft 400, MainPlaceX 0, MainWidth 48 and a 30 px
                    ' name give 400 + (24 - 15) - 2 = 407, and MainTop 300 with MainHeight 80
                    ' gives 300 - 40 + 4 = 264.
                    HighlightLeft = Actor.MainLeft - Actor.MainPlaceX + ((Actor.MainWidth / 2) - (w / 2)) - 2
                    HighlightTop = Actor.MainTop - Actor.MainPlaceY - (Actor.MainHeight / 2) + 4
                    HighlightText = Actor.Name
                Case 2
                    TempHigh = HighlightIndex
                    w = FindTextWidth(Player(TempHigh).Name, TempText.Size9.SystemBold)
                    HighlightLeft = Player(TempHigh).MainLeft - Player(TempHigh).MainPlaceX + ((Player(TempHigh).MainWidth / 2) - (w / 2)) - 2
                    HighlightTop = Player(TempHigh).MainTop - Player(TempHigh).MainPlaceY - (Player(TempHigh).MainHeight / 2) + 4
                    HighlightText = Player(TempHigh).Name
                Case 3
                    TempHigh = HighlightIndex
                    w = FindTextWidth(NPC(TempHigh).Name, TempText.Size9.SystemBold)
                    HighlightLeft = NPC(TempHigh).MainLeft - NPC(TempHigh).MainPlaceX + ((NPC(TempHigh).MainWidth / 2) - (w / 2)) - 2
                    HighlightTop = NPC(TempHigh).MainTop - NPC(TempHigh).MainPlaceY - (NPC(TempHigh).MainHeight / 2) + 4
                    HighlightText = NPC(TempHigh).Name
            End Select

            ' The four black copies offset by one pixel left, right, up and down make an outline,
            ' so the light copy drawn last must come after them to stay on top.
            TempText.Size9.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft - 1, HighlightTop, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft + 1, HighlightTop, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft, HighlightTop - 1, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft, HighlightTop + 1, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft, HighlightTop, Color.FromArgb(255, 255, 225))
        End If
    End Sub

    ''' <summary>
    ''' Draws the chat history and the line being typed, only while GUI(3) is visible.
    ''' </summary>
    Public Sub ChatGUI()
        Dim i As Integer, ChatMode As String

        If GUI(3).Visible Then
            ' The two-character prefixes "!~" and "!!" are tested before the single "!", because
            ' "!" alone would also match them and report Shout.
            If Mid(InputChat, 1, 2) = "!~" Then
                ChatMode = "Guild"
            ElseIf Mid(InputChat, 1, 2) = "!!" Then
                ChatMode = "Group"
            ElseIf Mid(InputChat, 1, 1) = "!" Then
                ChatMode = "Shout"
            ElseIf Mid(InputChat, 1, 1) = "@" Then
                ChatMode = "Command"
            ElseIf Mid(InputChat, 1, 1) = "/" Then
                ChatMode = "Whisper"
            Else
                ChatMode = "Say"
            End If

            If ChatExtended = True Then
                ' Slots 0 to 6 are drawn only when ChatShow is set. The y offset reduces to
                ' GUI(3).Y - 100 + 14 * i, so slot 0 sits 100 px above the panel top and slot 6
                ' sits 16 px above it.
                For i = 0 To 6
                    If ChatShow(i) = True Then
                        ' Each ChatColour value 0 to 5 picks a fixed colour; a slot whose value is
                        ' outside that range is skipped.
                        If ChatColour(i) = 3 Then
                            TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatText(i), GUI(3).X + 24, GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11, Color.FromArgb(123, 170, 170))
                        ElseIf ChatColour(i) = 0 Then
                            TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatText(i), GUI(3).X + 24, GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11, Color.FromArgb(255, 255, 255))
                        ElseIf ChatColour(i) = 4 Then
                            TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatText(i), GUI(3).X + 24, GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11, Color.FromArgb(255, 255, 0))
                        ElseIf ChatColour(i) = 1 Then
                            TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatText(i), GUI(3).X + 24, GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11, Color.FromArgb(255, 150, 150))
                        ElseIf ChatColour(i) = 2 Then
                            TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatText(i), GUI(3).X + 24, GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11, Color.FromArgb(100, 100, 255))
                        ElseIf ChatColour(i) = 5 Then
                            TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatText(i), GUI(3).X + 24, GUI(3).Y + 29 + (i * 14) - 156 + 16 + 11, Color.FromArgb(255, 0, 0))
                        End If
                    End If
                Next

                ' The typed line is shown with its detected mode as a prefix, for example "Shout:
                ' !hello". Command lines are tinted pink and all other modes are white.
                If ChatModeOn = True Then
                    If Not ChatMode = "Command" Then
                        TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatMode & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 255, 255))
                    Else
                        TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatMode & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 150, 150))
                    End If
                End If
            Else
                ' In the non-extended view only the typed line is drawn, at the same place and
                ' with the same colouring.
                If ChatModeOn = True Then
                    If Not ChatMode = "Command" Then
                        TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatMode & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 255, 255))
                    Else
                        TempText3.Size8.D3DNormal.DrawText(GameSprite, ChatMode & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 150, 150))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the top bar GUI(0) with bold column headers at y + 18 and the matching values in
    ''' normal weight at y + 30.
    ''' </summary>
    Public Sub InfoGUI()
        Dim ExpPercent As Integer

        TempText2.Size8.D3DBold.DrawText(GameSprite, "LVL", GUI(0).X + 312, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
        TempText2.Size8.D3DBold.DrawText(GameSprite, "EXP", GUI(0).X + 352, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))

        TempText2.Size8.D3DBold.DrawText(GameSprite, "AC", GUI(0).X + 432, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
        TempText2.Size8.D3DBold.DrawText(GameSprite, "MAC", GUI(0).X + 472, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))

        ' ExpPercent stays 0 when MaxExp is 0, which avoids dividing by zero.
        If Not Actor.MaxExp = 0 Then
            ' The ratio is scaled to a percentage and cut to its first three characters before
            ' conversion; for example Exp 50 and MaxExp 200 give 25, shown as "25%".
            ExpPercent = CInt(Mid$((Actor.Exp / Actor.MaxExp) * 100, 1, 3))
        End If

        TempText2.Size8.D3DNormal.DrawText(GameSprite, CStr(Actor.Level), GUI(0).X + 312, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
        TempText2.Size8.D3DNormal.DrawText(GameSprite, ExpPercent & "%", GUI(0).X + 352, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))

        ' The column at x + 392 shows DC, MC or SC depending on the Warrior, Wizard or Taoist job.
        ' For any other job both the header and the value are left blank.
        If Actor.Class1 = clsPlayer.Jobs.Warrior Then
            TempText2.Size8.D3DBold.DrawText(GameSprite, "DC", GUI(0).X + 392, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DNormal.DrawText(GameSprite, CStr(Actor.DC) & "-" & CStr(Actor.MaxDC), GUI(0).X + 392, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
        ElseIf Actor.Class1 = clsPlayer.Jobs.Wizard Then
            TempText2.Size8.D3DBold.DrawText(GameSprite, "MC", GUI(0).X + 392, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DNormal.DrawText(GameSprite, CStr(Actor.MC) & "-" & CStr(Actor.MaxMC), GUI(0).X + 392, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
        ElseIf Actor.Class1 = clsPlayer.Jobs.Taoist Then
            TempText2.Size8.D3DBold.DrawText(GameSprite, "SC", GUI(0).X + 392, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DNormal.DrawText(GameSprite, CStr(Actor.SC) & "-" & CStr(Actor.MaxSC), GUI(0).X + 392, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
        End If

        TempText2.Size8.D3DNormal.DrawText(GameSprite, CStr(Actor.AC) & "-" & CStr(Actor.MaxAC), GUI(0).X + 432, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
        TempText2.Size8.D3DNormal.DrawText(GameSprite, CStr(Actor.AMC) & "-" & CStr(Actor.MaxAMC), GUI(0).X + 472, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
    End Sub

    ''' <summary>
    ''' Centres the map name and the rounded X, Y position on GUI(2).X + 72. A 40 px wide string
    ''' therefore starts at GUI(2).X + 52.
    ''' </summary>
    Public Sub StatusText()
        Dim w As Integer

        w = FindTextWidth(Actor.MapName, TempText.Size7.SystemBold)
        TempText.Size7.D3DBold.DrawText(GameSprite, Actor.MapName, GUI(2).X + 72 - (w / 2), GUI(2).Y + 8, Color.FromArgb(255, 255, 225))

        ' The coordinates are rounded with CInt before they are measured and drawn, so the
        ' measured width matches the drawn string.
        w = FindTextWidth(CInt(Actor.X) & ", " & CInt(Actor.Y), TempText.Size7.SystemBold)
        TempText.Size7.D3DBold.DrawText(GameSprite, CInt(Actor.X) & ", " & CInt(Actor.Y), GUI(2).X + 72 - (w / 2), GUI(2).Y + 26, Color.FromArgb(255, 255, 225))
    End Sub

    Public Sub DrawInfoBoxText()
        ' The info box text is drawn only while InfoBoxShow is set and ChangeBackMode is off.
        If InfoBoxShow = True And ChangeBackMode = False Then
            TempText.Size9.D3DNormal.DrawText(GameSprite, InfoBoxText, GUI(100).X + 32, GUI(100).Y + 32, Color.FromArgb(255, 255, 255))
        End If
    End Sub

    Public Sub DrawNoticeText()
        ' An empty Notice draws nothing.
        If Not Notice = "" Then
            TempText.Size9.D3DNormal.DrawText(GameSprite, Notice, GUI(5).X + 50, GUI(5).Y + 124, Color.FromArgb(255, 255, 255))
        End If
    End Sub

    Public Sub CharSelNew()
        ' The character-name input is drawn only when the new-character flag is set and GUI(4) is
        ' visible.
        If CharNewShow = True And GUI(4).Visible = True Then
            TempText.Size7.D3DBold.DrawText(GameSprite, CharNewInput, GUI(4).X + 76, GUI(4).Y + 109, Color.FromArgb(255, 255, 0))
        End If
    End Sub

    ''' <summary>
    ''' Draws the text of the pre-game screens. Background 0 draws the login labels and fields, 1
    ''' the server name and two character slots, 2 the account form, and 3 the notice text.
    ''' </summary>
    Public Sub DrawMenuText()
        Dim PWInput As String, TextWidth As Integer, TempLen As Integer

        If Background = 0 Then
            ' LoginSelText 1, 2 or 3 turns New Account, Change Password or Login yellow; the other
            ' two links stay white.
            If LoginSelText = 2 Then
                TempText.Size9.D3DBold.DrawText(GameSprite, "Change Password", 150, 531, Color.FromArgb(255, 255, 0))
            Else
                TempText.Size9.D3DBold.DrawText(GameSprite, "Change Password", 150, 531, Color.FromArgb(255, 255, 255))
            End If
            TempText.Size9.D3DBold.DrawText(GameSprite, "|", 128, 531, Color.FromArgb(255, 255, 255))
            If LoginSelText = 1 Then
                TempText.Size9.D3DBold.DrawText(GameSprite, "New Account", 30, 531, Color.FromArgb(255, 255, 0))
            Else
                TempText.Size9.D3DBold.DrawText(GameSprite, "New Account", 30, 531, Color.FromArgb(255, 255, 255))
            End If
            If LoginSelText = 3 Then
                TempText.Size9.D3DBold.DrawText(GameSprite, "Login", 736, 531, Color.FromArgb(255, 255, 0))
            Else
                TempText.Size9.D3DBold.DrawText(GameSprite, "Login", 736, 531, Color.FromArgb(255, 255, 255))
            End If

            TempText.Size7.D3DBold.DrawText(GameSprite, "Account Username:", 514, 560, Color.FromArgb(255, 255, 255))
            TempText.Size7.D3DBold.DrawText(GameSprite, "Account Password:", 672, 560, Color.FromArgb(255, 255, 255))
            TempText.Size7.D3DBold.DrawText(GameSprite, "Welcome to Mir-Unleashed, please enter the correct account details.", 16, 560, Color.FromArgb(170, 170, 170))
            TempText.Size7.D3DBold.DrawText(GameSprite, "If you have not yet created an account, do so from above.", 16, 572, Color.FromArgb(170, 170, 170))

            If Not LoginInput = "" Then
                TempText.Size7.D3DBold.DrawText(GameSprite, LoginInput, 486, 574, Color.FromArgb(255, 255, 0))
            End If

            ' The password is shown as one asterisk per character, so a 6-character password draws
            ' "******".
            PWInput = ""
            If Not PasswordInput = "" Then
                For TempLen = 1 To Len(PasswordInput)
                    PWInput = PWInput & "*"
                Next
                TempText.Size7.D3DBold.DrawText(GameSprite, PWInput, 647, 574, Color.FromArgb(255, 255, 0))
            End If
        Else
            If Background = 3 Then
                DrawNoticeText()
            ElseIf Background = 1 Then
                ' The server name is centred on x = 406 by subtracting half its measured width.
                TextWidth = FindTextWidth(Config.ServerName, TempText.Size8.SystemBold)
                TempText.Size8.D3DBold.DrawText(GameSprite, Config.ServerName, 406 - (TextWidth / 2), 6, Color.FromArgb(255, 255, 255))
                CharSelNew()

                ' A slot with an empty name draws none of its name, level or class lines, which
                ' leaves an unused slot blank.
                If Not Actor.Character1.Name = "" Then
                    TempText2.Size7.D3DBold.DrawText(GameSprite, Actor.Character1.Name, 120, 493, Color.FromArgb(255, 255, 255))
                    TempText2.Size7.D3DBold.DrawText(GameSprite, CStr(Actor.Character1.Level), 120, 522, Color.FromArgb(255, 255, 255))
                    TempText2.Size7.D3DBold.DrawText(GameSprite, CStr(ConvertClass(Actor.Character1.Job)), 120, 552, Color.FromArgb(255, 255, 255))
                End If

                If Not Actor.Character2.Name = "" Then
                    TempText2.Size7.D3DBold.DrawText(GameSprite, Actor.Character2.Name, 672, 494, Color.FromArgb(255, 255, 255))
                    TempText2.Size7.D3DBold.DrawText(GameSprite, CStr(Actor.Character2.Level), 672, 524, Color.FromArgb(255, 255, 255))
                    TempText2.Size7.D3DBold.DrawText(GameSprite, CStr(ConvertClass(Actor.Character2.Job)), 672, 554, Color.FromArgb(255, 255, 255))
                End If
            ElseIf Background = 2 Then
                ' Account form fields 0 to 8 are drawn at GUI(1).X + 129, each at its own fixed
                ' row offset, and an empty field draws nothing.
                If Not AccountInput(0) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(0), GUI(1).X + 124 + 5, GUI(1).Y + 82 + 2, Color.FromArgb(255, 255, 0))
                End If

                ' Fields 1 and 2 are masked with asterisks like the login password, and the other
                ' fields are shown as typed.
                PWInput = ""
                If Not AccountInput(1) = "" Then
                    For TempLen = 1 To Len(AccountInput(1))
                        PWInput = PWInput & "*"
                    Next
                End If
                If Not AccountInput(1) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, PWInput, GUI(1).X + 124 + 5, GUI(1).Y + 104 + 2, Color.FromArgb(255, 255, 0))
                End If

                PWInput = ""
                If Not AccountInput(2) = "" Then
                    For TempLen = 1 To Len(AccountInput(2))
                        PWInput = PWInput & "*"
                    Next
                End If
                If Not AccountInput(2) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, PWInput, GUI(1).X + 124 + 5, GUI(1).Y + 125 + 2, Color.FromArgb(255, 255, 0))
                End If

                If Not AccountInput(3) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(3), GUI(1).X + 124 + 5, GUI(1).Y + 153 + 2, Color.FromArgb(255, 255, 0))
                End If
                If Not AccountInput(4) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(4), GUI(1).X + 124 + 5, GUI(1).Y + 174 + 2, Color.FromArgb(255, 255, 0))
                End If
                If Not AccountInput(5) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(5), GUI(1).X + 124 + 5, GUI(1).Y + 195 + 2, Color.FromArgb(255, 255, 0))
                End If
                If Not AccountInput(6) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(6), GUI(1).X + 124 + 5, GUI(1).Y + 223 + 2, Color.FromArgb(255, 255, 0))
                End If
                If Not AccountInput(7) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(7), GUI(1).X + 124 + 5, GUI(1).Y + 243 + 2, Color.FromArgb(255, 255, 0))
                End If
                If Not AccountInput(8) = "" Then
                    TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(8), GUI(1).X + 124 + 5, GUI(1).Y + 264 + 2, Color.FromArgb(255, 255, 0))
                End If
            End If
        End If
    End Sub
End Module
