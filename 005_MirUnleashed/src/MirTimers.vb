''' <summary>
''' Drives the client's timed animation and action updates, and CheckTimers is the single entry
''' point that the caller is expected to invoke repeatedly. Each routine compares a stored last-run
''' tick against Date.Now.Ticks and does its work only once its interval has passed (10000 ticks
''' make one millisecond). The player and mob routines use ElseIf chains, so at most one action
''' phase runs per call, and earlier phases take priority. Queued actions are started from each
''' entity's stack and then advanced, through MirPlayer, MirMob and MirMagic, while the shared Total
''' counters let the 0 to 1000 slot scans stop early.
''' </summary>
Module MirTimers
    Public Sub CheckTimers()
        ' Interval is multiplied by 10000 to turn milliseconds into ticks, so an Interval of 50
        ' waits 500000 ticks. The background fade only advances on the logo screen.
        If GammaTimer.LastTick + (GammaTimer.Interval * 10000) < Date.Now.Ticks And GammaTimer.Enabled And Screen = LOGO_SCREEN Then
            GammaTimer.LastTick = Date.Now.Ticks
            GammaTimers()
        End If
        ' The blinking character-select images are only updated while the logo screen shows
        ' background 1, which matches the guard inside CharSelScreen.
        If CharSelTimer.LastTick + (CharSelTimer.Interval * 10000) < Date.Now.Ticks And CharSelTimer.Enabled And Screen = LOGO_SCREEN And Background = 1 Then
            CharSelTimer.LastTick = Date.Now.Ticks
            CharSelScreen()
        End If

        ' The four action timers run on every call whatever the screen, and each one keeps its own
        ' last-tick values.
        PlayerActionTimer()

        NPCActionTimer()

        MobActionTimer()

        MagicActionTimer()
    End Sub


    Public Sub MagicActionTimer()
        Dim I As Integer, TotalCount As Integer
        ' 500000 ticks is 50 ms, so a magic effect can step at most once per 50 ms pass.
        If MagicActionLastTick + 500000 < Date.Now.Ticks Then
            I = 0
            Do
                If Magic(I).Exist Then
                    ' TickMiss is the number of passes skipped between frames. With TickMiss = 2,
                    ' Ticks counts 0, 1, 2, and the frame advances on the third pass before Ticks
                    ' resets to 0.
                    If Magic(I).TickMiss = Magic(I).Ticks Then
                        Magic(I).Animation += CShort(1)
                        ' The effect ends once its frame offset reaches the end. For example, with
                        ' StartFrame 10 and EndFrame 14, it is removed when Animation reaches 4.
                        If Magic(I).Animation + Magic(I).StartFrame >= Magic(I).EndFrame Then
                            MirMagic.RemoveMagic(I)
                        End If
                        Magic(I).Ticks = 0
                    Else
                        Magic(I).Ticks += CShort(1)
                    End If
                    TotalCount += 1
                End If
                ' The scan stops once every live effect has been visited. If TotalMagic is 0, it
                ' stops after slot 0. If the count never matches, it runs through slot 1001.
                If TotalCount = TotalMagic Then Exit Do
                I += 1
            Loop Until I > 1000
            MagicActionLastTick = Date.Now.Ticks
        End If
    End Sub

    Public Sub CharSelScreen()
        'Char New Image Blink
        If Screen = LOGO_SCREEN And Background = 1 Then
            ' The image index runs 0 to 14, and each step takes two calls because the Interval
            ' flag toggles between them. Reaching 15 or 28 wraps to 0. An index above 15 advances
            ' on every call.
            If CharNewShow1 And CharNewStone1 = False Then
                If CharNewImage1 = 15 Or CharNewImage1 = 28 Then
                    CharNewImage1 = 0
                Else
                    If CharNewInterval1 = 1 Or CharNewImage1 > 15 Then
                        CharNewImage1 += 1
                        CharNewInterval1 = 0
                    Else : CharNewInterval1 = 1
                    End If
                End If
            End If

            ' This is the same blink logic for the second character slot, with its own Show,
            ' Stone, Image and Interval state.
            If CharNewShow2 And CharNewStone2 = False Then
                If CharNewImage2 = 15 Or CharNewImage2 = 28 Then
                    CharNewImage2 = 0
                Else
                    If CharNewInterval2 = 1 Or CharNewImage2 > 15 Then
                        CharNewImage2 += 1
                        CharNewInterval2 = 0
                    Else : CharNewInterval2 = 1
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub NPCActionTimer()
        Dim I As Integer, TotalCount As Integer
        ' 6000000 ticks is 600 ms, so each NPC cycles through animation frames 0 to 3 once every
        ' 2.4 s.
        If NPCActionLastTick + 6000000 < Date.Now.Ticks Then
            For I = 0 To 1000
                If NPC(I).Exist Then
                    NPC(I).Animation += 1
                    If NPC(I).Animation >= 4 Then NPC(I).Animation = 0
                    TotalCount += 1
                End If
                ' TotalCount only counts existing NPCs, so the scan ends as soon as all TotalNPC
                ' of them have been animated.
                If TotalCount = TotalNPC Then Exit For
            Next I
            NPCActionLastTick = Date.Now.Ticks
        End If
    End Sub

    Public Sub MobActionTimer()
        Dim I As Integer
        Dim TotalCount As Integer
        Dim J As Integer
        Dim TotalCount2 As Integer
        Dim H As Integer
        Dim TotalCount3 As Integer
        Dim G As Integer
        Dim TotalCount4 As Integer
        Dim F As Integer
        Dim TotalCount5 As Integer
        ' Only one mob phase runs per call. Stand (600 ms) is checked first, and the die, attack,
        ' stun and move phases run only on calls where every earlier phase is not yet due. Each
        ' branch resets only its own timestamp.
        If LastMobStandTick + 6000000 < Date.Now.Ticks Then
            For I = 0 To 1000
                If Mob(I).Exist And Mob(I).IsDead = False Then
                    If Mob(I).ActionState = 0 Then MirMob.MobStand(I)
                    TotalCount += 1
                End If
                ' Dead mobs are not counted here. The early exit therefore only happens when
                ' TotalCount reaches TotalMob, and otherwise the scan covers every slot.
                If TotalCount = TotalMob Then Exit For
            Next I
            LastMobStandTick = Date.Now.Ticks
        ElseIf LastMobDieTick + 1000000 < Date.Now.Ticks Then
            For J = 0 To 1000
                ' Unlike the other mob phases, this scan does not skip mobs marked dead.
                If Mob(J).Exist Then
                    ' A mob with ActionState 0 whose first queued action is Die starts it from the
                    ' stack first. The check below can then advance that die action in the same
                    ' pass.
                    If Mob(J).ActionState = 0 And Mob(J).StackItems > 0 _
                            And Mob(J).StackActionType(0) = Modenums.PlayerActionType.Die Then
                        MirMob.MobUseStack(J)
                    End If
                    If Mob(J).ActionState = Modenums.PlayerActionType.Die Then MirMob.MobDie(J)
                    TotalCount2 += 1
                End If
                If TotalCount2 = TotalMob Then Exit For
            Next J
            LastMobDieTick = Date.Now.Ticks
        ElseIf LastMobAttackTick + 1000000 < Date.Now.Ticks Then
            For G = 0 To 1000
                If Mob(G).Exist And Mob(G).IsDead = False Then
                    If Mob(G).ActionState = 0 And Mob(G).StackItems > 0 _
                            And Mob(G).StackActionType(0) = Modenums.PlayerActionType.Attack Then
                        MirMob.MobUseStack(G)
                    End If
                    If Mob(G).ActionState = Modenums.PlayerActionType.Attack Then MirMob.MobAttack(G)
                    TotalCount3 += 1
                End If
                If TotalCount3 = TotalMob Then Exit For
            Next G
            LastMobAttackTick = Date.Now.Ticks
        ElseIf LastMobStunTick + 1500000 < Date.Now.Ticks Then
            For H = 0 To 1000
                If Mob(H).Exist And Mob(H).IsDead = False Then
                    If Mob(H).ActionState = 0 And Mob(H).StackItems > 0 _
                            And Mob(H).StackActionType(0) = Modenums.PlayerActionType.Stun Then
                        MirMob.MobUseStack(H)
                    End If
                    If Mob(H).ActionState = Modenums.PlayerActionType.Stun Then MirMob.MobStun(H)
                    TotalCount4 += 1
                End If
                If TotalCount4 = TotalMob Then Exit For
            Next H
            LastMobStunTick = Date.Now.Ticks
        ElseIf LastMobMoveTick + 1400000 < Date.Now.Ticks Then
            For F = 0 To 1000
                If Mob(F).Exist And Mob(F).IsDead = False Then
                    If Mob(F).ActionState = 0 And Mob(F).StackItems > 0 _
                            And Mob(F).StackActionType(0) = Modenums.PlayerActionType.Move Then
                        MirMob.MobUseStack(F)
                    End If
                    If Mob(F).ActionState = Modenums.PlayerActionType.Move Then MirMob.MobMove(F)
                    TotalCount5 += 1
                End If
                If TotalCount5 = TotalMob Then Exit For
            Next F
            LastMobMoveTick = Date.Now.Ticks
        End If
    End Sub

    Public Sub PlayerActionTimer()
        Dim I As Integer
        Dim TotalCount As Integer
        Dim X As Integer
        Dim TotalCount2 As Integer
        Dim F As Integer
        Dim TotalCount3 As Integer
        Dim Y As Integer
        Dim TotalCount4 As Integer
        Dim E As Integer
        Dim TotalCount5 As Integer
        Dim D As Integer
        Dim TotalCount6 As Integer
        ' 5000000 ticks is 500 ms. The local Actor is handled separately from the Player array in
        ' every phase, and it is always processed before the other players.
        If LastPlayerStand + 5000000 < Date.Now.Ticks Then
            ' A stance lapses back to Normal 20000000 ticks (2 s) after StanceTick. The stand
            ' animation only plays in the Normal stance.
            If Date.Now.Ticks > Actor.StanceTick + 20000000 Then Actor.Stance = Modenums.PlayerStance.Normal
            If Actor.ActionState = Modenums.PlayerActionType.Stand And Actor.Stance = Modenums.PlayerStance.Normal Then MirPlayer.ActorStand()
            For I = 0 To 1000
                If Player(I).Exist And Player(I).IsDead = False Then
                    If Date.Now.Ticks > Player(I).StanceTick + 20000000 Then Player(I).Stance = Modenums.PlayerStance.Normal
                    If Player(I).ActionState = Modenums.PlayerActionType.Stand And Player(I).Stance = Modenums.PlayerStance.Normal Then MirPlayer.PlayerStand(I)
                    TotalCount += 1
                End If
                If TotalCount = TotalPlayer Then Exit For
            Next I
            LastPlayerStand = Date.Now.Ticks
        ElseIf LastPlayerStun + 2000000 < Date.Now.Ticks Then
            ' The queue is only consumed while the Actor stands. If the front entry is a stun,
            ' ActorUseStack starts it, and the next line then advances it in the same pass.
            If Actor.ActionState = Modenums.PlayerActionType.Stand And Actor.StackItems > 0 _
                    And Actor.StackActionType(0) = clsPlayer.PlayerActionType.Stun Then
                MirPlayer.ActorUseStack()
            End If
            If Actor.ActionState = Modenums.PlayerActionType.Stun Then MirPlayer.ActorStun()
            For X = 0 To 1000
                If Player(X).Exist And Player(X).IsDead = False Then
                    If Player(X).ActionState = Modenums.PlayerActionType.Stand And Player(X).StackItems > 0 _
                            And Player(X).StackActionType(0) = Modenums.PlayerActionType.Stun Then
                        MirPlayer.PlayerUseStack(X)
                    End If
                    If Player(X).ActionState = Modenums.PlayerActionType.Stun Then MirPlayer.PlayerStun(X)
                    TotalCount2 += 1
                End If
                ' TotalCount2 only counts living players. When TotalPlayer includes dead ones, the
                ' loop scans all slots.
                If TotalCount2 = TotalPlayer Then Exit For
            Next X
            LastPlayerStun = Date.Now.Ticks
        ElseIf LastPlayerAttack + 1000000 < Date.Now.Ticks Then
            If Actor.ActionState = Modenums.PlayerActionType.Stand And Actor.StackItems > 0 _
                    And Actor.StackActionType(0) = clsPlayer.PlayerActionType.Attack Then
                MirPlayer.ActorUseStack()
            End If
            If Actor.ActionState = Modenums.PlayerActionType.Attack Then MirPlayer.ActorAttack()
            For F = 0 To 1000
                If Player(F).Exist And Player(F).IsDead = False Then
                    If Player(F).ActionState = Modenums.PlayerActionType.Stand And Player(F).StackItems > 0 _
                            And Player(F).StackActionType(0) = Modenums.PlayerActionType.Attack Then
                        MirPlayer.PlayerUseStack(F)
                    End If
                    If Player(F).ActionState = Modenums.PlayerActionType.Attack Then MirPlayer.PlayerAttack(F)
                    TotalCount3 += 1
                End If
                If TotalCount3 = TotalPlayer Then Exit For
            Next F
            LastPlayerAttack = Date.Now.Ticks
        ElseIf LastPlayerCast + 1000000 < Date.Now.Ticks Then
            If Actor.ActionState = Modenums.PlayerActionType.Stand And Actor.StackItems > 0 _
                    And Actor.StackActionType(0) = clsPlayer.PlayerActionType.Cast Then
                MirPlayer.ActorUseStack()
            End If
            If Actor.ActionState = Modenums.PlayerActionType.Cast Then MirPlayer.ActorCast()
            For Y = 0 To 1000
                If Player(Y).Exist And Player(Y).IsDead = False Then
                    If Player(Y).ActionState = Modenums.PlayerActionType.Stand And Player(Y).StackItems > 0 _
                            And Player(Y).StackActionType(0) = Modenums.PlayerActionType.Cast Then
                        MirPlayer.PlayerUseStack(Y)
                    End If
                    If Player(Y).ActionState = Modenums.PlayerActionType.Cast Then MirPlayer.PlayerCast(Y)
                    TotalCount4 += 1
                End If
                If TotalCount4 = TotalPlayer Then Exit For
            Next Y
            LastPlayerCast = Date.Now.Ticks
        ElseIf LastPlayerDie + 2000000 < Date.Now.Ticks Then
            If Actor.ActionState = Modenums.PlayerActionType.Stand And Actor.StackItems > 0 _
                    And Actor.StackActionType(0) = clsPlayer.PlayerActionType.Die Then
                MirPlayer.ActorUseStack()
            End If
            If Actor.ActionState = Modenums.PlayerActionType.Die Then MirPlayer.ActorDie()
            For E = 0 To 1000
                If Player(E).Exist Then
                    If Player(E).ActionState = Modenums.PlayerActionType.Stand And Player(E).StackItems > 0 _
                            And Player(E).StackActionType(0) = Modenums.PlayerActionType.Die Then
                        MirPlayer.PlayerUseStack(E)
                    End If
                    If Player(E).ActionState = Modenums.PlayerActionType.Die Then MirPlayer.PlayerDie(E)
                    TotalCount5 += 1
                End If
                If TotalCount5 = TotalPlayer Then Exit For
            Next E
            LastPlayerDie = Date.Now.Ticks
        ElseIf LastPlayerMove + 1400000 < Date.Now.Ticks Then
            If Actor.ActionState = Modenums.PlayerActionType.Stand And Actor.StackItems > 0 _
                    And Actor.StackActionType(0) = clsPlayer.PlayerActionType.Move Then
                MirPlayer.ActorUseStack()
            End If
            If Actor.ActionState = Modenums.PlayerActionType.Move Then MirPlayer.ActorMove()
            For D = 0 To 1000
                If Player(D).Exist And Player(D).IsDead = False Then
                    If Player(D).ActionState = Modenums.PlayerActionType.Stand And Player(D).StackItems > 0 _
                            And Player(D).StackActionType(0) = Modenums.PlayerActionType.Move Then
                        MirPlayer.PlayerUseStack(D)
                    End If
                    If Player(D).ActionState = Modenums.PlayerActionType.Move Then MirPlayer.PlayerMove(D)
                    TotalCount6 += 1
                End If
                If TotalCount6 = TotalPlayer Then Exit For
            Next D
            LastPlayerMove = Date.Now.Ticks
        End If
    End Sub

    ''' <summary>
    ''' Advances the background cross-fade used on the logo screen, called from CheckTimers at
    ''' GammaTimer's interval.
    ''' </summary>
    Public Sub GammaTimers()
        Dim I As Integer

        If ChangeBackMode Then
            ' The blend rises by 5 per tick and is tested for exactly 255, so it takes 51 ticks
            ' from 0. This works because the value is reset to 0 whenever no change is pending.
            ChangeBackBlend += 5
            If ChangeBackBlend = 255 Then
                ' At full blend, the target background is applied and rendered, and the login
                ' fields are cleared. ChangeBackMode is turned off before StartPlay runs for
                ' background 5.
                Background = ChangeBackLink
                RenderScene()
                SelectBox = 0
                LoginInput = ""
                PasswordInput = ""
                ChangeBackMode = False
                If Background = 5 Then StartPlay()
                ' All nine account-creation inputs, slots 0 to 8, are emptied after any background
                ' change, including the one that starts play.
                For I = 0 To 8
                    AccountInput(I) = ""
                Next I
            End If
        Else
            ' While no change is pending, the blend is held at 0 so the next fade starts from the
            ' beginning.
            ChangeBackBlend = 0
        End If

    End Sub

End Module
