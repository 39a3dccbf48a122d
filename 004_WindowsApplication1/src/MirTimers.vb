''' <summary>
''' Runs the game's periodic updates by comparing stored tick timestamps against the clock instead
''' of using timer callbacks, so CheckTimers must be called repeatedly to make anything advance.
''' Each branch fires only after its interval has passed since its own last-tick value, and then it
''' stores the current time as the new last tick. GammaTimer steps a background cross-fade, and
''' CharSelTimer animates two new-character slots. Separate 300, 140 and 600 ms gates drive player
''' standing, movement and NPC animation. All state is held in shared module-level globals.
''' </summary>
Module MirTimers
    Public Sub CheckTimers()
        ' Interval is in milliseconds, so it is scaled by TicksPerMillisecond (10,000). For
        ' example, 20 ms becomes 200,000 ticks. The And operator does not short-circuit, so every
        ' condition is evaluated.
        If GammaTimer.LastTick + GammaTimer.Interval * TimeSpan.TicksPerMillisecond < DateTime.Now.Ticks And GammaTimer.Enabled And Screen = 0 Then
            GammaTimer.LastTick = DateTime.Now.Ticks
            GammaTimers()
        End If
        If CharSelTimer.LastTick + CharSelTimer.Interval * TimeSpan.TicksPerMillisecond < DateTime.Now.Ticks And CharSelTimer.Enabled And Screen = 0 And Background = 1 Then
            CharSelTimer.LastTick = DateTime.Now.Ticks
            CharSelScreen()
        End If
        PlayerActionTimer()
        NPCActionTimer()
    End Sub
    Public Sub CharSelScreen()
        If Screen = 0 And Background = 1 Then
            If CharNewShow1 = True And CharNewStone1 = False Then
                ' For frames 0 to 15, the interval flag toggles so the frame advances on every
                ' second call, and reaching 15 wraps to 0. Once the frame is above 15, it advances
                ' on every call until 28 wraps it to 0.
                If CharNewImage1 = 15 Or CharNewImage1 = 28 Then
                    CharNewImage1 = 0
                ElseIf CharNewInterval1 = 1 Or CharNewImage1 > 15 Then
                    CharNewImage1 = CharNewImage1 + 1
                    CharNewInterval1 = 0
                Else
                    CharNewInterval1 = 1
                End If
            End If
            If CharNewShow2 = True And CharNewStone2 = False Then
                If CharNewImage2 = 15 Or CharNewImage2 = 28 Then
                    CharNewImage2 = 0
                ElseIf CharNewInterval2 = 1 Or CharNewImage2 > 15 Then
                    CharNewImage2 = CharNewImage2 + 1
                    CharNewInterval2 = 0
                Else
                    CharNewInterval2 = 1
                End If
            End If
        End If
    End Sub
    Public Sub NPCActionTimer()
        Dim TotalNPCCount, n As Integer
        ' 10000 * 600 ticks is 600 ms. Each existing NPC's animation cycles through 0, 1, 2 and 3.
        If Actor.ActionState = 0 And NPCActionLastTick + 10000 * 600 < DateTime.Now.Ticks Then
            n = 0
            ' The scan stops once TotalNPC existing slots have been counted, or after slot 1000.
            ' If TotalNPC is 0, it exits on the first pass.
            Do
                If NPC(n).Exist Then
                    NPC(n).Animation = NPC(n).Animation + 1
                    If NPC(n).Animation = 4 Then NPC(n).Animation = 0
                    TotalNPCCount = TotalNPCCount + 1
                End If
                If TotalNPCCount = TotalNPC Then Exit Do
                n = n + 1
            Loop Until n > 1000
            NPCActionLastTick = DateTime.Now.Ticks
        End If
    End Sub
    Public Sub PlayerActionTimer()
        Dim TotalPlayerCount, n As Integer
        ' The 300 ms stand refresh takes priority. The 140 ms movement step runs only on calls
        ' where the stand branch does not fire.
        If Actor.ActionState = 0 And LastPlayerStand + 10000 * 300 < DateTime.Now.Ticks Then
            Call ActorStand()
            n = 0
            Do
                If Player(n).Exist Then
                    If Player(n).ActionState = 0 Then Call PlayerStand(n)
                    TotalPlayerCount = TotalPlayerCount + 1
                End If
                If TotalPlayerCount = TotalPlayer Then Exit Do
                n = n + 1
            Loop Until n > 1000
            LastPlayerStand = DateTime.Now.Ticks
        ElseIf LastPlayerMove + 10000 * 140 < DateTime.Now.Ticks Then
            ' Stacked items are consumed only while the actor is idle (state 0). Movement happens
            ' only in state 1.
            If Actor.ActionState = 0 And Actor.StackItems > 0 Then Call ActorUseStack()
            If Actor.ActionState = 1 Then Call ActorMove()
            Dim CurrentPoint As Integer
            Dim MovePlayerCount As Integer
            CurrentPoint = 0
            Do
                If Player(CurrentPoint).Exist Then
                    If Player(CurrentPoint).ActionState = 0 And Player(CurrentPoint).StackItems > 0 Then Call PlayerUseStack(CurrentPoint)
                    If Player(CurrentPoint).ActionState = 1 Then Call PlayerMove(CurrentPoint)
                    MovePlayerCount = MovePlayerCount + 1
                End If
                If MovePlayerCount = TotalPlayer Then Exit Do
                CurrentPoint = CurrentPoint + 1
            Loop Until CurrentPoint > 1000
            LastPlayerMove = DateTime.Now.Ticks
        End If
    End Sub
    Public Sub GammaTimers()
        Dim n As Integer
        If ChangeBackMode = True Then
            ' Starting from 0, the blend reaches exactly 255 after 51 steps of 5, which completes
            ' the background switch.
            ChangeBackBlend = ChangeBackBlend + 5
            If ChangeBackBlend = 255 Then
                Background = ChangeBackLink
                RenderScene()
                SelectBox = 0
                LoginInput = ""
                PasswordInput = ""
                ChangeBackMode = False
                If Background = 5 Then StartPlay()
                For n = 0 To 8
                    AccountInput(n) = ""
                Next
            End If
        Else
            ' Resetting the blend while no transition is active makes the next fade start from 0.
            ChangeBackBlend = 0
        End If
    End Sub
End Module
