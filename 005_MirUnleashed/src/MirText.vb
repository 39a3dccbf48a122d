''' <summary>
''' Draws the client's on-screen text through the shared GameSprite, using the font sets in
''' TempText, TempText2 and TempText3 and positions taken from the GUI array or from character
''' screen coordinates. RenderGUIText is the per-window entry point: it restarts the sprite batch
''' and dispatches on a window index to the routine that reads that same GUI entry. DrawGameText,
''' DrawOverlayText, DrawInfoBoxText and DrawMenuText are not reached from RenderGUIText and cover
''' the header, hover overlays, the info box and the pre-game screens. Chat runs through one store
''' indexed 0 to 699: AddChat appends to ChatText, ChatColour and ChatPlayerID and advances
''' ChatPointer and ChatLines, ChatGUI draws the recent window from them, and DrawAboveHead shows
''' recent lines over the speaker for a limited time. Outlined text is made by drawing four black
''' copies shifted one pixel left, right, up and down, then the coloured text on top.
''' </summary>
Module MirText
    ''' <summary>
    ''' Expects GameSprite to be between Begin and End on entry, and leaves it begun so the caller
    ''' can keep drawing and later end the batch.
    ''' </summary>
    Public Sub RenderGUIText(ByVal I As Integer)
        Dim L As Short
        ' Ending and re-beginning flushes whatever was queued before, so this text lands above
        ' that artwork, and the new batch uses alpha blending for the glyph edges.
        GameSprite.End()
        GameSprite.Begin(Microsoft.DirectX.Direct3D.SpriteFlags.AlphaBlend)
        ' Each case value equals the GUI index its routine reads, e.g. 11 draws from GUI(11) and
        ' 20 from GUI(20); any other value draws nothing but still restarts the sprite.
        Select Case I
            Case 11
                InventoryGUI()
            Case 9
                DrawBookText()
            Case 18
                GhostFormGUI()
            Case 10
                DrawActorEquipText()
            Case 3
                ChatGUI()
            Case 8
                DrawNPCText()
            Case 0
                InfoGUI()
            Case 2
                StatusText()
            Case 20
                HeroSkillText()

        End Select
    End Sub
    ''' <summary>
    ''' Draws the top-left header line and then the hover name label, both into the current
    ''' GameSprite batch.
    ''' </summary>
    Public Sub DrawGameText()
        Dim TempTick As Boolean
        Dim TickTime As Long
        Dim TickBool As Boolean
        Dim I As Integer
        Dim TempWidth As Integer
        Dim DirText As String
        Dim SergeantRank As String

        ' MoveTick plus MoveSpeed * 10000 ticks gives the time the next move is due; TickBool is
        ' true once Now.Ticks has passed that point.
        TickTime = Actor.MoveTick + (MoveSpeed * 10000)

        If TickTime < Now.Ticks Then
            TickBool = True
        Else
            TickBool = False
        End If

        ' With UseServerWalk off, the header also shows TileUnitCollisions of tile (332, 270);
        ' with it on, a fixed offline-walking tag replaces that value.
        If UseServerWalk = False Then
            TempText.Size10.D3DNormal.DrawText(GameSprite, "MIR UNLEASHED - " & FPSShow & " FPS - ALPHA TEST " & Tile(332, 270).TileUnitCollisions, 10, 10, Color.FromArgb(255, 255, 225))
        Else
            TempText.Size10.D3DNormal.DrawText(GameSprite, "MIR UNLEASHED - " & FPSShow & " FPS - ALPHA TEST - OFFLINE WALKING ON", 10, 10, Color.FromArgb(255, 255, 225))
        End If
        ' The highlight label is drawn after the header, so it reads the Highlight* state as it
        ' stands for this frame.
        DrawHighlightText()
    End Sub

    ''' <summary>
    ''' Fills the hero-skill window at GUI(20): two fixed help texts, an outlined POINTS caption and
    ''' the actor's HeroSkillPoints centred under it.
    ''' </summary>
    Public Sub HeroSkillText()
        Dim ActX As Short
        TempText.Size8.D3DNormal.DrawText(GameSprite, "Hero Skills are special skills that you can use every 5 minutes. You can" & vbNewLine & "only use one hero skill at a give time, each skill lasts 30 seconds.", GUI(20).X + 23, GUI(20).Y + 24, Color.FromArgb(255, 255, 225))
        TempText.Size7.D3DNormal.DrawText(GameSprite, "If you have Hero Skill points, then you can" & vbNewLine & "allocate them to a certain skill by clicking" & vbNewLine & "that skill. To use the skill press the" & vbNewLine & "corresponding NumPad key. Each skill can" & vbNewLine & "reach a maximum of level 20.", GUI(20).X + 184, GUI(20).Y + 64, Color.FromArgb(150, 150, 150))
        ' The first four draws are the black outline at one-pixel offsets around the white copy
        ' drawn fifth at (189, 178).
        TempText.Size7.D3DNormal.DrawText(GameSprite, "POINTS", GUI(20).X + 189, GUI(20).Y + 177, Color.FromArgb(0, 0, 0))
        TempText.Size7.D3DNormal.DrawText(GameSprite, "POINTS", GUI(20).X + 189, GUI(20).Y + 179, Color.FromArgb(0, 0, 0))
        TempText.Size7.D3DNormal.DrawText(GameSprite, "POINTS", GUI(20).X + 190, GUI(20).Y + 178, Color.FromArgb(0, 0, 0))
        TempText.Size7.D3DNormal.DrawText(GameSprite, "POINTS", GUI(20).X + 188, GUI(20).Y + 178, Color.FromArgb(0, 0, 0))
        TempText.Size7.D3DNormal.DrawText(GameSprite, "POINTS", GUI(20).X + 189, GUI(20).Y + 178, Color.FromArgb(255, 255, 225))
        ' Half the measured width is subtracted from x + 204 so the number is centred there; e.g.
        ' a width of 20 puts its left edge at GUI(20).X + 194.
        ActX = FindTextWidth(Actor.HeroSkillPoints, TempText.Size16.SystemBold) / 2
        TempText2.Size16.D3DBold.DrawText(GameSprite, Actor.HeroSkillPoints, GUI(20).X + 204 - ActX, GUI(20).Y + 187 + 1, Color.FromArgb(0, 0, 0))
        TempText2.Size16.D3DBold.DrawText(GameSprite, Actor.HeroSkillPoints, GUI(20).X + 204 - ActX, GUI(20).Y + 187 - 1, Color.FromArgb(0, 0, 0))
        TempText2.Size16.D3DBold.DrawText(GameSprite, Actor.HeroSkillPoints, GUI(20).X + 204 - ActX + 1, GUI(20).Y + 187, Color.FromArgb(0, 0, 0))
        TempText2.Size16.D3DBold.DrawText(GameSprite, Actor.HeroSkillPoints, GUI(20).X + 204 - ActX - 1, GUI(20).Y + 187, Color.FromArgb(0, 0, 0))
        TempText2.Size16.D3DBold.DrawText(GameSprite, Actor.HeroSkillPoints, GUI(20).X + 204 - ActX, GUI(20).Y + 187, Color.FromArgb(255, 255, 225))
    End Sub

    ''' <summary>
    ''' Draws the NPC dialog only while GUI(8) is visible: a bold speaker line, a grey rule, then
    ''' the body text in NPCChatText.
    ''' </summary>
    Public Sub DrawNPCText()
        If GUI(8).Visible = True Then
            TempText.Size9.D3DBold.DrawText(GameSprite, "NPC: " & NPCChatName & " says:", GUI(8).X + 32, GUI(8).Y + 22, Color.FromArgb(255, 255, 225))
            ' DrawLine receives both x values and then both y values; the two y values are equal
            ' at Y + 40, between the name line and the body.
            DrawLine(GUI(8).X + 24, GUI(8).X + 360, GUI(8).Y + 40, GUI(8).Y + 40, 1, Color.FromArgb(150, 150, 150))
            TempText.Size9.D3DNormal.DrawText(GameSprite, NPCChatText, GUI(8).X + 22, GUI(8).Y + 48, Color.FromArgb(255, 255, 225))
        End If

    End Sub
    ''' <summary>
    ''' Centres the actor's name and, 14 pixels lower, the guild on x + 122 of the equipment window,
    ''' each with a black outline; nothing is drawn while GUI(10) is hidden.
    ''' </summary>
    Public Sub DrawActorEquipText()
        Dim ActX As Integer
        If GUI(10).Visible = True Then
            ' Centring example: a name 60 pixels wide with GUI(10).X = 100 gives ActX = 30 and a
            ' left edge of 100 + 122 − 30 = 192.
            ActX = FindTextWidth(Actor.Name, TempText.Size9.SystemBold) / 2
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Name, GUI(10).X + 122 - ActX - 1, GUI(10).Y + 15, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Name, GUI(10).X + 122 - ActX + 1, GUI(10).Y + 15, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Name, GUI(10).X + 122 - ActX, GUI(10).Y + 15 + 1, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Name, GUI(10).X + 122 - ActX, GUI(10).Y + 15 - 1, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Name, GUI(10).X + 122 - ActX, GUI(10).Y + 15, Color.FromArgb(255, 255, 225))

            ' ActX is recomputed for the guild text because its width differs from the name; the
            ' fill colour here is pale green rather than cream.
            ActX = FindTextWidth(Actor.Guild, TempText.Size9.SystemBold) / 2
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Guild, GUI(10).X + 122 - ActX - 1, GUI(10).Y + 15 + 14, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Guild, GUI(10).X + 122 - ActX + 1, GUI(10).Y + 15 + 14, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Guild, GUI(10).X + 122 - ActX, GUI(10).Y + 15 + 1 + 14, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Guild, GUI(10).X + 122 - ActX, GUI(10).Y + 15 - 1 + 14, Color.FromArgb(0, 0, 0))
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Guild, GUI(10).X + 122 - ActX, GUI(10).Y + 15 + 14, Color.FromArgb(220, 255, 220))
        End If


    End Sub

    ''' <summary>
    ''' Works out where the hovered object's name goes, stores it in HighlightLeft, HighlightTop and
    ''' HighlightText, then calls DrawHighlightCpation, which reads only those shared fields, so
    ''' they must be set first.
    ''' </summary>
    Public Sub DrawHighlightText()
        Dim I As Integer
        Dim ActX As Integer

        If HighlightOn = True Then
            ' HighlightType picks the source: 1 the local Actor, 2 Player(HighlightIndex), 3
            ' NPC(HighlightIndex), 4 Mob(HighlightIndex); other values draw nothing.
            If HighlightType = 1 Then
                ActX = FindTextWidth(Actor.Name, TempText.Size8.SystemBold)
                If Actor.IsDead = False Then
                    ' Example: MainTop 300, MainPlaceY 20, MainHeight 80, MainLeft 200, MainPlaceX
                    ' 10 and a 50-pixel name give top 300 − 20 − 40 + 8 = 248 and left 200 − 10 −
                    ' 25 + 30 = 195, centring on x 220.
                    HighlightTop = Actor.MainTop - Actor.MainPlaceY - (Actor.MainHeight / 2) + 8
                    HighlightLeft = Actor.MainLeft - Actor.MainPlaceX - (ActX / 2) + 30
                Else
                    ' A dead body is labelled half its height lower and four pixels further right
                    ' than a living one.
                    HighlightLeft = Actor.MainLeft - Actor.MainPlaceX - (ActX / 2) + 30 + 4
                    HighlightTop = Actor.MainTop - Actor.MainPlaceY - (Actor.MainHeight / 2) + 8 + (Actor.MainHeight / 2)
                End If
                HighlightText = Actor.Name
                DrawHighlightCpation()
            ElseIf HighlightType = 2 Then
                ' HighlightIndex is used unchecked as the Player index, so it must point at a
                ' valid entry whenever HighlightType is 2.
                I = HighlightIndex
                ActX = FindTextWidth(Player(I).Name, TempText.Size8.SystemBold)
                If Player(I).IsDead = False Then
                    HighlightTop = Player(I).MainTop - Player(I).MainPlaceY - (Player(I).MainHeight / 2) + 8
                    HighlightLeft = Player(I).MainLeft - Player(I).MainPlaceX - (ActX / 2) + 30
                Else
                    HighlightLeft = Player(I).MainLeft - Player(I).MainPlaceX - (ActX / 2) + 30 + 4
                    HighlightTop = Player(I).MainTop - Player(I).MainPlaceY - (Player(I).MainHeight / 2) + 8 + (Player(I).MainHeight / 2)
                End If
                HighlightText = Player(I).Name
                DrawHighlightCpation()
            ElseIf HighlightType = 3 Then
                ' NPC labels have no dead-state branch and use the same offsets as a living
                ' player.
                I = HighlightIndex
                ActX = FindTextWidth(NPC(I).Name, TempText.Size8.SystemBold)
                HighlightLeft = NPC(I).MainLeft - NPC(I).MainPlaceX - (ActX / 2) + 30
                HighlightTop = NPC(I).MainTop - NPC(I).MainPlaceY - (NPC(I).MainHeight / 2) + 8
                HighlightText = NPC(I).Name
                DrawHighlightCpation()
            ElseIf HighlightType = 4 Then
                I = HighlightIndex
                ' Mob labels sit 12 pixels lower than player labels; pets get a second line naming
                ' the owner.
                If Mob(I).IsPet = False Then
                    ActX = FindTextWidth(Mob(I).Name, TempText.Size8.SystemBold)
                    HighlightLeft = Mob(I).MainLeft - Mob(I).MainPlaceX - (ActX / 2) + 30
                    HighlightTop = Mob(I).MainTop - Mob(I).MainPlaceY - (Mob(I).MainHeight / 2) + 8 + 12
                    HighlightText = Mob(I).Name
                    DrawHighlightCpation()
                ElseIf Mob(I).IsPet = True Then
                    ActX = FindTextWidth(Mob(I).Name, TempText.Size8.SystemBold)
                    HighlightLeft = Mob(I).MainLeft - Mob(I).MainPlaceX - (ActX / 2) + 30
                    ' The pet's own name is raised 2 pixels from the mob offset so the two lines,
                    ' 10 pixels apart at +18 and +28, fit together.
                    HighlightTop = Mob(I).MainTop - Mob(I).MainPlaceY - (Mob(I).MainHeight / 2) + 6 + 12
                    HighlightText = Mob(I).Name
                    DrawHighlightCpation()

                    ' The owner line is measured separately so it is centred on the same x as the
                    ' name above it.
                    ActX = FindTextWidth(Mob(I).OwnerName & "'s Pet", TempText.Size8.SystemBold)
                    HighlightLeft = Mob(I).MainLeft - Mob(I).MainPlaceX - (ActX / 2) + 30
                    HighlightTop = Mob(I).MainTop - Mob(I).MainPlaceY - (Mob(I).MainHeight / 2) + 16 + 12
                    HighlightText = Mob(I).OwnerName & "'s Pet"
                    DrawHighlightCpation()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws HighlightText at HighlightLeft/HighlightTop in 8-point bold: black one pixel left,
    ''' right, up and down, then cream on top for an outlined label.
    ''' </summary>
    Public Sub DrawHighlightCpation()
        TempText.Size8.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft - 1, HighlightTop, Color.FromArgb(0, 0, 0))
        TempText.Size8.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft + 1, HighlightTop, Color.FromArgb(0, 0, 0))
        TempText.Size8.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft, HighlightTop - 1, Color.FromArgb(0, 0, 0))
        TempText.Size8.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft, HighlightTop + 1, Color.FromArgb(0, 0, 0))
        TempText.Size8.D3DBold.DrawText(GameSprite, HighlightText, HighlightLeft, HighlightTop, Color.FromArgb(255, 255, 225))
    End Sub

    ''' <summary>
    ''' Draws the chat area at GUI(3): recent history lines when ChatExtended is set, and the line
    ''' being typed when ChatModeOn is set; over-head speech is drawn first whether or not the
    ''' window is visible.
    ''' </summary>
    Public Sub ChatGUI()
        Dim Type As String
        Dim Start As Short
        Dim DrawM As Short
        Dim TimeSince As Integer
        Dim Counter As Integer
        Dim X As Short
        Dim TempWidth As Integer
        Dim I As Integer
        Dim StartW As Short
        Dim EndW As Short
        Dim ChatWordstring As String
        Dim CharTextFloat As Double
        Dim DrawChat As String
        Dim A As Short
        Dim LastWidth As Integer

        ' Runs before the visibility test, so speech over heads still shows while the chat window
        ' is hidden.
        DrawAboveHead()
        If GUI(3).Visible = True Then
            ' The two-character prefixes must be tested before the single "!", which would
            ' otherwise catch them: "!~hi" is Guild, "!!hi" Group, "!hi" Shout.
            If Mid(InputChat, 1, 2) = "!~" Then
                Type = "Guild"
            ElseIf Mid(InputChat, 1, 2) = "!!" Then
                Type = "Group"
            ElseIf Mid(InputChat, 1, 1) = "!" Then
                Type = "Shout"
            ElseIf Mid(InputChat, 1, 1) = "@" Then
                Type = "Command"
            ElseIf Mid(InputChat, 1, 1) = "/" Then
                Type = "Whisper"
            Else
                Type = "Say"
            End If

            ' Only the extended window shows history; when collapsed only the input line is drawn.
            If ChatExtended = True Then
                ' Start is the number of history lines shown, capped at 7: ChatPointer 3 shows
                ' slots 0–2, ChatPointer 20 shows slots 13–19.
                If ChatPointer > 6 Then
                    Start = 7
                Else
                    Start = ChatPointer
                End If
                ' Walks the newest Start slots ending just below ChatPointer, oldest first, so the
                ' newest line is drawn lowest.
                For I = ChatPointer - Start To ChatPointer - 1
                    If ChatExist(I) = True Then
                        ' StartW stays 0 until more than seven lines exist and then equals
                        ' ChatLines − 7, shifting the row index so the oldest visible line lands
                        ' on row 0.
                        If ChatLines > 7 Then
                            StartW = ChatLines - 7
                        End If
                        ' ChatColour selects the style: 0 white, 1 pink, 2 blue, 3 teal, 4 yellow
                        ' in bold, 5 red and 6 orange in normal weight; any other code is not
                        ' drawn.
                        If ChatColour(I) = 3 Then
                            TempText.Size8.D3DBold.DrawText(GameSprite, ChatText(I), GUI(3).X + 24, GUI(3).Y + 29 + ((I - StartW - (ChatPointer - ChatLines)) * 14) - 156 + 16 + 11, Color.FromArgb(123, 170, 170))
                        ElseIf ChatColour(I) = 0 Then
                            TempText.Size8.D3DBold.DrawText(GameSprite, ChatText(I), GUI(3).X + 24, GUI(3).Y + 29 + ((I - StartW - (ChatPointer - ChatLines)) * 14) - 156 + 16 + 11, Color.FromArgb(255, 255, 255))
                        ElseIf ChatColour(I) = 4 Then
                            TempText.Size8.D3DBold.DrawText(GameSprite, ChatText(I), GUI(3).X + 24, GUI(3).Y + 29 + ((I - StartW - (ChatPointer - ChatLines)) * 14) - 156 + 16 + 11, Color.FromArgb(255, 255, 0))
                        ElseIf ChatColour(I) = 1 Then
                            TempText.Size8.D3DBold.DrawText(GameSprite, ChatText(I), GUI(3).X + 24, GUI(3).Y + 29 + ((I - StartW - (ChatPointer - ChatLines)) * 14) - 156 + 16 + 11, Color.FromArgb(255, 150, 150))
                        ElseIf ChatColour(I) = 2 Then
                            TempText.Size8.D3DBold.DrawText(GameSprite, ChatText(I), GUI(3).X + 24, GUI(3).Y + 29 + ((I - StartW - (ChatPointer - ChatLines)) * 14) - 156 + 16 + 11, Color.FromArgb(100, 100, 255))
                        ElseIf ChatColour(I) = 5 Then
                            TempText.Size8.D3DNormal.DrawText(GameSprite, ChatText(I), GUI(3).X + 24, GUI(3).Y + 29 + ((I - StartW - (ChatPointer - ChatLines)) * 14) - 156 + 16 + 11, Color.FromArgb(255, 0, 0))
                        ElseIf ChatColour(I) = 6 Then
                            TempText.Size8.D3DNormal.DrawText(GameSprite, ChatText(I), GUI(3).X + 24, GUI(3).Y + 29 + ((I - StartW - (ChatPointer - ChatLines)) * 14) - 156 + 16 + 11, Color.Orange)
                        End If
                    End If
                Next
                ' The input line is prefixed with its detected type, e.g. "Shout: !hello", and
                ' turns pink for @ commands.
                If ChatModeOn = True Then
                    If Not Type = "Command" Then
                        TempText.Size8.D3DBold.DrawText(GameSprite, Type & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 255, 255))
                    Else
                        TempText.Size8.D3DBold.DrawText(GameSprite, Type & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 150, 150))
                    End If
                End If
            Else
                ' Collapsed mode repeats the same input-line drawing without any history.
                If ChatModeOn = True Then
                    If Not Type = "Command" Then
                        TempText.Size8.D3DBold.DrawText(GameSprite, Type & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 255, 255))
                    Else
                        TempText.Size8.D3DBold.DrawText(GameSprite, Type & ": " & InputChat, GUI(3).X + 24, GUI(3).Y + 7, Color.FromArgb(255, 150, 150))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a message to the chat store; ChatterId defaults to −1, which DrawAboveHead treats as
    ''' having no speaker and never shows over a head.
    ''' </summary>
    Public Sub AddChat(ByVal Text As String, ByVal Colour As ChatColours, Optional ByVal ChatterId As Integer = -1)
        Dim Y As Integer
        Dim MsgTick As Long

        ' Empty text is ignored and leaves LastMsgString, LastMsgTick and StayLight unchanged.
        If Text = "" Then Exit Sub
        ' A message identical to the previous one is dropped when it arrives within 500 ticks of
        ' it; the same text later than that is stored again.
        If LastMsgString = Text Then MsgTick = LastMsgTick + 500
        If LastMsgString = Text And MsgTick > Now.Ticks Then Exit Sub
        ' StayLight and the last-message fields are updated only for messages that are stored.
        StayLight = Now.Ticks
        LastMsgString = Text
        LastMsgTick = Now.Ticks


        ' While slot 699 is free, the message goes into the lowest free slot and both ChatPointer
        ' and ChatLines grow by one.
        If ChatExist(699) = False Then
            For Y = 0 To 699
                If ChatExist(Y) = False Then
                    ChatExist(Y) = True
                    ChatText(Y) = Text
                    ChatColour(Y) = Colour
                    ChatPlayerID(Y) = ChatterId
                    ChatPointer += 1
                    ChatLines += 1
                    Exit For
                End If
            Next Y
        ElseIf ChatExist(699) = True Then
            ' Once slot 699 is in use, each entry moves down one slot, dropping slot 0's contents,
            ' and the new text goes into slot 699; ChatPointer and ChatLines then stay unchanged.
            For Y = 0 To 699
                ChatText(Y) = ChatText(Y + 1)
                ChatColour(Y) = ChatColour(Y + 1)
                ChatPlayerID(Y) = ChatPlayerID(Y + 1)
                ChatOverHead(Y) = ChatOverHead(Y + 1)
                ChatOverHeadTick(Y) = ChatOverHeadTick(Y + 1)
            Next Y
            ' Clearing ChatOverHead for the new last slot makes DrawAboveHead restart its display
            ' timer when it is first shown.
            ChatOverHead(699) = False
            ChatExist(699) = True
            ChatText(699) = Text
            ChatColour(699) = Colour
            ChatPlayerID(699) = ChatterId
        End If
    End Sub

    ''' <summary>
    ''' Shows recent chat over the speakers' heads: the local Actor if the chatter id matches
    ''' Actor.PlayerID, otherwise the Player entry found through PlayerGameIndex, provided it
    ''' exists.
    ''' </summary>
    Public Sub DrawAboveHead()
        Dim S As Short
        Dim Y As Short
        Dim X As Short
        Dim DrawStart As Short
        Dim DrawTo As Short
        Dim Index As Short
        Dim Len1 As String
        Dim Len2 As String
        Dim Length1 As Integer
        Dim Length2 As Integer
        Dim Text As String
        Dim Len3 As String
        Dim Len4 As String
        Dim Length3 As Integer
        Dim Length4 As Integer
        Dim Text3 As String
        Dim Width As Short
        Dim TempX As Short
        Dim TempY As Short

        ' Scans from ChatPointer − 6 (or 0 when fewer lines exist) up to ChatPointer itself, seven
        ' slots at most; empty slots are skipped by the ChatExist test.
        If ChatPointer > 5 Then
            DrawTo = 6
        Else
            DrawTo = ChatPointer
        End If
        DrawStart = ChatPointer - DrawTo
        DrawTo = ChatPointer

        For S = DrawStart To DrawTo
            ' Entries with a negative chatter id have no speaker and are never drawn over a head.
            If ChatPlayerID(S) >= 0 And ChatExist(S) = True Then
                If ChatPlayerID(S) = Actor.PlayerID Then
                    Y = S

                    Text3 = ChatText(Y)

                    ' Text longer than 20 characters is split in half onto two lines: 25
                    ' characters gives 12.5, rounded to 12, so 12 characters, a line break, then
                    ' the other 13.
                    If Text3.Length > 20 Then
                        Length3 = Text3.Length / 2
                        Len3 = Microsoft.VisualBasic.Left$(Text3, Length3)
                        Len4 = Text3.Remove(0, Length3)
                        Text3 = Len3 & vbNewLine & Len4
                    Else
                        Len4 = ""
                    End If
                    Width = FindTextWidth(Text3, TempText3.Size8.SystemNormal)
                    ' Two-line text starts 13 pixels higher than one-line text so its bottom stays
                    ' at about the same height above the head.
                    If Len4 = "" Then
                        TempY = Actor.MainTop - Actor.MainPlaceY - 50 - 12
                    Else
                        TempY = Actor.MainTop - Actor.MainPlaceY - 50 - 25
                    End If

                    ' Dead characters get their speech 30 pixels lower, matching the lowered body.
                    If Actor.IsDead = True Then
                        TempY = TempY + 30
                    End If
                    ' Centres the text on MainLeft − MainPlaceX + 30, the same x the name label
                    ' uses.
                    TempX = Actor.MainLeft - Actor.MainPlaceX + 30 - (Width / 2)

                    ' The display timer starts the first time the line is drawn over a head, not
                    ' when it was received.
                    If ChatOverHead(S) = False Then
                        ChatOverHead(S) = True
                        ChatOverHeadTick(S) = Now.Ticks
                    End If

                    ' Calls the four-argument DrawAboveHead overload, which does the actual
                    ' drawing and applies the colour and time limits.
                    DrawAboveHead(S, TempX, TempY, Text3)
                ElseIf Player(PlayerGameIndex(ChatPlayerID(S))).Exist = True Then
                    Y = PlayerGameIndex(ChatPlayerID(S))

                    Text = ChatText(S)

                    If Text.Length > 20 Then
                        Length1 = Text.Length / 2
                        Len1 = Microsoft.VisualBasic.Left$(Text, Length1)
                        Len2 = Text.Remove(0, Length1)
                        Text = Len1 & vbNewLine & Len2
                    Else
                        Len2 = ""
                    End If
                    Width = FindTextWidth(Text, TempText3.Size8.SystemNormal)
                    If Len2 = "" Then
                        TempY = Player(Y).MainTop - Player(Y).MainPlaceY - 50 - 12
                    Else
                        TempY = Player(Y).MainTop - Player(Y).MainPlaceY - 50 - 25
                    End If

                    If Player(Y).IsDead = True Then
                        TempY = TempY + 30
                    End If

                    TempX = Player(Y).MainLeft - Player(Y).MainPlaceX + 30 - (Width / 2)

                    If ChatOverHead(S) = False Then
                        ChatOverHead(S) = True
                        ChatOverHeadTick(S) = Now.Ticks
                    End If
                    DrawAboveHead(S, TempX, TempY, Text)
                End If
            End If
        Next S
    End Sub

    ''' <summary>
    ''' Draws the tooltip lines in TextOverlayText at TextOverlayX/TextOverlayY, 14 pixels apart,
    ''' colouring each by position and by its leading word.
    ''' </summary>
    Public Sub DrawOverlayText(ByVal Lines As Short)
        Dim I As Short
        Dim ColourCounter As Short

        ' All eleven slots 0–10 are drawn whatever Lines is; Lines only decides which slot gets
        ' the footer colour.
        For I = 0 To 10
            ' When there is more than one line, the last line (Lines − 1) is coloured by
            ' TextOverlayType: 0 grey, 1 yellow; other types fall through to the tests below.
            If I = Lines - 1 And Not Lines = 1 And TextOverlayType = 0 Then
                TempText.Size9.D3DNormal.DrawText(GameSprite, TextOverlayText(I), TextOverlayX + 5, TextOverlayY + 5 + (14 * I), Color.FromArgb(150, 150, 150))
            ElseIf I = Lines - 1 And Not Lines = 1 And TextOverlayType = 1 Then
                TempText.Size9.D3DNormal.DrawText(GameSprite, TextOverlayText(I), TextOverlayX + 5, TextOverlayY + 5 + (14 * I), Color.FromArgb(255, 255, 121))
            ElseIf Mid(TextOverlayText(I), 1, 7) = "Current" Then
                TempText.Size9.D3DNormal.DrawText(GameSprite, TextOverlayText(I), TextOverlayX + 5, TextOverlayY + 5 + (14 * I), Color.FromArgb(174, 255, 255))
            ElseIf Mid(TextOverlayText(I), 1, 4) = "Next" Or Mid(TextOverlayText(I), 1, 8) = "Required" Then
                TempText.Size9.D3DNormal.DrawText(GameSprite, TextOverlayText(I), TextOverlayX + 5, TextOverlayY + 5 + (14 * I), Color.FromArgb(244, 170, 170))
            ElseIf I = 0 Then
                TempText.Size9.D3DBold.DrawText(GameSprite, TextOverlayText(I), TextOverlayX + 5, TextOverlayY + 5 + (14 * I), Color.FromArgb(255, 255, 255))
            Else
                TempText.Size9.D3DNormal.DrawText(GameSprite, TextOverlayText(I), TextOverlayX + 5, TextOverlayY + 5 + (14 * I), Color.FromArgb(255, 255, 255))
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Draws one speech line with a black outline 15 pixels above TempY, only for colour 0 chat and
    ''' only within 20,000,000 ticks (two seconds) of ChatOverHeadTick.
    ''' </summary>
    Public Sub DrawAboveHead(ByVal Index As Short, ByVal TempX As Short, ByVal TempY As Short, ByVal SayChat As String)
        ' Entries whose timer was never set have tick 0, which has long passed, so they are not
        ' drawn.
        If ChatColour(Index) = 0 And ChatOverHeadTick(Index) + 20000000 > Now.Ticks Then
            TempText3.Size8.D3DNormal.DrawText(GameSprite, SayChat, TempX, TempY - 15 - 1, Color.FromArgb(0, 0, 0))
            TempText3.Size8.D3DNormal.DrawText(GameSprite, SayChat, TempX, TempY - 15 + 1, Color.FromArgb(0, 0, 0))
            TempText3.Size8.D3DNormal.DrawText(GameSprite, SayChat, TempX - 1, TempY - 15, Color.FromArgb(0, 0, 0))
            TempText3.Size8.D3DNormal.DrawText(GameSprite, SayChat, TempX + 1, TempY - 15, Color.FromArgb(0, 0, 0))
            TempText3.Size8.D3DNormal.DrawText(GameSprite, SayChat, TempX, TempY - 15, Color.FromArgb(255, 255, 255))
        End If
    End Sub

    ''' <summary>
    ''' Lists up to nine of the actor's skills in the skill book at GUI(9), each with name, level
    ''' and experience percent in rows 40 pixels apart.
    ''' </summary>
    Public Sub DrawBookText()
        Dim ExpRealTemp As Single
        Dim I As Short
        If GUI(9).Visible = True Then
            ' Only slots with Exist set are drawn, but each keeps its own row, so gaps leave blank
            ' rows.
            For I = 0 To 8
                If Actor.PlayerSkill(I).Exist = True Then
                    TempText.Size9.D3DBold.DrawText(GameSprite, Actor.PlayerSkill(I).Name, GUI(9).X + 104, GUI(9).Y + 56 + (40 * I), Color.FromArgb(255, 255, 225))
                    ' The percent is cut to its first three characters: 45.678 gives "45." and so
                    ' 45, 5.25 gives "5.5" wait no — it gives "5.2" and so 5.2, and 100 stays 100;
                    ' with MaxExperience zero the previous skill's value, or 0 for the first, is
                    ' shown.
                    If Not Actor.PlayerSkill(I).MaxExperience = 0 Then ExpRealTemp = Mid((Actor.PlayerSkill(I).Experience / Actor.PlayerSkill(I).MaxExperience * 100), 1, 3)
                    TempText.Size8.D3DBold.DrawText(GameSprite, "Level: " & CInt(Actor.PlayerSkill(I).Level) & "  Experience: " & ExpRealTemp & "%", GUI(9).X + 104, GUI(9).Y + 72 + (40 * I), Color.FromArgb(255, 255, 225))
                End If
            Next I
        End If
    End Sub


    ''' <summary>
    ''' Shows item count out of 48 and the gold total, centred on x + 116, while the inventory
    ''' window GUI(11) is visible.
    ''' </summary>
    Public Sub InventoryGUI()
        Dim TempW As Integer
        If GUI(11).Visible = True Then
            TempText.Size9.D3DBold.DrawText(GameSprite, CInt(Actor.InventoryItems) & " / 48 Items", GUI(11).X + 111, GUI(11).Y + 25, Color.FromArgb(255, 255, 225))
            ' Width is measured with the system bold font so the D3D text can be centred: 80
            ' pixels wide puts the left edge at GUI(11).X + 76.
            TempW = FindTextWidth(Actor.Gold & " Gold", TempText.Size9.SystemBold)
            TempText.Size9.D3DBold.DrawText(GameSprite, Actor.Gold & " Gold", GUI(11).X + 116 - (TempW / 2), GUI(11).Y + 410, Color.FromArgb(255, 255, 225))
        End If
    End Sub
    Public Sub GhostFormGUI()
        If GUI(18).Visible = True Then
            TempText.Size9.D3DNormal.DrawText(GameSprite, "You character has died. You can either respawn at", GUI(18).X + 40, GUI(18).Y + 32, Color.FromArgb(255, 255, 255))
            TempText.Size9.D3DNormal.DrawText(GameSprite, "the safezone you were at or enter Ghost Form. In", GUI(18).X + 40, GUI(18).Y + 32 + 14, Color.FromArgb(255, 255, 255))
            TempText.Size9.D3DNormal.DrawText(GameSprite, "Ghost Form you cannot interact with other objects", GUI(18).X + 40, GUI(18).Y + 32 + 28, Color.FromArgb(255, 255, 255))
            TempText.Size9.D3DNormal.DrawText(GameSprite, "and you appear invisible to everything within the world", GUI(18).X + 40, GUI(18).Y + 32 + 42, Color.FromArgb(255, 255, 255))
            TempText.Size9.D3DNormal.DrawText(GameSprite, "of Mir. In order to revive your body, you must be within", GUI(18).X + 40, GUI(18).Y + 32 + 56, Color.FromArgb(255, 255, 255))
            TempText.Size9.D3DNormal.DrawText(GameSprite, "range of your dead corpse. Do you want to enter", GUI(18).X + 40, GUI(18).Y + 32 + 70, Color.FromArgb(255, 255, 255))
            TempText.Size9.D3DNormal.DrawText(GameSprite, "Ghost Form? Selecting 'No' will respawn you at your", GUI(18).X + 40, GUI(18).Y + 32 + 84, Color.FromArgb(255, 255, 255))
            TempText.Size9.D3DNormal.DrawText(GameSprite, "last safezone, whilst 'Yes' will enable Ghost Form.", GUI(18).X + 40, GUI(18).Y + 32 + 98, Color.FromArgb(255, 255, 255))
        End If
    End Sub

    ''' <summary>
    ''' Fills the info bar at GUI(0): in ghost form an outlined two-line notice, otherwise columns
    ''' for level, experience, the class's attack stat, AC and MAC.
    ''' </summary>
    Public Sub InfoGUI()
        Dim ExpRealTemp As Integer

        ' Ghost form draws both notice lines four times in black at one-pixel offsets, then once
        ' in cream, for an outline.
        If Actor.GhostForm = True Then
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "You are currently in Ghost Form, some", GUI(0).X + 312, GUI(0).Y + 18 + 1, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "features may be inaccessible to you.", GUI(0).X + 312, GUI(0).Y + 18 + 12 + 1, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "You are currently in Ghost Form, some", GUI(0).X + 312, GUI(0).Y + 18 - 1, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "features may be inaccessible to you.", GUI(0).X + 312, GUI(0).Y + 18 + 12 - 1, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "You are currently in Ghost Form, some", GUI(0).X + 312 - 1, GUI(0).Y + 18, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "features may be inaccessible to you.", GUI(0).X + 312 - 1, GUI(0).Y + 18 + 12, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "You are currently in Ghost Form, some", GUI(0).X + 312 + 1, GUI(0).Y + 18, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "features may be inaccessible to you.", GUI(0).X + 312 + 1, GUI(0).Y + 18 + 12, Color.FromArgb(0, 0, 0))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "You are currently in Ghost Form, some", GUI(0).X + 312, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
            TempText2.Size7.D3DNormal.DrawText(GameSprite, "features may be inaccessible to you.", GUI(0).X + 312, GUI(0).Y + 18 + 12, Color.FromArgb(255, 255, 225))
        Else
            TempText2.Size8.D3DBold.DrawText(GameSprite, "LVL", GUI(0).X + 312, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DBold.DrawText(GameSprite, "EXP", GUI(0).X + 352, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DBold.DrawText(GameSprite, "AC", GUI(0).X + 432, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DBold.DrawText(GameSprite, "MAC", GUI(0).X + 472, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))

            ' Experience percent keeps the first three characters of the ratio × 100 before
            ' converting to Integer: 45.678 gives "45." and so 45; a zero MaxExp leaves it at 0.
            If Not Actor.MaxExp = 0 Then ExpRealTemp = Mid((Actor.Exp / Actor.MaxExp * 100), 1, 3)
            TempText2.Size8.D3DNormal.DrawText(GameSprite, CInt(Actor.Level), GUI(0).X + 312, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DNormal.DrawText(GameSprite, ExpRealTemp & "%", GUI(0).X + 352, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
            ' The column at x + 392 shows DC, MC or SC depending on Warrior, Wizard or Taoist; any
            ' other class leaves that column empty.
            If Actor.Class1 = clsPlayer.Jobs.Warrior Then
                TempText2.Size8.D3DBold.DrawText(GameSprite, "DC", GUI(0).X + 392, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
                TempText2.Size8.D3DNormal.DrawText(GameSprite, Actor.DC & "-" & Actor.MaxDC, GUI(0).X + 392, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
            ElseIf Actor.Class1 = clsPlayer.Jobs.Wizard Then
                TempText2.Size8.D3DBold.DrawText(GameSprite, "MC", GUI(0).X + 392, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
                TempText2.Size8.D3DNormal.DrawText(GameSprite, Actor.MC & "-" & Actor.MaxMC, GUI(0).X + 392, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
            ElseIf Actor.Class1 = clsPlayer.Jobs.Taoist Then
                TempText2.Size8.D3DBold.DrawText(GameSprite, "SC", GUI(0).X + 392, GUI(0).Y + 18, Color.FromArgb(255, 255, 225))
                TempText2.Size8.D3DNormal.DrawText(GameSprite, Actor.SC & "-" & Actor.MaxSC, GUI(0).X + 392, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
            End If
            TempText2.Size8.D3DNormal.DrawText(GameSprite, Actor.AC & "-" & Actor.MaxAC, GUI(0).X + 432, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
            TempText2.Size8.D3DNormal.DrawText(GameSprite, Actor.AMC & "-" & Actor.MaxAMC, GUI(0).X + 472, GUI(0).Y + 30, Color.FromArgb(255, 255, 225))
        End If
    End Sub

    ''' <summary>
    ''' Centres the map name and the actor's X, Y position on x + 72 of the status panel GUI(2), one
    ''' above the other.
    ''' </summary>
    Public Sub StatusText()
        Dim X As Integer

        X = FindTextWidth(Actor.MapName, TempText.Size7.SystemBold)
        TempText.Size7.D3DBold.DrawText(GameSprite, Actor.MapName, GUI(2).X + 72 - (X / 2), GUI(2).Y + 8, Color.FromArgb(255, 255, 225))
        ' Coordinates are converted with CInt before joining, e.g. "332, 270", and the same string
        ' is both measured and drawn so the centring matches.
        X = FindTextWidth(CInt(Actor.X) & ", " & CInt(Actor.Y), TempText.Size7.SystemBold)
        TempText.Size7.D3DBold.DrawText(GameSprite, CInt(Actor.X) & ", " & CInt(Actor.Y), GUI(2).X + 72 - (X / 2), GUI(2).Y + 26, Color.FromArgb(255, 255, 225))
    End Sub

    ''' <summary>
    ''' Draws InfoBoxText in GUI(100) only while InfoBoxShow is set and ChangeBackMode is not.
    ''' </summary>
    Public Sub DrawInfoBoxText()
        If InfoBoxShow = True And ChangeBackMode = False Then
            TempText.Size9.D3DNormal.DrawText(GameSprite, InfoBoxText, GUI(100).X + 32, GUI(100).Y + 32, Color.FromArgb(255, 255, 255))
        End If
    End Sub

    ''' <summary>
    ''' An empty Notice draws nothing; otherwise it is written into GUI(5).
    ''' </summary>
    Public Sub DrawNoticeText()
        If Notice <> "" Then
            TempText.Size9.D3DNormal.DrawText(GameSprite, Notice, GUI(5).X + 50, GUI(5).Y + 124, Color.FromArgb(255, 255, 255))
        End If
    End Sub

    ''' <summary>
    ''' Shows the character name being typed only when CharNewShow is set and GUI(4) is visible.
    ''' </summary>
    Public Sub CharSelNew()
        If CharNewShow = True And GUI(4).Visible = True Then
            TempText.Size7.D3DBold.DrawText(GameSprite, CharNewInput, GUI(4).X + 76, GUI(4).Y + 109, Color.FromArgb(255, 255, 0))
        End If
    End Sub

    ''' <summary>
    ''' Draws the pre-game screen chosen by Background: 0 login bar, 1 character select, 2 the form
    ''' in GUI(1), 3 the notice; other values draw nothing.
    ''' </summary>
    Sub DrawMenuText()
        Dim Encrypted As String
        Dim I As Integer
        Dim X As Integer
        Dim TempWidth As Integer
        Dim ActX As Integer
        Dim C As Integer


        If Background = 0 Then

            ' LoginSelText marks the hovered link in yellow: 1 New Account, 2 Change Password, 3
            ' Login; the rest stay white.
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
            ' The password is shown as one asterisk per character, so "abc" appears as "***";
            ' nothing is drawn while it is empty.
            Encrypted = ""
            If Not PasswordInput = "" Then
                For I = 1 To Len(PasswordInput)
                    Encrypted = Encrypted & "*"
                Next I
                TempText.Size7.D3DBold.DrawText(GameSprite, Encrypted, 647, 574, Color.FromArgb(255, 255, 0))
            End If

        ElseIf Background = 3 Then
            ' Background 3 only shows the notice text.
            DrawNoticeText()
        ElseIf Background = 1 Then
            ' The server name is centred on x 406 at the top of the screen.
            C = FindTextWidth(Config.ServerName, TempText.Size8.SystemBold)
            TempText.Size8.D3DBold.DrawText(GameSprite, Config.ServerName, 406 - (C / 2), 6, Color.FromArgb(255, 255, 255))

            CharSelNew()
            ' Each of the two character slots is drawn only when its name is non-empty, showing
            ' name, level and the class text from ConvertClass.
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
            ' Fields 0 to 8 of AccountInput are drawn down the form at GUI(1).X + 129; empty
            ' fields are skipped.
            If Not AccountInput(0) = "" Then
                TempText.Size7.D3DBold.DrawText(GameSprite, AccountInput(0), GUI(1).X + 124 + 5, GUI(1).Y + 82 + 2, Color.FromArgb(255, 255, 0))
            End If
            ' Fields 1 and 2 are masked with one asterisk per character; the other fields are
            ' shown as typed.
            Encrypted = ""
            If Not AccountInput(1) = "" Then
                For I = 1 To Len(AccountInput(1))
                    Encrypted = Encrypted & "*"
                Next I
            End If
            If Not AccountInput(1) = "" Then
                TempText.Size7.D3DBold.DrawText(GameSprite, Encrypted, GUI(1).X + 124 + 5, GUI(1).Y + 104 + 2, Color.FromArgb(255, 255, 0))
            End If
            Encrypted = ""
            If Not AccountInput(2) = "" Then
                For I = 1 To Len(AccountInput(2))
                    Encrypted = Encrypted & "*"
                Next I
            End If
            If Not AccountInput(2) = "" Then
                TempText.Size7.D3DBold.DrawText(GameSprite, Encrypted, GUI(1).X + 124 + 5, GUI(1).Y + 125 + 2, Color.FromArgb(255, 255, 0))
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
    End Sub
End Module
