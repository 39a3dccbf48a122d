' Keeps the client's view of monsters, each held in a slot of the shared Mob array and found from
' its server id through MobGameIndex. Server actions are queued per mob by ProcessMobAction. The
' step handlers (MobMove, MobAttack, MobStun, MobDie, MobStand) advance Animation, and when an
' action's frames run out they pop the next queued action through MobUseStack. MobUseStack moves
' the logical tile (X, Y) and its collision at once, while MobMove eases the drawn position
' (CordX, CordY) toward that tile. DrawMob turns File, Look, ActionState, Direction and Animation
' into a sprite frame number and draws it relative to the player's position.
Option Explicit On
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirMob

#Region "Mob"


    ''' <summary>
    ''' Appends an action at slot StackItems, which is the first free position of the queue. If that
    ''' slot is still marked in use, the new action is dropped rather than overwriting a pending
    ''' one. MobServerIndex is the server's id, not the array slot.
    ''' </summary>
    Public Sub ProcessMobAction(ByVal ActionTypes As Modenums.PlayerActionType, ByVal MobServerIndex As Integer, ByVal Direction As Short, ByVal RealCordX As Short, ByVal RealCordY As Short)
        Dim StackItem As Integer
        Dim StackPos As Integer

        ' Unknown or removed mobs are ignored. The lookup goes through MobGameIndex, so the server
        ' id must already have been linked by AddMob.
        If Mob(MobGameIndex(MobServerIndex)).Exist = False Then Exit Sub
        StackPos = MobGameIndex(MobServerIndex)
        StackItem = Mob(StackPos).StackItems
        If Mob(StackPos).StackExist(StackItem) = False Then
            Mob(StackPos).StackDirection(StackItem) = Direction
            Mob(StackPos).StackActionType(StackItem) = ActionTypes
            Mob(StackPos).StackCordX(StackItem) = RealCordX
            Mob(StackPos).StackCordY(StackItem) = RealCordY
            Mob(StackPos).StackExist(StackItem) = True
            Mob(StackPos).StackItems = Mob(StackPos).StackItems + 1
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Loads the needed frame of the mob's monster file on first use and draws it. It also records
    ''' the drawn frame's screen position, offsets and size on the mob.
    ''' </summary>
    Public Sub DrawMob(ByVal Index As Integer)
        Dim ScreenX As Integer
        Dim ScreenY As Integer
        Dim CenterX As Single
        Dim CenterY As Single
        Dim LookID As Integer
        Dim DoThin As Integer

        CenterX = Actor.CordX
        CenterY = Actor.CordY

        ' Files above 17 hold 430 frames per look, and lower files hold 360. For example, Look 3
        ' of File 5 starts at 1080. Look 2 of file 18 is a special case based at 920/918 and drawn
        ' in two passes (DoThin).
        If Mob(Index).File > 17 Then
            If Mob(Index).Look = 2 And Mob(Index).File = 18 Then
                LookID = 920
                DoThin = 1
            Else
                LookID = Mob(Index).Look * 430
            End If
        Else
            LookID = Mob(Index).Look * 360
        End If
        ' The flag is set before loading, so each frame is requested at most once. The base
        ' frame's size becomes MainHeight and MainWidth, whatever the current pose is.
        If MobTextureLoaded(LookID) = False Then
            MobTextureLoaded(LookID) = True
            MobTexture(LookID) = LoadTextureFromFile("Mon" & Mob(Index).File & ".gil", LookID + 1, 12, Mob(Index).File, True)
        End If

        Mob(Index).MainHeight = MonReturnHeight(Mob(Index).File, LookID)
        Mob(Index).MainWidth = MonReturnWidth(Mob(Index).File, LookID)

        ' ActionLook is the offset of the action's block inside the look: 80 for move, 160 for
        ' attack, 239 or 240 for stun, 260 for die, and 0 for standing. These ActionState codes
        ' are the ones MobUseStack sets.
        If Mob(Index).ActionState = 4 Then
            Mob(Index).ActionLook = 260
        ElseIf Mob(Index).ActionState = 1 Then
            Mob(Index).ActionLook = 80
        ElseIf Mob(Index).ActionState = 2 Then
            Mob(Index).ActionLook = 160
        ElseIf Mob(Index).ActionState = 3 Then
            If Mob(Index).Animation = 2 Then
                Mob(Index).ActionLook = 239
            Else
                Mob(Index).ActionLook = 240
            End If
        Else
            Mob(Index).ActionLook = 0
        End If
        ' Frame = base + Animation + Direction*10 + ActionLook. Stun uses 2 frames per direction
        ' instead of 10. A dead mob at rest shows frame 9 of its death block. Example: Look 3,
        ' File 5, moving (state 1), Direction 2, Animation 3 gives 1080 + 3 + 20 + 80 = 1183.
        If DoThin = 1 Then
            If Mob(Index).ActionState = 0 And Mob(Index).IsDead = True Then
                LookID = 918 + (Mob(Index).Direction * 10) + 9 + 260
            Else
                If Mob(Index).ActionState <> 3 Then
                    LookID = 918 + Mob(Index).Animation + (Mob(Index).Direction * 10) + Mob(Index).ActionLook
                ElseIf Mob(Index).ActionState = 3 Then
                    LookID = 918 + Mob(Index).Animation + (Mob(Index).Direction * 2) + Mob(Index).ActionLook
                End If
            End If
        Else
            If Mob(Index).File > 17 Then
                If Mob(Index).ActionState = 0 And Mob(Index).IsDead = True Then
                    LookID = (Mob(Index).Look * 430) + (Mob(Index).Direction * 10) + 9 + 260
                Else
                    If Mob(Index).ActionState <> 3 Then
                        LookID = (Mob(Index).Look * 430) + Mob(Index).Animation + (Mob(Index).Direction * 10) + Mob(Index).ActionLook
                    ElseIf Mob(Index).ActionState = 3 Then
                        LookID = (Mob(Index).Look * 430) + Mob(Index).Animation + (Mob(Index).Direction * 2) + Mob(Index).ActionLook
                    End If
                End If
            Else
                If Mob(Index).ActionState = 0 And Mob(Index).IsDead = True Then
                    LookID = (Mob(Index).Look * 360) + (Mob(Index).Direction * 10) + 9 + 260
                Else
                    If Mob(Index).ActionState <> 3 Then
                        LookID = (Mob(Index).Look * 360) + Mob(Index).Animation + (Mob(Index).Direction * 10) + Mob(Index).ActionLook
                    ElseIf Mob(Index).ActionState = 3 Then
                        LookID = (Mob(Index).Look * 360) + Mob(Index).Animation + (Mob(Index).Direction * 2) + Mob(Index).ActionLook
                    End If
                End If
            End If
        End If

        ' Only DoThin mobs take two passes; all others leave after the first. The second pass
        ' draws the frame 359 further on, on top of the first.
        For DrawThin As Integer = 0 To 1
            If DrawThin = 1 Then LookID = LookID + 359
            If MobTextureLoaded(LookID) = False Then
                MobTextureLoaded(LookID) = True
                MobTexture(LookID) = LoadTextureFromFile("Mon" & Mob(Index).File & ".gil", LookID + 1, 12, Mob(Index).File, True)
            End If
            ' A tile is 48 by 32 pixels, and the mob is placed relative to Actor's position at the
            ' screen centre plus the frame's own offsets. On two-pass mobs these fields end up
            ' holding the second frame's values.
            ScreenX = (ScreenWidth / 2) + (48 * (Mob(Index).CordX - CenterX)) - 30 + MonReturnOffsetX(Mob(Index).File, LookID)
            ScreenY = (ScreenHeight / 2) + (32 * (Mob(Index).CordY - CenterY)) - 75 + MonReturnOffsetY(Mob(Index).File, LookID) - 10
            Mob(Index).MainTop = ScreenY
            Mob(Index).MainLeft = ScreenX
            Mob(Index).MainPlaceX = MonReturnOffsetX(Mob(Index).File, LookID)
            Mob(Index).MainPlaceY = MonReturnOffsetY(Mob(Index).File, LookID)
            Mob(Index).CurrentHeight = MonReturnHeight(Mob(Index).File, LookID)
            Mob(Index).CurrentWidth = MonReturnWidth(Mob(Index).File, LookID)
            ' The first DoThin pass restarts the sprite batch and sets One/One blending, so that
            ' frame is added onto what lies below. The second pass restarts the batch with plain
            ' alpha blending for the overlay frame.
            If DoThin <> 0 And DrawThin = 0 Then
                GameSprite.End()
                GameSprite.Begin(SpriteFlags.AlphaBlend)
                D3D.RenderState.SourceBlend = Blend.One
                D3D.RenderState.DestinationBlend = Blend.One
            ElseIf DoThin <> 0 And DrawThin = 1 Then
                GameSprite.End()
                GameSprite.Begin(SpriteFlags.AlphaBlend)
            End If
            If MobTextureLoaded(LookID) = True Then
                GameSprite.Draw(MobTexture(LookID), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(ScreenX, ScreenY, 0), Color.White)
            End If
            ' Flushes the overlay frame by restarting the batch once more before later sprites.
            If DoThin <> 0 And DrawThin = 1 Then
                GameSprite.End()
                GameSprite.Begin(SpriteFlags.AlphaBlend)
            End If
            If DrawThin = 0 And DoThin = 0 Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' An attack runs 6 frames (Animation 0 to 5). At the end, a queued attack starts at once;
    ''' otherwise the mob returns to standing.
    ''' </summary>
    Public Sub MobAttack(ByVal Index As Integer)
        Mob(Index).Animation = Mob(Index).Animation + 1
        If Mob(Index).Animation >= 6 Then
            If Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Attack Then
                MobUseStack(Index)
            Else
                Mob(Index).ActionState = 0
                Mob(Index).Animation = 0
            End If
            ' Animation is reset in both branches.
            Mob(Index).Animation = 0
        End If
    End Sub

    ''' <summary>
    ''' Takes the first free slot in 0 to 1000. If every slot is in use, the mob is not added.
    ''' </summary>
    Public Sub AddMob(ByVal MobServerID As Integer, ByVal Look As Integer, ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short, ByVal Name As String, ByVal NameColour As Modenums.NameColours, ByVal Status As Short, ByVal IsDead As Boolean, ByVal Reved As Boolean, ByVal HP As Integer, ByVal MaxHP As Integer, ByVal IsPet As Boolean, ByVal PetOwner As String, ByVal MobHasLight As Short)
        Dim I As Integer
        Dim ID As Short

        For I = 0 To 1000
            If Mob(I).Exist = False Then
                Mob(I).Initialize()
                Mob(I).Exist = True
                Mob(I).ServerIndex = MobServerID
                ' Look packs two decimal fields: the first two digits are the monster File and the
                ' next two are the look within it. Example: 1203 gives File 12 and Look 3.
                Mob(I).Look = Mid(Look, 3, 2)
                Mob(I).File = Mid(Look, 1, 2)
                Mob(I).Direction = Direction
                Mob(I).CordX = CordX
                Mob(I).CordY = CordY
                ' X, Y is the logical tile used for collision and the queue, while CordX, CordY is
                ' the drawn position. They are equal here because the mob starts at rest.
                Mob(I).X = CordX
                Mob(I).Y = CordY
                Mob(I).Name = Name
                Mob(I).Status = Status
                Mob(I).IsReved = Reved
                Mob(I).IsDead = IsDead
                Mob(I).Animation = 0
                Mob(I).ActionState = 0
                Mob(I).IsPet = IsPet
                Mob(I).OwnerName = PetOwner
                Mob(I).HP = HP
                Mob(I).MaxHP = MaxHP
                ' Clears the first six queue flags.
                For ID = 0 To 5
                    Mob(I).StackExist(ID) = False
                Next ID
                ' Records the slot against the server id so MobGameIndex can resolve it. Mobs use
                ' kind 2 here, and NPCs use 3.
                LinkServerID(I, MobServerID, 2)
                TotalMob = TotalMob + 1
                ' Occupies the mob's tile; RemoveMob and MobUseStack later release it by the same
                ' X, Y.
                AddTilePlayerCollsion(Mob(I).X, Mob(I).Y)
                Call MobSound(1, I)
                ' Lights of units are found through the server id; a mob without one holds -1.
                Mob(I).LightIndex = If(MobHasLight = 1, CInt(AddLight(5, CordX, CordY, MobServerID)), -1)

                Call AddChat("Mob Added, " & I, Modenums.ChatColours.Green, -1)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' MobID is the server id. The tile freed is the logical X, Y, matching what AddMob and
    ''' MobUseStack occupied. Clearing Exist lets AddMob reuse the slot.
    ''' </summary>
    Public Sub RemoveMob(ByVal MobID As Integer)
        Call AddChat("Mob Removed, " & MobID, Modenums.ChatColours.Green, -1)
        Call RemoveTilePlayerCollsion(Mob(MobGameIndex(MobID)).X, Mob(MobGameIndex(MobID)).Y)
        TotalMob = TotalMob - 1
        If Mob(MobGameIndex(MobID)).LightIndex >= 0 Then Engine.RemoveLight(Mob(MobGameIndex(MobID)).LightIndex)
        Mob(MobGameIndex(MobID)).Exist = False
    End Sub

    ''' <summary>
    ''' Idle cycle of four frames, 0 to 3, repeating.
    ''' </summary>
    Public Sub MobStand(ByVal Index As Integer)
        Mob(Index).Animation = Mob(Index).Animation + 1
        If Mob(Index).Animation >= 4 Then
            Mob(Index).Animation = 0
        End If
    End Sub

    ''' <summary>
    ''' A stun lasts 3 frames. A further queued stun starts directly; otherwise the mob goes back to
    ''' standing.
    ''' </summary>
    Public Sub MobStun(ByVal Index As Integer)
        Mob(Index).Animation = Mob(Index).Animation + 1
        If Mob(Index).Animation >= 3 Then
            If Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Stun Then
                MobUseStack(Index)
            Else
                Mob(Index).ActionState = 0
                Mob(Index).Animation = 0
                Exit Sub
            End If
            Mob(Index).Animation = 0
        End If
    End Sub

    ''' <summary>
    ''' Death plays 10 frames and then returns to state 0. IsDead stays true, so DrawMob keeps
    ''' showing the last death frame.
    ''' </summary>
    Public Sub MobDie(ByVal Index As Integer)
        Mob(Index).Animation = Mob(Index).Animation + 1
        If Mob(Index).Animation >= 10 Then
            Mob(Index).ActionState = 0
            Mob(Index).Animation = 0
        End If
    End Sub

    ''' <summary>
    ''' Pops slot 0 of the queue and starts that action, doing nothing when slot 0 is empty.
    ''' Direction and the logical tile are taken from the entry for every action type. Only moves
    ''' release and retake tile collision: the old tile is freed before X, Y change, and the new one
    ''' is taken afterwards.
    ''' </summary>
    Public Sub MobUseStack(ByVal Index As Integer)
        Dim ID As Short

        If Mob(Index).StackExist(0) = True Then
            If Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Move Then
                RemoveTilePlayerCollsion(Mob(Index).X, Mob(Index).Y)
            End If
            Mob(Index).Direction = Mob(Index).StackDirection(0)
            Mob(Index).X = Mob(Index).StackCordX(0)
            Mob(Index).Y = Mob(Index).StackCordY(0)
            Mob(Index).Animation = 0
            Mob(Index).StackExist(0) = False
            ' The state codes are 1 for move, 2 for attack, 3 for stun and 4 for die, matching
            ' DrawMob's frame blocks. The number passed to MobSound selects the sound.
            If Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Move Then
                Mob(Index).ActionState = 1
            ElseIf Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Attack Then
                Mob(Index).ActionState = 2
                Call MobSound(2, Index)
            ElseIf Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Stun Then
                Mob(Index).ActionState = 3
                Call MobSound(4, Index)
            ElseIf Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Die Then
                Mob(Index).ActionState = 4
                Mob(Index).IsDead = True
                Call MobSound(5, Index)
            End If
            If Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Move Then AddTilePlayerCollsion(Mob(Index).X, Mob(Index).Y)
            ' Shifts slots 1 to 15 down by one, and slot 15 is marked free. With StackItems
            ' reduced, the next queued action lands in the slot just vacated.
            For ID = 0 To 14
                Mob(Index).StackCordX(ID) = Mob(Index).StackCordX(ID + 1)
                Mob(Index).StackCordY(ID) = Mob(Index).StackCordY(ID + 1)
                Mob(Index).StackDirection(ID) = Mob(Index).StackDirection(ID + 1)
                Mob(Index).StackExist(ID) = Mob(Index).StackExist(ID + 1)
                Mob(Index).StackActionType(ID) = Mob(Index).StackActionType(ID + 1)
            Next ID
            Mob(Index).StackExist(15) = False
            Mob(Index).StackItems = Mob(Index).StackItems - 1
        End If
    End Sub

    ''' <summary>
    ''' Eases the drawn position toward the logical tile in five steps of 0.2. Once Animation
    ''' reaches 5, CordX and CordY snap to X and Y. A further queued move is then popped, and
    ''' because MobUseStack resets Animation, its first step runs in the same call, so walking
    ''' continues without a pause. Example moving right from X 10 to 11: CordX goes 10.2, 10.4 and
    ''' on to 11.0 at Animations 0 to 4, then snaps to 11.
    ''' </summary>
    Public Sub MobMove(ByVal Index As Integer)
        Dim ua As Integer

        If Mob(Index).Animation >= 5 Then
            Mob(Index).CordX = Mob(Index).X
            Mob(Index).CordY = Mob(Index).Y
            Mob(Index).Animation = 0
            If Mob(Index).StackItems <> 0 Then
                If Mob(Index).StackActionType(0) = Modenums.PlayerActionType.Move Then
                    MobUseStack(Index)
                Else
                    Mob(Index).ActionState = 0
                    Mob(Index).Animation = 0
                    Exit Sub
                End If
            Else
                Mob(Index).Animation = 0
                Mob(Index).ActionState = 0
                Exit Sub
            End If
        End If

        ' Directions run clockwise from 0 = up (Y decreasing): 1 up-right, 2 right, 3 down-right,
        ' 4 down, 5 down-left, 6 left, 7 up-left.
        If Mob(Index).ActionState = 1 Then
            If Mob(Index).Direction = 0 Then
                Mob(Index).CordY = Mob(Index).CordY - MobMoveAmount(Index)
                Mob(Index).Animation = Mob(Index).Animation + 1
            ElseIf Mob(Index).Direction = 1 Then
                Mob(Index).Animation = Mob(Index).Animation + 1
                Mob(Index).CordY = Mob(Index).CordY - MobMoveAmount(Index)
                Mob(Index).CordX = Mob(Index).CordX + MobMoveAmount(Index)
            ElseIf Mob(Index).Direction = 2 Then
                Mob(Index).CordX = Mob(Index).CordX + MobMoveAmount(Index)
                Mob(Index).Animation = Mob(Index).Animation + 1
            ElseIf Mob(Index).Direction = 3 Then
                Mob(Index).Animation = Mob(Index).Animation + 1
                Mob(Index).CordX = Mob(Index).CordX + MobMoveAmount(Index)
                Mob(Index).CordY = Mob(Index).CordY + MobMoveAmount(Index)
            ElseIf Mob(Index).Direction = 4 Then
                Mob(Index).Animation = Mob(Index).Animation + 1
                Mob(Index).CordY = Mob(Index).CordY + MobMoveAmount(Index)
            ElseIf Mob(Index).Direction = 5 Then
                Mob(Index).Animation = Mob(Index).Animation + 1
                Mob(Index).CordX = Mob(Index).CordX - MobMoveAmount(Index)
                Mob(Index).CordY = Mob(Index).CordY + MobMoveAmount(Index)
            ElseIf Mob(Index).Direction = 6 Then
                Mob(Index).Animation = Mob(Index).Animation + 1
                Mob(Index).CordX = Mob(Index).CordX - MobMoveAmount(Index)
            ElseIf Mob(Index).Direction = 7 Then
                Mob(Index).Animation = Mob(Index).Animation + 1
                Mob(Index).CordX = Mob(Index).CordX - MobMoveAmount(Index)
                Mob(Index).CordY = Mob(Index).CordY - MobMoveAmount(Index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the step per call while walking, which is 0.2 for Animation 0 to 5. The function has
    ''' no declared type, and any other Animation leaves the result unset.
    ''' </summary>
    Public Function MobMoveAmount(ByVal Index As Integer)
        Dim XSpeed As Double
        XSpeed = 0.2
        Select Case Mob(Index).Animation
            Case 0
                MobMoveAmount = XSpeed * 1
            Case 1
                MobMoveAmount = XSpeed * 1
            Case 2
                MobMoveAmount = XSpeed * 1
            Case 3
                MobMoveAmount = XSpeed * 1
            Case 4
                MobMoveAmount = XSpeed * 1
            Case 5
                MobMoveAmount = XSpeed * 1
            Case 6
        End Select
    End Function

    ''' <summary>
    ''' Type 0 sets HP, and every other Type sets MP. MobServerID is resolved through MobGameIndex.
    ''' </summary>
    Public Sub ChangeMobHPMP(ByVal MobServerID As Integer, ByVal Type As Short, ByVal Value As Integer)
        If Type = 0 Then
            Mob(MobGameIndex(MobServerID)).HP = Value
        Else
            Mob(MobGameIndex(MobServerID)).MP = Value
        End If
    End Sub


#End Region

End Module
