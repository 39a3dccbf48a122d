' Animates and draws the local character (Actor) and the other visible characters (the Player
' array) with a DirectX sprite batch. Server actions reach ProcessPlayerAction and wait in each
' character's fixed queue slots. Per-state tick handlers advance Animation once per call; when a
' cycle ends they either take the next queued action through ActorUseStack or PlayerUseStack, or
' fall back to Standing. The draw routines turn ActionState, Dir, Animation and the character's
' look into a frame index in Hum.gil, and through a per-shape offset into Weapon.gil, loading each
' texture on first use. X/Y hold the logical tile, which the collision marks follow, while
' CordX/CordY carry the fractional position used for drawing.
Imports Microsoft.DirectX

Module MirPlayer
    ''' <summary>
    ''' Draws the local character at screen centre. It picks a body frame from the action state and
    ''' loads its texture if needed. It records where the frame went, for hit tests and for
    ''' DrawActorFade. Then it draws weapon and body in one sprite batch.
    ''' </summary>
    Public Sub DrawActor()
        ' Each look owns a block of 600 frames. The first frame of the block is used only to read
        ' the base height and width into MainHeight/MainWidth.
        Dim DrawLook As Integer = (ActorLook() * 600)
        Dim DrawX As Integer, DrawY As Integer
        Dim NewVI As Vector3
        Dim NewVI2 As Vector3
        ' The loaded flag is set before the load, so this code requests each frame index from the
        ' file at most once while the flag stays True.
        If HumTextureLoaded(DrawLook) = False Then
            HumTextureLoaded(DrawLook) = True
            HumTexture(DrawLook) = LoadTextureFromFile("Hum.gil", DrawLook + 1, clsDataIndex.Human, 0, True)
        End If
        Actor.MainHeight = HumReturnHeight(DrawLook)
        Actor.MainWidth = HumReturnWidth(DrawLook)

        'Get Action State Look 
        If Actor.ActionState = 4 Then
            ' ActionLook is the start of the action's frames inside the 600-frame block, for
            ' example 64 for a walk and 128 for a run. State 4 is tested by its raw value and uses
            ' offset 536.
            Actor.ActionLook = 488 + 48
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Standing And Actor.Stance = 1 Then
            ' A Standing character with Stance 1, which the attack and cast handlers set when they
            ' finish, uses frames from offset 192 instead of the idle frames at 0.
            Actor.ActionLook = 200 - 8
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Moving And Actor.MoveType = 1 Then
            Actor.ActionLook = 56 + 8
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Moving And Actor.MoveType = 2 Then
            Actor.ActionLook = 112 + 16
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Attacking Then
            Actor.ActionLook = 200
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Stunned Then
            Actor.ActionLook = 472
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Casting Then
            ' Casting frames 5, 6 and 7 pull the offset back by 1 or 2. Frame 5 draws 391+5 = 396,
            ' frame 6 draws 390+6 = 396 and frame 7 draws 390+7 = 397, before the direction stride
            ' is added.
            If Actor.Animation = 5 Then
                Actor.ActionLook = 392 - 1
            ElseIf Actor.Animation = 6 Then
                Actor.ActionLook = 392 - 2
            ElseIf Actor.Animation = 7 Then
                Actor.ActionLook = 392 - 2
            Else
                Actor.ActionLook = 392
            End If
        Else
            Actor.ActionLook = 0
        End If
        If Actor.ActionState = clsPlayer.PlayerActionState.Standing And Actor.IsDead = True Then
            ' Dead but Standing happens once the dying animation has returned the state to
            ' Standing. It shows one fixed frame per direction: base + Dir*8 + 539, so Dir 2 gives
            ' base + 555.
            DrawLook = (ActorLook() * 600) + (Actor.Dir * 8) + 536 + 3
        ElseIf Actor.Stance <> 0 And Actor.ActionState = clsPlayer.PlayerActionState.Standing And Actor.ActionState <> clsPlayer.PlayerActionState.Stunned Then
            ' The Stance frames add Dir without the ×8 stride. Dir 3 at Animation 2 with
            ' ActionLook 192 gives base + 197.
            DrawLook = (ActorLook() * 600) + Actor.Animation + Actor.Dir + Actor.ActionLook
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Stunned Then
            DrawLook = (ActorLook() * 600) + Actor.Animation + (Actor.Dir * 8) + Actor.ActionLook
        ElseIf Actor.ActionState = clsPlayer.PlayerActionState.Dying And Actor.IsDead = True Then
            DrawLook = (ActorLook() * 600) + Actor.Animation + (Actor.Dir * 8) + Actor.ActionLook
        ElseIf Actor.ActionState <> clsPlayer.PlayerActionState.Stunned Then
            ' General formula: Animation + Dir*8 + ActionLook. Walking (64) with Dir 2 at
            ' Animation 3 gives base + 83.
            DrawLook = (ActorLook() * 600) + Actor.Animation + (Actor.Dir * 8) + Actor.ActionLook
        End If
        ' The frame chosen above can differ from the block's first frame loaded earlier, so it
        ' gets its own lazy load.
        If HumTextureLoaded(DrawLook) = False Then
            HumTextureLoaded(DrawLook) = True
            HumTexture(DrawLook) = LoadTextureFromFile("Hum.gil", DrawLook + 1, clsDataIndex.Human, 0, True)
        End If

        ' The actor is always anchored at screen centre and shifted by the frame's stored
        ' placement offsets. The / operator yields a Double, and the sum is rounded when stored
        ' into the Integer.
        DrawX = ScreenWidth / 2 - 30 + HumReturnOffsetX(DrawLook)
        DrawY = ScreenHeight / 2 - 73 + HumReturnOffsetY(DrawLook) - 10

        ' Saved so DrawActorFade can later redraw this exact frame at this exact spot.
        Actor.ShadowImage = DrawLook
        Actor.ShadowX = DrawX
        Actor.ShadowY = DrawY
        Actor.MainTop = DrawY
        Actor.MainLeft = DrawX
        Actor.MainPlaceX = HumReturnOffsetX(DrawLook)
        Actor.MainPlaceY = HumReturnOffsetY(DrawLook)
        Actor.CurrentHeight = HumReturnHeight(DrawLook)
        Actor.CurrentWidth = HumReturnWidth(DrawLook)
        GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
        ' GhostForm draws weapon and body at 0.1 alpha. SetBlend runs inside the open batch,
        ' before any Draw call.
        If Actor.GhostForm = False Then
            SetBlend(1.0F)
        Else
            SetBlend(0.1F)
        End If
        ' For directions 0 and 4 to 7 the weapon is drawn before the body, so the body covers it.
        ' For directions 1 to 3 it is drawn after the body, below, so it lies on top.
        If Actor.Dir = 0 Or Actor.Dir = 4 Or Actor.Dir = 5 Or Actor.Dir = 6 Or Actor.Dir = 7 Then
            DrawActorWeapon(DrawLook)
        End If
        ' Rectangle.Empty draws the whole texture. With the zero centre vector, the texture's
        ' top-left corner lands at DrawX, DrawY.
        If HumTextureLoaded(DrawLook) = True Then
            NewVI = New Vector3(0, 0, 0)
            NewVI2 = New Vector3(DrawX, DrawY, 0)
            GameSprite.Draw(HumTexture(DrawLook), Rectangle.Empty, NewVI, NewVI2, Color.White)
        End If
        If Actor.Dir = 3 Or Actor.Dir = 2 Or Actor.Dir = 1 Then
            DrawActorWeapon(DrawLook)
        End If
        GameSprite.End()
        ' The hum effect is drawn after GameSprite.End, outside this batch, with the same frame
        ' index.
        DrawActorHumEffect(DrawLook)
    End Sub
    ''' <summary>
    ''' Draws another character's weapon inside DrawPlayer's open batch. Subtracting the body block
    ''' base from Look leaves the in-block offset, and each weapon Shape owns 1200 frames, so Shape
    ''' 2 with offset 83 gives frame 2483. Nothing is drawn when no weapon exists or its Shape is 0.
    ''' </summary>
    Public Sub DrawPlayerWeapon(ByVal Look As Integer, ByVal Index As Integer, ByVal BaseX As Single, ByVal BaseY As Single)
        Dim DrawLook As Integer
        Dim DrawX As Integer, DrawY As Integer
        Dim NewVI As Vector3
        Dim NewVI2 As Vector3
        If Player(Index).EquipItem(clsPlayer.ItemType.Weapon).Exist = True And Player(Index).EquipItem(clsPlayer.ItemType.Weapon).Shape <> 0 Then
            DrawLook = (1200 * Player(Index).EquipItem(clsPlayer.ItemType.Weapon).Shape) + (Look - (PlayerLook(Index) * 600))
            If WeaponTextureLoaded(DrawLook) = False Then
                WeaponTextureLoaded(DrawLook) = True
                ' Weapon frames are requested from Weapon.gil at DrawLook - 2, while body frames
                ' use Hum.gil at DrawLook + 1.
                WeaponTexture(DrawLook) = LoadTextureFromFile("Weapon.gil", DrawLook - 2, clsDataIndex.Equipment, 0, True)
            End If

            ' Other characters sit 48 pixels per tile horizontally and 32 per tile vertically from
            ' the centre tile BaseX, BaseY. A player 2 tiles right and 1 tile up is placed 96 px
            ' right and 32 px up before the frame offsets are added.
            DrawX = ScreenWidth / 2 + 48 * (Player(Index).CordX - BaseX) - 30 + WeaponReturnOffsetX(DrawLook)
            DrawY = ScreenHeight / 2 + 32 * (Player(Index).CordY - BaseY) - 82 + WeaponReturnOffsetY(DrawLook)
            NewVI = New Vector3(0, 0, 0)
            NewVI2 = New Vector3(DrawX, DrawY, 0)
            GameSprite.Draw(WeaponTexture(DrawLook), Rectangle.Empty, NewVI, NewVI2, Color.White)
        End If
    End Sub

    ''' <summary>
    ''' Actor counterpart of DrawPlayerWeapon. It uses the same 1200-frames-per-Shape mapping,
    ''' anchored at screen centre with no tile delta, and relies on the caller's open GameSprite
    ''' batch.
    ''' </summary>
    Public Sub DrawActorWeapon(ByVal Look As Integer)
        Dim DrawLook As Integer
        Dim DrawX As Integer, DrawY As Integer
        Dim NewVI As Vector3
        Dim NewVI2 As Vector3
        If Actor.EquipItem(clsPlayer.ItemType.Weapon).Exist = True And Actor.EquipItem(clsPlayer.ItemType.Weapon).Shape <> 0 Then
            DrawLook = (1200 * Actor.EquipItem(clsPlayer.ItemType.Weapon).Shape) + (Look - (ActorLook() * 600))
            If WeaponTextureLoaded(DrawLook) = False Then
                WeaponTextureLoaded(DrawLook) = True
                WeaponTexture(DrawLook) = LoadTextureFromFile("Weapon.gil", DrawLook - 2, clsDataIndex.Equipment, 0, True)
            End If

            DrawX = ScreenWidth / 2 - 30 + WeaponReturnOffsetX(DrawLook)
            DrawY = ScreenHeight / 2 - 82 + WeaponReturnOffsetY(DrawLook)
            NewVI = New Vector3(0, 0, 0)
            NewVI2 = New Vector3(DrawX, DrawY, 0)
            GameSprite.Draw(WeaponTexture(DrawLook), Rectangle.Empty, NewVI, NewVI2, Color.White)
        End If
    End Sub
    ''' <summary>
    ''' Draws one other character relative to the actor. The BaseX and BaseY arguments are
    ''' overwritten with the actor's fractional CordX/CordY, so values passed in have no effect and
    ''' the view always follows the actor. Unlike DrawActor, casting always uses offset 392.
    ''' </summary>
    Public Sub DrawPlayer(ByVal Index As Integer, ByVal BaseX As Single, ByVal BaseY As Single)
        BaseX = Actor.CordX
        BaseY = Actor.CordY
        Dim DrawLook As Integer = (PlayerLook(Index) * 600)
        Dim DrawX As Integer, DrawY As Integer
        Dim NewVI As Vector3
        Dim NewVI2 As Vector3

        If HumTextureLoaded(DrawLook) = False Then
            HumTextureLoaded(DrawLook) = True
            HumTexture(DrawLook) = LoadTextureFromFile("Hum.gil", DrawLook + 1, clsDataIndex.Human, 0, True)
        End If
        Player(Index).MainHeight = HumReturnHeight(DrawLook)
        Player(Index).MainWidth = HumReturnWidth(DrawLook)

        'Get Action State Look 
        If Player(Index).ActionState = 4 Then
            Player(Index).ActionLook = 488 + 48
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Standing And Player(Index).Stance = 1 Then
            Player(Index).ActionLook = 200 - 8
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Moving And Player(Index).MoveType = 1 Then
            Player(Index).ActionLook = 56 + 8
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Moving And Player(Index).MoveType = 2 Then
            Player(Index).ActionLook = 112 + 16
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Attacking Then
            Player(Index).ActionLook = 200
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Stunned Then
            Player(Index).ActionLook = 472
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Casting Then
            Player(Index).ActionLook = 392
        Else
            Player(Index).ActionLook = 0
        End If
        If Player(Index).ActionState = clsPlayer.PlayerActionState.Standing And Player(Index).IsDead = True Then
            ' Same dead-standing frame rule as the actor: base + Dir*8 + 539.
            DrawLook = (PlayerLook(Index) * 600) + (Player(Index).Dir * 8) + 536 + 3
        ElseIf Player(Index).Stance <> 0 And Player(Index).ActionState = clsPlayer.PlayerActionState.Standing And Player(Index).ActionState <> clsPlayer.PlayerActionState.Stunned Then
            DrawLook = (PlayerLook(Index) * 600) + Player(Index).Animation + Player(Index).Dir + Player(Index).ActionLook
        ElseIf Player(Index).ActionState <> 3 Then
            DrawLook = (PlayerLook(Index) * 600) + Player(Index).Animation + (Player(Index).Dir * 8) + Player(Index).ActionLook
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Stunned Then
            DrawLook = (PlayerLook(Index) * 600) + Player(Index).Animation + (Player(Index).Dir * 8) + Player(Index).ActionLook
        ElseIf Player(Index).ActionState = clsPlayer.PlayerActionState.Dying And Player(Index).IsDead = True Then
            DrawLook = (PlayerLook(Index) * 600) + Player(Index).Animation + (Player(Index).Dir * 8) + Player(Index).ActionLook
        End If

        If HumTextureLoaded(DrawLook) = False Then
            HumTextureLoaded(DrawLook) = True
            HumTexture(DrawLook) = LoadTextureFromFile("Hum.gil", DrawLook + 1, clsDataIndex.Human, 0, True)
        End If

        ' Fractional CordX/CordY make a moving player glide between tiles. A difference of 0.2
        ' tile moves the sprite 9.6 px before rounding.
        DrawX = ScreenWidth / 2 + 48 * (Player(Index).CordX - BaseX) - 30 + HumReturnOffsetX(DrawLook)
        DrawY = ScreenHeight / 2 + 32 * (Player(Index).CordY - BaseY) - 75 + HumReturnOffsetY(DrawLook) - 10

        Player(Index).MainTop = DrawY
        Player(Index).MainLeft = DrawX

        Player(Index).MainPlaceX = HumReturnOffsetX(DrawLook)
        Player(Index).MainPlaceY = HumReturnOffsetY(DrawLook)
        Player(Index).CurrentHeight = HumReturnHeight(DrawLook)
        Player(Index).CurrentWidth = HumReturnWidth(DrawLook)
        GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
        ' Other characters are always drawn fully opaque here; only the actor uses GhostForm.
        SetBlend(1.0F)
        If Player(Index).Dir = 0 Or Player(Index).Dir = 4 Or Player(Index).Dir = 5 Or Player(Index).Dir = 6 Or Player(Index).Dir = 7 Then
            DrawPlayerWeapon(DrawLook, Index, BaseX, BaseY)
        End If
        If HumTextureLoaded(DrawLook) = True Then
            NewVI = New Vector3(0, 0, 0)
            NewVI2 = New Vector3(DrawX, DrawY, 0)
            GameSprite.Draw(HumTexture(DrawLook), Rectangle.Empty, NewVI, NewVI2, Color.White)
        End If
        If Player(Index).Dir = 3 Or Player(Index).Dir = 2 Or Player(Index).Dir = 1 Then
            DrawPlayerWeapon(DrawLook, Index, BaseX, BaseY)
        End If
        GameSprite.End()
        DrawPlayerHumEffect(Index, DrawLook, BaseX, BaseY)
    End Sub
    ''' <summary>
    ''' Redraws, at 40% alpha, whatever frame and position the latest DrawActor call stored in
    ''' ShadowImage, ShadowX and ShadowY. It draws nothing unless that frame's texture flag is set.
    ''' </summary>
    Public Sub DrawActorFade()
        Dim Look As Integer = Actor.ShadowImage
        Dim X As Integer = Actor.ShadowX
        Dim Y As Integer = Actor.ShadowY
        GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
        SetBlend(0.4F)
        If HumTextureLoaded(Look) = True Then
            GameSprite.Draw(HumTexture(Look), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), Color.White)
        End If
        GameSprite.End()
    End Sub

    ''' <summary>
    ''' Only the local character's direction is updated; direction messages for any other server ID
    ''' are ignored here.
    ''' </summary>
    Public Sub ProcessPlayerChangeDirection(ByVal PlayerServerIndex As Integer, ByVal Direction As Integer)
        If PlayerServerIndex = Actor.PlayerID Then
            Actor.Dir = Direction
        End If
    End Sub
    ''' <summary>
    ''' Queues a server-sent action instead of applying it at once; the tick handlers consume it
    ''' from slot 0 when the current animation ends. StackItems is the index of the first free slot,
    ''' and an action is dropped if that slot is still marked as existing.
    ''' </summary>
    Public Sub ProcessPlayerAction(ByVal ActionTypes As PlayerActionType, ByVal PlayerServerIndex As Integer, ByVal Direction As Integer, ByVal MoveType As Integer, ByVal RealCordX As Integer, ByVal RealCordY As Integer, Optional ByVal UseSound As Boolean = True)
        If PlayerServerIndex = Actor.PlayerID Then
            Dim StackItem As Integer = Actor.StackItems
            If Actor.StackExist(StackItem) = False Then
                Actor.StackDirection(StackItem) = Direction
                Actor.StackMoveType(StackItem) = MoveType
                Actor.StackActionType(StackItem) = ActionTypes
                Actor.StackCordX(StackItem) = RealCordX
                Actor.StackCordY(StackItem) = RealCordY
                Actor.StackExist(StackItem) = True
                Actor.StackUseSound(StackItem) = UseSound
                Actor.StackItems = Actor.StackItems + 1
            End If
        Else
            ' Other characters are found by mapping the server ID through PlayerGameIndex, and
            ' nothing is queued for a slot whose Exist is False.
            If Player(PlayerGameIndex(PlayerServerIndex)).Exist = True Then
                Dim index As Integer = PlayerGameIndex(PlayerServerIndex)
                Dim StackItem As Integer = Player(index).StackItems
                If Player(index).StackExist(StackItem) = False Then
                    Player(index).StackDirection(StackItem) = Direction
                    Player(index).StackMoveType(StackItem) = MoveType
                    Player(index).StackActionType(StackItem) = ActionTypes
                    Player(index).StackCordX(StackItem) = RealCordX
                    Player(index).StackCordY(StackItem) = RealCordY
                    Player(index).StackExist(StackItem) = True
                    Player(index).StackUseSound(StackItem) = UseSound
                    Player(index).StackItems = Player(index).StackItems + 1
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the action in slot 0 to the actor. It copies the queued Dir, MoveType and tile,
    ''' restarts Animation, clears Stance, sets the matching ActionState and optionally plays its
    ''' sound, then shifts the queue. With slot 0 empty it does nothing, so StackItems drops only
    ''' when an action is really consumed.
    ''' </summary>
    Public Sub ActorUseStack()
        If Actor.StackExist(0) = True Then
            ' The previous tile and direction are kept before the queued values overwrite them.
            Actor.LastX = Actor.X
            Actor.LastY = Actor.Y
            Actor.LastDir = Actor.Dir
            If Actor.StackActionType(0) = clsPlayer.PlayerActionType.Move Then
                ' For moves, the collision mark leaves the old tile before X/Y change and is added
                ' on the new tile afterwards. Other action types also copy X/Y from the queue but
                ' leave the collision marks alone.
                RemoveTilePlayerCollsion(Actor.X, Actor.Y)
            End If
            Actor.Dir = Actor.StackDirection(0)
            Actor.MoveType = Actor.StackMoveType(0)
            Actor.X = Actor.StackCordX(0)
            Actor.Y = Actor.StackCordY(0)
            ' CordX/CordY are left alone, so after a move the drawn position slides from the old
            ' tile toward the new X/Y over the following ActorMove ticks.
            Actor.Animation = 0
            Actor.StackExist(0) = False
            Actor.Stance = 0
            If Actor.StackActionType(0) = clsPlayer.PlayerActionType.Move Then
                Actor.ActionState = clsPlayer.PlayerActionState.Moving
            ElseIf Actor.StackActionType(0) = clsPlayer.PlayerActionType.Attack Then
                Actor.ActionState = clsPlayer.PlayerActionState.Attacking
                If Actor.StackUseSound(0) = True Then
                    ActorAttackSound()
                End If
            ElseIf Actor.StackActionType(0) = clsPlayer.PlayerActionType.Stun Then
                Actor.ActionState = clsPlayer.PlayerActionState.Stunned
                If Actor.StackUseSound(0) = True Then
                    ActorStunSound()
                End If
            ElseIf Actor.StackActionType(0) = clsPlayer.PlayerActionType.Die Then
                Actor.ActionState = clsPlayer.PlayerActionState.Dying
                ' IsDead stays True after the dying animation, so once ActorDie returns the state
                ' to Standing the draw code picks the dead-standing frame.
                Actor.IsDead = True
                If Actor.StackUseSound(0) = True Then
                    ActorDieSound()
                End If
            ElseIf Actor.StackActionType(0) = clsPlayer.PlayerActionType.Cast Then
                Actor.ActionState = clsPlayer.PlayerActionState.Casting
            End If
            If Actor.StackActionType(0) = clsPlayer.PlayerActionType.Move Then
                AddTilePlayerCollsion(Actor.X, Actor.Y)
            End If
            ' Shift slots 1 to 15 down by one and free slot 15, so the next action sits in slot 0.
            ' This must run after the state switch above, which still reads slot 0. StackItems is
            ' then lowered so it keeps pointing at the first free slot.
            For i As Short = 0 To 14
                Actor.StackCordX(i) = Actor.StackCordX(i + 1)
                Actor.StackCordY(i) = Actor.StackCordY(i + 1)
                Actor.StackDirection(i) = Actor.StackDirection(i + 1)
                Actor.StackMoveType(i) = Actor.StackMoveType(i + 1)
                Actor.StackExist(i) = Actor.StackExist(i + 1)
                Actor.StackActionType(i) = Actor.StackActionType(i + 1)
                Actor.StackUseSound(i) = Actor.StackUseSound(i + 1)
            Next i
            Actor.StackExist(15) = False
            Actor.StackItems = Actor.StackItems - 1
        End If
    End Sub
    ''' <summary>
    ''' Applies slot 0 to Player(Index) the same way ActorUseStack does for the actor, except the
    ''' previous direction is not saved. The queue shift at the end mirrors the actor's.
    ''' </summary>
    Public Sub PlayerUseStack(ByVal Index As Integer)
        If Player(Index).StackExist(0) = True Then
            Player(Index).LastX = Player(Index).X
            Player(Index).LastY = Player(Index).Y
            If Player(Index).StackActionType(0) = PlayerActionType.Move Then
                RemoveTilePlayerCollsion(Player(Index).X, Player(Index).Y)
            End If
            Player(Index).Dir = Player(Index).StackDirection(0)
            Player(Index).MoveType = Player(Index).StackMoveType(0)
            Player(Index).X = Player(Index).StackCordX(0)
            Player(Index).Y = Player(Index).StackCordY(0)
            Player(Index).Animation = 0
            Player(Index).StackExist(0) = False
            Player(Index).Stance = 0
            If Player(Index).StackActionType(0) = PlayerActionType.Move Then
                Player(Index).ActionState = clsPlayer.PlayerActionState.Moving
            ElseIf Player(Index).StackActionType(0) = PlayerActionType.Attack Then
                Player(Index).ActionState = clsPlayer.PlayerActionState.Attacking
                If Player(Index).StackUseSound(0) = True Then
                    PlayerAttackSound(Index)
                End If
            ElseIf Player(Index).StackActionType(0) = PlayerActionType.Stun Then
                Player(Index).ActionState = clsPlayer.PlayerActionState.Stunned
                If Player(Index).StackUseSound(0) = True Then
                    PlayerStunSound(Index)
                End If
            ElseIf Player(Index).StackActionType(0) = PlayerActionType.Die Then
                Player(Index).ActionState = clsPlayer.PlayerActionState.Dying
                Player(Index).IsDead = True
                If Player(Index).StackUseSound(0) = True Then
                    PlayerDieSound(Index)
                End If
            ElseIf Player(Index).StackActionType(0) = PlayerActionType.Cast Then
                Player(Index).ActionState = clsPlayer.PlayerActionState.Casting
            End If
            If Player(Index).StackActionType(0) = PlayerActionType.Move Then
                AddTilePlayerCollsion(Player(Index).X, Player(Index).Y)
            End If
            For i As Short = 0 To 14
                Player(Index).StackCordX(i) = Player(Index).StackCordX(i + 1)
                Player(Index).StackCordY(i) = Player(Index).StackCordY(i + 1)
                Player(Index).StackDirection(i) = Player(Index).StackDirection(i + 1)
                Player(Index).StackMoveType(i) = Player(Index).StackMoveType(i + 1)
                Player(Index).StackExist(i) = Player(Index).StackExist(i + 1)
                Player(Index).StackActionType(i) = Player(Index).StackActionType(i + 1)
                Player(Index).StackUseSound(i) = Player(Index).StackUseSound(i + 1)
            Next i
            Player(Index).StackExist(15) = False
            Player(Index).StackItems = Player(Index).StackItems - 1
        End If
    End Sub
    ''' <summary>
    ''' Idle tick: Animation loops over 0 to 3. The magic shield counter advances only while the
    ''' effect is on and resets on reaching 3, so between calls it reads 0, 1 or 2 (2 → 3 → 0).
    ''' </summary>
    Public Sub PlayerStand(ByVal Index As Integer)
        Player(Index).Animation = Player(Index).Animation + 1
        If Player(Index).MagicShieldEffect = True Then
            Player(Index).MagicShieldEffectAnimation = Player(Index).MagicShieldEffectAnimation + 1
        End If
        If Player(Index).Animation >= 4 Then
            Player(Index).Animation = 0
        End If
        If Player(Index).MagicShieldEffect = True And Player(Index).MagicShieldEffectAnimation = 3 Then
            Player(Index).MagicShieldEffectAnimation = 0
        End If
    End Sub
    ''' <summary>
    ''' Plays four dying frames (0 to 3), then returns to Standing with IsDead still True, so
    ''' DrawPlayer switches to the single dead-standing frame for the current direction.
    ''' </summary>
    Public Sub PlayerDie(ByVal Index As Integer)
        Player(Index).Animation = Player(Index).Animation + 1
        If Player(Index).Animation >= 4 Then
            Player(Index).ActionState = clsPlayer.PlayerActionState.Standing
            Player(Index).Animation = 0
        End If
    End Sub

    ''' <summary>
    ''' A stun lasts three ticks for other players. Unlike ActorStun, this handler does not chain a
    ''' queued stun.
    ''' </summary>
    Public Sub PlayerStun(ByVal Index As Integer)
        Player(Index).Animation = Player(Index).Animation + 1
        If Player(Index).Animation >= 3 Then
            Player(Index).Animation = 0
            Player(Index).ActionState = clsPlayer.PlayerActionState.Standing
        End If
    End Sub

    ''' <summary>
    ''' After six casting frames the player stands with Stance 1, which selects the offset-192
    ''' frames in DrawPlayer. StanceTick is stamped in Date ticks of 100 ns.
    ''' </summary>
    Public Sub PlayerCast(ByVal Index As Integer)
        Player(Index).Animation = Player(Index).Animation + 1
        If Player(Index).Animation >= 6 Then
            Player(Index).Animation = 0
            Player(Index).ActionState = clsPlayer.PlayerActionState.Standing
            Player(Index).Stance = 1
            Player(Index).StanceTick = Date.Now.Ticks
        End If
    End Sub
    ''' <summary>
    ''' Same idle loop as PlayerStand, applied to the actor.
    ''' </summary>
    Public Sub ActorStand()
        Actor.Animation = Actor.Animation + 1
        If Actor.MagicShieldEffect = True Then
            Actor.MagicShieldEffectAnimation = Actor.MagicShieldEffectAnimation + 1
        End If
        If Actor.Animation >= 4 Then
            Actor.Animation = 0
        End If
        If Actor.MagicShieldEffect = True And Actor.MagicShieldEffectAnimation = 3 Then
            Actor.MagicShieldEffectAnimation = 0
        End If
    End Sub
    ''' <summary>
    ''' Runs six attack frames; the chaining and Stance steps happen only on the tick that finishes
    ''' the cycle.
    ''' </summary>
    Public Sub ActorAttack()
        Actor.Animation = Actor.Animation + 1
        If Actor.Animation >= 6 Then
            ' Holding the mouse with Shift down sends another attack once AttackTick is older than
            ' AttackSpeed milliseconds. AttackSpeed * 10000 counts 100 ns ticks, so 800 gives
            ' 8,000,000 ticks, or 0.8 s.
            If MouseButtonDown = True And (Actor.AttackTick + (AttackSpeed * 10000) < Date.Now.Ticks) And ShiftDown = True Then
                modOutgoing.Packets.SendAttack(TempPlayerDirection)
                Actor.AttackTick = Date.Now.Ticks
            End If
            ' A queued attack starts at once through ActorUseStack. Any other queued action is
            ' left in slot 0 and the actor stands.
            If Actor.StackActionType(0) = clsPlayer.PlayerActionType.Attack Then
                ActorUseStack()
            Else
                Actor.ActionState = clsPlayer.PlayerActionState.Standing
                Actor.Animation = 0
            End If
            ' These run after both branches, so even a chained attack ends with Stance 1 after
            ' ActorUseStack had cleared it. Stance only changes the frame while the state is
            ' Standing.
            Actor.Animation = 0
            Actor.Stance = 1
            Actor.StanceTick = Date.Now.Ticks
        End If
    End Sub
    Public Sub ActorDie()
        Actor.Animation = Actor.Animation + 1
        If Actor.Animation >= 4 Then
            Actor.ActionState = clsPlayer.PlayerActionState.Standing
            Actor.Animation = 0
        End If

    End Sub

    ''' <summary>
    ''' After three frames, MoveTick and AttackTick are stamped with the current time, so the move
    ''' and attack cooldowns count from the end of the stun. TempStun counts finished stun cycles.
    ''' </summary>
    Public Sub ActorStun()
        Actor.Animation = Actor.Animation + 1
        If Actor.Animation >= 3 Then
            TempStun = TempStun + 1
            Actor.MoveTick = Date.Now.Ticks
            Actor.AttackTick = Date.Now.Ticks
            If Actor.MoveTick > Date.Now.Ticks Then
                Beep()
            End If
            ' A further queued stun restarts the cycle through ActorUseStack. Otherwise the actor
            ' stands, and the early exit skips the reset below.
            If Actor.StackActionType(0) = clsPlayer.PlayerActionType.Stun Then
                ActorUseStack()
            Else
                Actor.ActionState = clsPlayer.PlayerActionState.Standing
                Actor.Animation = 0
                Exit Sub
            End If
            Actor.Animation = 0
        End If

    End Sub
    ''' <summary>
    ''' The actor's cast runs eight frames (0 to 7), while PlayerCast runs six; DrawActor adjusts
    ''' the offsets for frames 5 to 7. A queued cast is applied at once, otherwise the actor stands
    ''' with Stance 1.
    ''' </summary>
    Public Sub ActorCast()
        Actor.Animation = Actor.Animation + 1
        If Actor.Animation >= 8 Then
            If Actor.StackActionType(0) = clsPlayer.PlayerActionType.Cast Then
                ActorUseStack()
            Else
                Actor.ActionState = clsPlayer.PlayerActionState.Standing
                Actor.Animation = 0
                Actor.Stance = 1
                Actor.StanceTick = Date.Now.Ticks
            End If
        End If

    End Sub
    ''' <summary>
    ''' One movement tick for the actor, in three phases. From Animation 4 on, once MoveSpeed ms
    ''' have passed since StackMoveTick, held mouse input asks the server for the next step while
    ''' the current step is still finishing. At Animation 5 the position snaps to the tile and a
    ''' queued move is taken. Otherwise the position advances one step.
    ''' </summary>
    Public Sub ActorMove()
        If Actor.Animation > 3 And Actor.StackMoveTick + (MoveSpeed * 10000) < Date.Now.Ticks Then
            If MouseButtonDown = True Then
                Actor.StackMoveTick = Date.Now.Ticks
                InputDirection()
                ' The left button walks one tile (MoveType 1). Input is ignored while Shift is
                ' held, while dragging, or while a type-1 highlight is on.
                If MouseButtonType = MouseButtons.Left And ShiftDown = False And (HighlightType <> 1 Or HighlightOn = False) And DragOn = False Then
                    If CollisionDetect(1, TempPlayerDirection) = False Then
                        modOutgoing.Packets.SendMove(TempPlayerDirection, 1,
                                  CShort(InfrontX(1, TempPlayerDirection)),
                                  CShort(InfrontY(1, TempPlayerDirection)))
                    End If
                ElseIf MouseButtonType = MouseButtons.Right And ShiftDown = False And (HighlightType <> 1 Or HighlightOn = False) And DragOn = False Then
                    ' The right button tries a two-tile run first and falls back to a one-tile
                    ' walk when the run target collides.
                    If CollisionDetect(2, TempPlayerDirection) = False Then
                        modOutgoing.Packets.SendMove(TempPlayerDirection, 2,
                                  CShort(InfrontX(2, TempPlayerDirection)),
                                  CShort(InfrontY(2, TempPlayerDirection)))
                    ElseIf CollisionDetect(1, TempPlayerDirection) = False Then
                        modOutgoing.Packets.SendMove(TempPlayerDirection, 1,
                                  CShort(InfrontX(1, TempPlayerDirection)),
                                  CShort(InfrontY(1, TempPlayerDirection)))
                    End If
                End If
            End If
        End If

        ' Worked walk: ActorUseStack sets Animation to 0. Five ticks each add 0.2 × MoveType,
        ' giving 1.0 tile walking or 2.0 running. On the sixth call Animation is 5 and CordX/CordY
        ' are set to exactly X/Y.
        If Actor.Animation >= 5 Then
            Actor.CordX = Actor.X
            Actor.CordY = Actor.Y
            Actor.Animation = 0
            ' A queued non-move action stays in slot 0 and the actor stands. With an empty queue
            ' the actor also stands and the step code below is skipped.
            If Actor.StackItems <> 0 Then
                If Actor.StackActionType(0) = clsPlayer.PlayerActionType.Move Then
                    ActorUseStack()
                Else
                    Actor.ActionState = clsPlayer.PlayerActionState.Standing
                    Actor.Animation = 0
                    Exit Sub
                End If

            Else
                Actor.ActionState = clsPlayer.PlayerActionState.Standing
                Exit Sub
            End If
        End If
        ' Some branches raise Animation before computing the step and others after. Frames 0 to 5
        ' all return the same amount, so every direction, diagonals included, covers the same
        ' distance per tick on each axis.
        If Actor.ActionState = clsPlayer.PlayerActionState.Moving Then

            If Actor.Dir = allDirection.Up Then
                Actor.CordY = Actor.CordY - ActorMoveAmount()
                Actor.Animation = Actor.Animation + 1
                ActorMoveSound()
            ElseIf Actor.Dir = allDirection.UpRight Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordY = Actor.CordY - ActorMoveAmount()
                Actor.CordX = Actor.CordX + ActorMoveAmount()
                ActorMoveSound()
            ElseIf Actor.Dir = allDirection.Right Then
                Actor.CordX = Actor.CordX + ActorMoveAmount()
                Actor.Animation = Actor.Animation + 1
                ActorMoveSound()
            ElseIf Actor.Dir = allDirection.DownRight Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX + ActorMoveAmount()
                Actor.CordY = Actor.CordY + ActorMoveAmount()
                ActorMoveSound()
            ElseIf Actor.Dir = allDirection.Down Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordY = Actor.CordY + ActorMoveAmount()
                ActorMoveSound()
            ElseIf Actor.Dir = allDirection.DownLeft Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX - ActorMoveAmount()
                Actor.CordY = Actor.CordY + ActorMoveAmount()
                ActorMoveSound()
            ElseIf Actor.Dir = allDirection.Left Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX - ActorMoveAmount()
                ActorMoveSound()
            ElseIf Actor.Dir = allDirection.UpLeft Then
                Actor.Animation = Actor.Animation + 1
                Actor.CordX = Actor.CordX - ActorMoveAmount()
                Actor.CordY = Actor.CordY - ActorMoveAmount()
                ActorMoveSound()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Other players run six attack frames, then chain a queued attack or stand. As in ActorAttack,
    ''' Stance 1 and StanceTick are set in both cases; no input or packets are involved.
    ''' </summary>
    Public Sub PlayerAttack(ByVal Index As Integer)
        Player(Index).Animation = Player(Index).Animation + 1
        If Player(Index).Animation >= 6 Then
            If Player(Index).StackActionType(0) = PlayerActionType.Attack Then
                PlayerUseStack(Index)

            Else
                Player(Index).ActionState = clsPlayer.PlayerActionState.Standing
                Player(Index).Animation = 0
            End If
            Player(Index).Animation = 0
            Player(Index).Stance = 1
            Player(Index).StanceTick = Date.Now.Ticks
        End If
    End Sub

    ''' <summary>
    ''' Same step-and-snap cycle as ActorMove without input handling, so another player's positions
    ''' come only from queued server moves.
    ''' </summary>
    Public Sub PlayerMove(ByVal Index As Integer)
        If Player(Index).Animation >= 5 Then
            Player(Index).CordX = Player(Index).X
            Player(Index).CordY = Player(Index).Y
            Player(Index).Animation = 0
            If Player(Index).StackItems <> 0 Then
                If Player(Index).StackActionType(0) = PlayerActionType.Move Then
                    PlayerUseStack(Index)
                Else
                    Player(Index).ActionState = clsPlayer.PlayerActionState.Standing
                    Player(Index).Animation = 0
                    Exit Sub
                End If
            Else
                Player(Index).Animation = 0
                Player(Index).ActionState = clsPlayer.PlayerActionState.Standing
                Exit Sub
            End If

        End If
        If Player(Index).ActionState = clsPlayer.PlayerActionState.Moving Then


            If Player(Index).Dir = allDirection.Up Then
                Player(Index).CordY = Player(Index).CordY - PlayerMoveAmount(Index)
                Player(Index).Animation = Player(Index).Animation + 1
                PlayerMoveSound(Index)
            ElseIf Player(Index).Dir = allDirection.UpRight Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordY = Player(Index).CordY - PlayerMoveAmount(Index)
                Player(Index).CordX = Player(Index).CordX + PlayerMoveAmount(Index)
                PlayerMoveSound(Index)
            ElseIf Player(Index).Dir = allDirection.Right Then
                Player(Index).CordX = Player(Index).CordX + PlayerMoveAmount(Index)
                Player(Index).Animation = Player(Index).Animation + 1
                PlayerMoveSound(Index)
            ElseIf Player(Index).Dir = allDirection.DownRight Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX + PlayerMoveAmount(Index)
                Player(Index).CordY = Player(Index).CordY + PlayerMoveAmount(Index)
                PlayerMoveSound(Index)
            ElseIf Player(Index).Dir = allDirection.Down Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordY = Player(Index).CordY + PlayerMoveAmount(Index)
                PlayerMoveSound(Index)
            ElseIf Player(Index).Dir = allDirection.DownLeft Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX - PlayerMoveAmount(Index)
                Player(Index).CordY = Player(Index).CordY + PlayerMoveAmount(Index)
                PlayerMoveSound(Index)
            ElseIf Player(Index).Dir = allDirection.Left Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX - PlayerMoveAmount(Index)
                PlayerMoveSound(Index)
            ElseIf Player(Index).Dir = allDirection.UpLeft Then
                Player(Index).Animation = Player(Index).Animation + 1
                Player(Index).CordX = Player(Index).CordX - PlayerMoveAmount(Index)
                Player(Index).CordY = Player(Index).CordY - PlayerMoveAmount(Index)
                PlayerMoveSound(Index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the per-tick step 0.2 × MoveType for Animation 0 to 5, which is 0.2 walking and 0.4
    ''' running; other frame values leave the result unassigned. Each call also runs
    ''' CheckMouseOverPlayer with the cursor, so a diagonal step runs that check twice per tick.
    ''' </summary>
    Public Function ActorMoveAmount()
        Dim Value As Double
        Value = 0.2
        If Actor.Animation = 0 Then
            ActorMoveAmount = Value * Actor.MoveType
        ElseIf Actor.Animation = 1 Then
            ActorMoveAmount = Value * Actor.MoveType
        ElseIf Actor.Animation = 2 Then
            ActorMoveAmount = Value * Actor.MoveType
        ElseIf Actor.Animation = 3 Then
            ActorMoveAmount = Value * Actor.MoveType
        ElseIf Actor.Animation = 4 Then
            ActorMoveAmount = Value * Actor.MoveType
        ElseIf Actor.Animation = 5 Then
            ActorMoveAmount = Value * Actor.MoveType
        ElseIf Actor.Animation = 6 Then
        End If
        CheckMouseOverPlayer(CursorX, CursorY)
    End Function
    ''' <summary>
    ''' Same step table for Player(Index), without the mouse-over side effect.
    ''' </summary>
    Public Function PlayerMoveAmount(ByVal Index As Integer)
        Dim Value As Double
        Value = 0.2
        If Player(Index).Animation = 0 Then
            Return Value * Player(Index).MoveType
        ElseIf Player(Index).Animation = 1 Then
            Return Value * Player(Index).MoveType
        ElseIf Player(Index).Animation = 2 Then
            Return Value * Player(Index).MoveType
        ElseIf Player(Index).Animation = 3 Then
            Return Value * Player(Index).MoveType
        ElseIf Player(Index).Animation = 4 Then
            Return Value * Player(Index).MoveType
        ElseIf Player(Index).Animation = 5 Then
            Return Value * Player(Index).MoveType
        ElseIf Player(Index).Animation = 6 Then
        End If
    End Function
    ''' <summary>
    ''' Places a newly seen character in the first slot of Player(0..1000) whose Exist is False; if
    ''' every slot is in use, the call changes nothing. The slot is reset and its queue flags 0 to
    ''' 35 cleared. It is then filled from the arguments, linked to the server ID, given a light and
    ''' marked on the collision map.
    ''' </summary>
    Public Sub AddPlayer(ByVal PlayerID As Long, ByVal Name As String, ByVal NameColour As NameColours, ByVal Guild As String, ByVal CordX As Short, ByVal CordY As Short, _
        ByVal Direction As Byte, ByVal MagicShieldEffect As Boolean, ByVal Hair As Byte, ByVal Sex As Genders, ByVal HP As Integer, ByVal MP As Integer, ByVal MaxHP As Integer, ByVal MaxMP As Integer, ByVal Reved As Boolean, ByVal Light As Byte, ByVal IsDead As Boolean, ByVal Status As Integer)
        For i As Integer = 0 To 1000
            If Player(i).Exist = False Then
                Player(i).Initialize()
                For i2 As Integer = 0 To 35
                    Player(i).StackExist(i2) = False
                Next i2
                Player(i).ActionState = clsPlayer.PlayerActionState.Standing
                Player(i).PlayerID = PlayerID
                Player(i).Name = Name
                Player(i).NameColour = NameColour
                Player(i).Guild = Guild
                ' CordX/CordY and X/Y start equal, so no glide is in progress when the player
                ' first appears.
                Player(i).CordX = CordX
                Player(i).CordY = CordY
                Player(i).X = CordX
                Player(i).Y = CordY
                Player(i).Dir = Direction
                Player(i).MagicShieldEffect = MagicShieldEffect
                Player(i).Hair = Hair
                Player(i).Gender = Sex
                Player(i).HP = HP
                Player(i).MP = MP
                Player(i).MaxHP = MaxHP
                Player(i).MaxMP = MaxMP
                Player(i).Reved = Reved
                Player(i).Light = Light
                Player(i).IsDead = IsDead
                Player(i).Status = Status
                Player(i).Animation = 0
                Player(i).Exist = True
                TotalPlayer = TotalPlayer + 1
                LinkServerID(i, PlayerID, 1)
                Player(i).LightIndex = AddLight(3, 0, 0, PlayerID)

                AddChat("Played Added, " & PlayerID, ChatColours.Green, -1)

                AddTilePlayerCollsion(CordX, CordY)
                ' Stops after the first free slot, so one call adds at most one player and bumps
                ' TotalPlayer once.
                Exit For
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Frees the slot mapped from the server ID and lowers TotalPlayer. It resets state and
    ''' animation, removes the light, and clears the collision mark at the tile X/Y, which is where
    ''' AddPlayer and queued moves place it.
    ''' </summary>
    Public Sub RemovePlayer(ByVal PlayerID As Integer)
        TotalPlayer = TotalPlayer - 1

        AddChat("Played Removed, " & PlayerID, ChatColours.Green, -1)

        Player(PlayerGameIndex(PlayerID)).ActionState = 0
        Player(PlayerGameIndex(PlayerID)).Animation = 0
        RemoveLight(Player(PlayerGameIndex(PlayerID)).LightIndex)
        Player(PlayerGameIndex(PlayerID)).Exist = False
        RemoveTilePlayerCollsion(Player(PlayerGameIndex(PlayerID)).X, Player(PlayerGameIndex(PlayerID)).Y)

    End Sub
    ''' <summary>
    ''' Type 0 sets HP and any other Type sets MP. The actor is matched by server ID first; another
    ''' character is updated only if its mapped slot exists.
    ''' </summary>
    Public Sub ChangePlayerHPMP(ByVal PlayerServerID As Integer, ByVal Type As Short, ByVal Value As Integer)
        If Type = 0 Then
            If PlayerServerID = Actor.PlayerID Then
                Actor.HP = Value
            ElseIf Player(PlayerGameIndex(PlayerServerID)).Exist = True Then
                Player(PlayerGameIndex(PlayerServerID)).HP = Value
            End If
        Else
            If PlayerServerID = Actor.PlayerID Then
                Actor.MP = Value
            ElseIf Player(PlayerGameIndex(PlayerServerID)).Exist = True Then
                Player(PlayerGameIndex(PlayerServerID)).MP = Value
            End If
        End If
    End Sub
End Module
