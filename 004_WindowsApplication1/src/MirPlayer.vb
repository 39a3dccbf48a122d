' Draws the local actor and other players as sprite frames from a cached texture array, and moves
' them through queued walk or run steps. ProcessPlayerMove queues each reported move into one of
' six stack slots per character. At the end of each step (Animation 5), ActorMove or PlayerMove
' snaps the drawn position to the logical tile, starts slot 0 through ActorUseStack or
' PlayerUseStack, and shifts the other slots down. During a step X/Y already hold the destination
' tile, which the tile collision calls track, while CordX/CordY advance by fractions each tick.
' DrawActor stores the frame and screen spot that DrawActorFade reuses, so it must run first for
' the fade to match.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirPlayer
    Public Sub DrawActor()
        Dim Image As Integer
        Dim Top As Integer
        Dim Left As Integer
        ' Frame Look * 600 is loaded first only to read its height and width, so MainHeight and
        ' MainWidth always come from that frame, not from the frame drawn below.
        Image = Actor.Look * 600
        ' The loaded flag is set before loading, so each index is requested from the file at most
        ' once; the file index passed is one above the array index.
        If HumTextureLoaded(Image) = False Then
            HumTextureLoaded(Image) = True
            HumTexture(Image) = LoadTextureFromFile("Hum.gil", Image + 1, 7, 0, True)
        End If
        Actor.MainHeight = HumReturnHeight(Image)
        Actor.MainWidth = HumReturnWidth(Image)
        ' Moving characters use a frame block offset by 64 for MoveType 1 and by 128 for MoveType
        ' 2; a character that is not moving uses offset 0.
        If Actor.ActionState = 1 And Actor.MoveType = 1 Then
            Actor.ActionLook = 64
        ElseIf Actor.ActionState = 1 And Actor.MoveType = 2 Then
            Actor.ActionLook = 128
        Else
            Actor.ActionLook = 0
        End If

        ' Frame index is Look * 600 + Animation + Dir * 8 + ActionLook; for example Look 1,
        ' Animation 2, Dir 3 while walking gives 600 + 2 + 24 + 64 = 690.
        Image = Actor.Look * 600 + Actor.Animation + Actor.Dir * 8 + Actor.ActionLook
        If HumTextureLoaded(Image) = False Then
            HumTextureLoaded(Image) = True
            HumTexture(Image) = LoadTextureFromFile("Hum.gil", Image + 1, 7, 0, True)
        End If

        ' The actor is always drawn around the screen centre, shifted by the frame's own offset;
        ' the division yields a Double that is rounded when assigned to the Integer.
        Left = ScreenWidth / 2 - 30 + HumReturnOffsetX(Image)
        Top = ScreenHeight / 2 - 73 + HumReturnOffsetY(Image)
        ' The frame and position are kept so DrawActorFade can redraw the same image later without
        ' recomputing it.
        Actor.ShadowImage = Image
        Actor.ShadowX = Left
        Actor.ShadowY = Top
        Actor.MainTop = Top
        Actor.MainLeft = Left
        Actor.MainPlaceX = HumReturnOffsetX(Image)
        Actor.MainPlaceY = HumReturnOffsetY(Image)

        GameSprite.Begin(SpriteFlags.AlphaBlend)
        SetBlend(1.0F)

        ' The flag for this index was set by the block above, so this check passes once that block
        ' has run.
        If HumTextureLoaded(Image) = True Then
            GameSprite.Draw(HumTexture(Image), Rectangle.Empty, New Vector3(0.0F, 0.0F, 0.0F), New Vector3(Left, Top, 0.0F), Color.White)
        End If

        GameSprite.End()

        ' The effect layer receives the same frame index as the body.
        DrawActorHumEffect(Actor.Look * 600 + Actor.Animation + Actor.Dir * 8 + Actor.ActionLook)
    End Sub

    Public Sub DrawPlayer(ByVal Index As Integer, ByVal BaseX As Single, ByVal BaseY As Single)
        Dim Image As Integer
        Dim Top As Integer
        Dim Left As Integer
        ' BaseX and BaseY are replaced by the actor's current drawn position, so the values passed
        ' in are not used and every player is placed relative to the actor.
        BaseX = Actor.CordX
        BaseY = Actor.CordY

        Image = Player(Index).Look * 600
        If HumTextureLoaded(Image) = False Then
            HumTextureLoaded(Image) = True
            HumTexture(Image) = LoadTextureFromFile("Hum.gil", Image + 1, 7, 0, True)
        End If
        Player(Index).MainHeight = HumReturnHeight(Image)
        Player(Index).MainWidth = HumReturnWidth(Image)
        If Player(Index).ActionState = 1 And Player(Index).MoveType = 1 Then
            Player(Index).ActionLook = 64
        ElseIf Player(Index).ActionState = 1 And Player(Index).MoveType = 2 Then
            Player(Index).ActionLook = 128
        Else
            Player(Index).ActionLook = 0
        End If

        Image = Player(Index).Look * 600 + Player(Index).Animation + Player(Index).Dir * 8 + Player(Index).ActionLook
        If HumTextureLoaded(Image) = False Then
            HumTextureLoaded(Image) = True
            HumTexture(Image) = LoadTextureFromFile("Hum.gil", Image + 1, 7, 0, True)
        End If

        ' Each tile of difference is 48 pixels across and 32 down; with the player at CordX 12 and
        ' the actor at 10.5, Left is the centre plus 72, minus 30, plus the frame offset.
        Left = ScreenWidth / 2 + 48 * (Player(Index).CordX - BaseX) - 30 + HumReturnOffsetX(Image)
        Top = ScreenHeight / 2 + 32 * (Player(Index).CordY - BaseY) - 75 + HumReturnOffsetY(Image)
        Player(Index).MainTop = Top
        Player(Index).MainLeft = Left
        Player(Index).MainPlaceX = HumReturnOffsetX(Image)
        Player(Index).MainPlaceY = HumReturnOffsetY(Image)

        GameSprite.Begin(SpriteFlags.AlphaBlend)
        SetBlend(1.0F)

        If HumTextureLoaded(Image) = True Then
            GameSprite.Draw(HumTexture(Image), Rectangle.Empty, New Vector3(0.0F, 0.0F, 0.0F), New Vector3(Left, Top, 0.0F), Color.White)
        End If

        GameSprite.End()
    End Sub
    ''' <summary>
    ''' Redraws the frame and position stored by the last DrawActor at 40 percent opacity.
    ''' </summary>
    Public Sub DrawActorFade()
        Dim Image As Integer
        Dim Left As Integer
        Dim Top As Integer
        Image = Actor.ShadowImage
        Left = Actor.ShadowX
        Top = Actor.ShadowY
        GameSprite.Begin(SpriteFlags.AlphaBlend)
        SetBlend(0.4F)
        If HumTextureLoaded(Image) = True Then
            GameSprite.Draw(HumTexture(Image), Rectangle.Empty, New Vector3(0.0F, 0.0F, 0.0F), New Vector3(Left, Top, 0.0F), Color.White)
        End If
        GameSprite.End()
    End Sub
    ''' <summary>
    ''' A server ID other than the actor's is translated to a Player slot through PlayerGameIndex.
    ''' </summary>
    Public Sub ProcessPlayerChangeDirection(ByVal PlayerServerIndex As Integer, ByVal Direction As Integer)
        If PlayerServerIndex = Actor.PlayerID Then
            Actor.Dir = Direction
        Else
            Player(PlayerGameIndex(PlayerServerIndex)).Dir = Direction
        End If
    End Sub
    Public Sub ProcessPlayerMove(ByVal PlayerServerIndex As Integer, ByVal Direction As Integer, ByVal MoveType As Integer, ByVal RealCordX As Integer, ByVal RealCordY As Integer)
        Dim I As Integer
        Dim GameIndex As Integer
        ' Spins until no other call holds ProcessPlayerMoveBusy, or returns without queuing once
        ' Running is cleared; the flag is then held until the queue write below finishes.
        Do While ProcessPlayerMoveBusy = True And Running = True
        Loop
        If Running = False Then Exit Sub
        ProcessPlayerMoveBusy = True

        If PlayerServerIndex = Actor.PlayerID Then
            ' Moves go into the first free of six slots, so queued moves stay contiguous from slot
            ' 0 in arrival order; when all six are taken the move is not stored.
            For I = 0 To 5
                If Actor.StackExist(I) = False Then
                    Actor.StackDirection(I) = Direction
                    Actor.StackMoveType(I) = MoveType
                    Actor.StackCordX(I) = RealCordX
                    Actor.StackCordY(I) = RealCordY
                    Actor.StackExist(I) = True
                    Actor.StackItems = Actor.StackItems + 1
                    Exit For
                End If
            Next I
        Else
            ' A move for a slot whose Exist flag is off is not queued.
            If Player(PlayerGameIndex(PlayerServerIndex)).Exist = True Then
                GameIndex = PlayerGameIndex(PlayerServerIndex)
                For I = 0 To 5
                    If Player(GameIndex).StackExist(I) = False Then
                        Player(GameIndex).StackDirection(I) = Direction
                        Player(GameIndex).StackMoveType(I) = MoveType
                        Player(GameIndex).StackCordX(I) = RealCordX
                        Player(GameIndex).StackCordY(I) = RealCordY
                        Player(GameIndex).StackExist(I) = True
                        Player(GameIndex).StackItems = Player(GameIndex).StackItems + 1
                        Exit For
                    End If
                Next I
            End If
        End If

        ProcessPlayerMoveBusy = False
    End Sub
    ''' <summary>
    ''' Starts the move in slot 0: the old tile's collision mark is removed, X and Y jump straight
    ''' to the destination and are marked, while CordX and CordY stay behind for ActorMove to
    ''' interpolate. Animation 0 with ActionState 1 begins the step; ActorMove shifts the remaining
    ''' slots afterwards.
    ''' </summary>
    Public Sub ActorUseStack()
        If Actor.StackExist(0) = False Then Exit Sub
        Actor.LastX = Actor.X
        Actor.LastY = Actor.Y
        Actor.LastDir = Actor.Dir
        RemoveTilePlayerCollsion(Actor.X, Actor.Y)
        Actor.Dir = Actor.StackDirection(0)
        Actor.MoveType = Actor.StackMoveType(0)
        Actor.X = Actor.StackCordX(0)
        Actor.Y = Actor.StackCordY(0)
        Actor.Animation = 0
        Actor.StackExist(0) = False
        Actor.StackItems = Actor.StackItems - 1
        Actor.ActionState = 1
        AddTilePlayerCollsion(Actor.X, Actor.Y)
    End Sub
    ''' <summary>
    ''' Same as ActorUseStack for a Player slot, except the previous direction is not saved.
    ''' </summary>
    Public Sub PlayerUseStack(ByVal Index As Integer)
        If Player(Index).StackExist(0) = False Then Exit Sub

        Player(Index).LastX = Player(Index).X
        Player(Index).LastY = Player(Index).Y
        RemoveTilePlayerCollsion(Player(Index).X, Player(Index).Y)
        Player(Index).Dir = Player(Index).StackDirection(0)
        Player(Index).MoveType = Player(Index).StackMoveType(0)
        Player(Index).X = Player(Index).StackCordX(0)
        Player(Index).Y = Player(Index).StackCordY(0)
        Player(Index).Animation = 0
        Player(Index).StackExist(0) = False
        Player(Index).StackItems = Player(Index).StackItems - 1
        Player(Index).ActionState = 1
        AddTilePlayerCollsion(Player(Index).X, Player(Index).Y)
    End Sub
    Public Sub PlayerStand(ByVal Index As Integer)

        ' Idle cycle: Animation counts 0 to 3 and wraps on reaching 4; the shield counter advances
        ' only while the effect is on and wraps at 3, giving frames 0 to 2.
        Player(Index).Animation = Player(Index).Animation + 1

        If Player(Index).MagicShieldEffect = True Then
            Player(Index).MagicShieldEffectAnimation = Player(Index).MagicShieldEffectAnimation + 1
        End If

        If Player(Index).Animation = 4 Then
            Player(Index).Animation = 0
        End If

        If Player(Index).MagicShieldEffect = True And Player(Index).MagicShieldEffectAnimation = 3 Then
            Player(Index).MagicShieldEffectAnimation = 0
        End If
    End Sub
    Public Sub ActorStand()

        ' Same idle cycle as PlayerStand, applied to the actor.
        Actor.Animation = Actor.Animation + 1

        If Actor.MagicShieldEffect = True Then
            Actor.MagicShieldEffectAnimation = Actor.MagicShieldEffectAnimation + 1
        End If

        If Actor.Animation = 4 Then
            Actor.Animation = 0
        End If

        If Actor.MagicShieldEffect = True And Actor.MagicShieldEffectAnimation = 3 Then
            Actor.MagicShieldEffectAnimation = 0
        End If
    End Sub
    Public Sub ActorMove()
        Dim I As Integer
        ' New input is taken only late in a step (Animation above 3) and after MoveSpeed
        ' milliseconds since the last send, because Date.Now.Ticks counts 100 ns units and 10000
        ' ticks make 1 ms; MoveSpeed 500 means 5,000,000 ticks. Sending does not move the actor
        ' here; its position changes only when a queued move is started.
        If Actor.Animation > 3 And Actor.StackMoveTick + MoveSpeed * 10000 < Date.Now.Ticks Then
            If MouseButtonDown = True Then
                Actor.StackMoveTick = Date.Now.Ticks
                InputDirection()
                If MouseButtonType = MouseButtons.Left Then
                    If CollisionDetect(1, TempPlayerDirection) = False Then
                        ' The left button walks one tile (MoveType 1) if the tile ahead is free.
                        Packets.SendMove(TempPlayerDirection, 1, InfrontX(1, TempPlayerDirection), InfrontY(1, TempPlayerDirection))
                    End If
                ElseIf MouseButtonType = MouseButtons.Right Then
                    ' The right button tries a run (MoveType 2) and falls back to a walk when the
                    ' run is blocked; if both are blocked nothing is sent.
                    If CollisionDetect(2, TempPlayerDirection) = False Then
                        Packets.SendMove(TempPlayerDirection, 2, InfrontX(2, TempPlayerDirection), InfrontY(2, TempPlayerDirection))
                    ElseIf CollisionDetect(1, TempPlayerDirection) = False Then
                        Packets.SendMove(TempPlayerDirection, 1, InfrontX(1, TempPlayerDirection), InfrontY(1, TempPlayerDirection))
                    End If
                End If
            End If
        End If

        ' Animation 5 ends a step: the drawn position snaps to the logical tile, dropping any
        ' rounding left by the fractional increments. If a move is waiting it starts and the slots
        ' shift down; otherwise the actor returns to standing.
        If Actor.Animation = 5 Then
            Actor.CordX = Actor.X
            Actor.CordY = Actor.Y
            If Actor.StackItems <> 0 Then
                ActorUseStack()
                If Actor.StackItems <> 0 Then
                    ' Slots 1 to 5 move into 0 to 4 and slot 5 is cleared, so the next move is
                    ' again in slot 0.
                    For I = 0 To 4
                        Actor.StackCordX(I) = Actor.StackCordX(I + 1)
                        Actor.StackCordY(I) = Actor.StackCordY(I + 1)
                        Actor.StackDirection(I) = Actor.StackDirection(I + 1)
                        Actor.StackMoveType(I) = Actor.StackMoveType(I + 1)
                        Actor.StackExist(I) = Actor.StackExist(I + 1)
                    Next I
                    Actor.StackExist(5) = False
                End If
            Else
                Actor.Animation = 0
                Actor.ActionState = 0
                Exit Sub
            End If
        End If

        ' Directions run clockwise from 0 (CordY decreasing, toward the top of the screen) through
        ' 2 (right), 4 (down) and 6 (left), with odd values as diagonals. Each call adds one
        ' amount per axis and one frame, so five calls from Animation 0 reach 5 and cover 5 × 0.2
        ' = 1 tile walking or 2 tiles running.
        If Actor.ActionState = 1 Then
            If Actor.Dir = 0 Then
                Actor.CordY = Actor.CordY - ActorMoveAmount()
                Actor.Animation = Actor.Animation + 1
            ElseIf Actor.Dir = 1 Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordY = Actor.CordY - ActorMoveAmount()
                Actor.CordX = Actor.CordX + ActorMoveAmount()
            ElseIf Actor.Dir = 2 Then
                Actor.CordX = Actor.CordX + ActorMoveAmount()
                Actor.Animation = Actor.Animation + 1
            ElseIf Actor.Dir = 3 Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX + ActorMoveAmount()
                Actor.CordY = Actor.CordY + ActorMoveAmount()
            ElseIf Actor.Dir = 4 Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordY = Actor.CordY + ActorMoveAmount()
            ElseIf Actor.Dir = 5 Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX - ActorMoveAmount()
                Actor.CordY = Actor.CordY + ActorMoveAmount()
            ElseIf Actor.Dir = 6 Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX - ActorMoveAmount()
            ElseIf Actor.Dir = 7 Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX - ActorMoveAmount()
                Actor.CordY = Actor.CordY - ActorMoveAmount()
            End If
        End If
    End Sub
    Public Sub PlayerMove(ByVal Index As Integer)
        Dim I As Integer
        ' Same step logic as ActorMove for a Player slot, but with no input handling; these
        ' players advance only through moves queued for them.
        If Player(Index).Animation = 5 Then
            Player(Index).CordX = Player(Index).X
            Player(Index).CordY = Player(Index).Y
            If Player(Index).StackItems <> 0 Then
                PlayerUseStack(Index)
                If Player(Index).StackItems <> 0 Then
                    For I = 0 To 4
                        Player(Index).StackCordX(I) = Player(Index).StackCordX(I + 1)
                        Player(Index).StackCordY(I) = Player(Index).StackCordY(I + 1)
                        Player(Index).StackDirection(I) = Player(Index).StackDirection(I + 1)
                        Player(Index).StackMoveType(I) = Player(Index).StackMoveType(I + 1)
                        Player(Index).StackExist(I) = Player(Index).StackExist(I + 1)
                    Next I
                    Player(Index).StackExist(5) = False
                End If
            Else
                Player(Index).Animation = 0
                Player(Index).ActionState = 0
                Exit Sub
            End If
        End If
        If Player(Index).ActionState = 1 Then
            If Player(Index).Dir = 0 Then
                Player(Index).CordY = Player(Index).CordY - PlayerMoveAmount(Index)
                Player(Index).Animation = Player(Index).Animation + 1
            ElseIf Player(Index).Dir = 1 Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordY = Player(Index).CordY - PlayerMoveAmount(Index)
                Player(Index).CordX = Player(Index).CordX + PlayerMoveAmount(Index)
            ElseIf Player(Index).Dir = 2 Then
                Player(Index).CordX = Player(Index).CordX + PlayerMoveAmount(Index)
                Player(Index).Animation = Player(Index).Animation + 1
            ElseIf Player(Index).Dir = 3 Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX + PlayerMoveAmount(Index)
                Player(Index).CordY = Player(Index).CordY + PlayerMoveAmount(Index)
            ElseIf Player(Index).Dir = 4 Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordY = Player(Index).CordY + PlayerMoveAmount(Index)
            ElseIf Player(Index).Dir = 5 Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX - PlayerMoveAmount(Index)
                Player(Index).CordY = Player(Index).CordY + PlayerMoveAmount(Index)
            ElseIf Player(Index).Dir = 6 Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX - PlayerMoveAmount(Index)
            ElseIf Player(Index).Dir = 7 Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX - PlayerMoveAmount(Index)
                Player(Index).CordY = Player(Index).CordY - PlayerMoveAmount(Index)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns 0.2 × MoveType for Animation 0 to 5, and assigns no result for any other value; the
    ''' function has no declared type, so its result is an Object. Each call also runs
    ''' ActorMoveSound and the hover check at the cursor, and diagonal steps call it twice per
    ''' frame.
    ''' </summary>
    Public Function ActorMoveAmount()
        Dim A As Double = 0.2
        ActorMoveSound()
        If Actor.Animation = 0 Then
            ActorMoveAmount = A * Actor.MoveType
        ElseIf Actor.Animation = 1 Then
            ActorMoveAmount = A * Actor.MoveType
        ElseIf Actor.Animation = 2 Then
            ActorMoveAmount = A * Actor.MoveType
        ElseIf Actor.Animation = 3 Then
            ActorMoveAmount = A * Actor.MoveType
        ElseIf Actor.Animation = 4 Then
            ActorMoveAmount = A * Actor.MoveType
        ElseIf Actor.Animation = 5 Then
            ActorMoveAmount = A * Actor.MoveType
        ElseIf Actor.Animation = 6 Then
        End If

        CheckMouseOverPlayer(CursorX, CursorY)

    End Function
    ''' <summary>
    ''' Gives the same amount for a Player slot; the sound plays for that player, but no hover check
    ''' is made.
    ''' </summary>
    Public Function PlayerMoveAmount(ByVal Index As Integer)
        Dim A As Double = 0.2
        PlayerMoveSound(Index)
        If Player(Index).Animation = 0 Then
            PlayerMoveAmount = A * Player(Index).MoveType
        ElseIf Player(Index).Animation = 1 Then
            PlayerMoveAmount = A * Player(Index).MoveType
        ElseIf Player(Index).Animation = 2 Then
            PlayerMoveAmount = A * Player(Index).MoveType
        ElseIf Player(Index).Animation = 3 Then
            PlayerMoveAmount = A * Player(Index).MoveType
        ElseIf Player(Index).Animation = 4 Then
            PlayerMoveAmount = A * Player(Index).MoveType
        ElseIf Player(Index).Animation = 5 Then
            PlayerMoveAmount = A * Player(Index).MoveType
        ElseIf Player(Index).Animation = 6 Then
        End If

    End Function
    Public Sub AddPlayer(ByVal PlayerID As Long, ByVal Name As String, ByVal NameColour As Modenums.NameColours, ByVal Guild As String, ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Byte, ByVal MagicShieldEffect As Boolean, ByVal Hair As Byte, ByVal Weapon As Integer, ByVal Sex As Modenums.Genders, ByVal Look As Integer, ByVal HP As Integer, ByVal MP As Integer, ByVal MaxHP As Integer, ByVal MaxMP As Integer, ByVal Reved As Boolean, ByVal Light As Byte, ByVal IsDead As Boolean, ByVal Status As Integer)
        Dim I As Integer
        ' Takes the first free slot among 0 to 1000; if every slot is in use, the player is not
        ' added and TotalPlayer is unchanged.
        For I = 0 To 1000
            If Player(I).Exist = False Then
                Player(I).PlayerID = PlayerID
                Player(I).Name = Name
                Player(I).NameColour = NameColour
                Player(I).Guild = Guild
                ' CordX/CordY (drawn position) and X/Y (logical tile) start equal, so no step is
                ' in progress.
                Player(I).CordX = CordX
                Player(I).CordY = CordY
                Player(I).X = CordX
                Player(I).Y = CordY
                Player(I).Dir = Direction
                Player(I).MagicShieldEffect = MagicShieldEffect
                Player(I).Hair = Hair
                Player(I).Weapon = Weapon
                Player(I).Gender = Sex
                Player(I).Look = Look
                Player(I).HP = HP
                Player(I).MP = MP
                Player(I).MaxHP = MaxHP
                Player(I).MaxMP = MaxMP
                Player(I).Reved = Reved
                Player(I).Light = Light
                Player(I).IsDead = IsDead
                Player(I).Status = Status
                Player(I).Exist = True
                TotalPlayer = TotalPlayer + 1
                ' The slot and server ID are passed to LinkServerID, and the light is created with
                ' the server ID as well.
                LinkServerID(I, CInt(PlayerID), 1)
                Player(I).Initialize()
                Player(I).LightIndex = AddLight(3, 0, 0, CInt(PlayerID))
                AddChat("Played Added, " & CStr(I), ChatColours.Green)
                AddTilePlayerCollsion(CordX, CordY)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Finds the slot through PlayerGameIndex, then releases its light, its Exist flag and the
    ''' collision mark on its logical tile X/Y, not on the drawn CordX/CordY. TotalPlayer is
    ''' decreased on every call, whatever the lookup finds.
    ''' </summary>
    Public Sub RemovePlayer(ByVal PlayerID As Integer)
        TotalPlayer = TotalPlayer - 1
        AddChat("Played Removed, " & CStr(PlayerID), ChatColours.Green)
        RemoveLight(Player(PlayerGameIndex(PlayerID)).LightIndex)
        Player(PlayerGameIndex(PlayerID)).Exist = False
        RemoveTilePlayerCollsion(Player(PlayerGameIndex(PlayerID)).X, Player(PlayerGameIndex(PlayerID)).Y)
    End Sub
End Module
