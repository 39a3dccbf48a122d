' Plays game sound effects through DirectSound using a two-stage queue. Event helpers build a wav
' file name from mob, actor or player state and pass it to PlaySound, which stores the name in a
' fixed slot array. CheckSound, called repeatedly, takes at most one waiting slot per tenth of a
' second and hands it to OpenSound, which loads and starts it in a pool of secondary buffers. Both
' queue stages use the SoundPlayBusy flag as a simple lock. InitalizeSound must run before any
' sound is opened, because every buffer is built on its device.
Imports Microsoft.DirectX.DirectSound


Module MirSound

    ''' <summary>
    ''' Parallel to StackSoundPath: a true entry means the path at the same index is waiting to
    ''' play.
    ''' </summary>
    Public StackSoundExist(20) As Boolean

    Public StackSoundPath(20) As String

    Public DS As Microsoft.DirectX.DirectSound.Device
    ''' <summary>
    ''' Pool of 51 buffers, where an empty entry is free; once none are free, OpenSound releases
    ''' them all.
    ''' </summary>
    Public SoundBuffer(50) As Microsoft.DirectX.DirectSound.SecondaryBuffer

    ' directSoundシステムを初期化します
    Public Sub InitalizeSound(ByVal TargetForm As System.Windows.Forms.Form)
        DS = New Microsoft.DirectX.DirectSound.Device()

        ' Priority level ties the device to the form's window handle.
        DS.SetCooperativeLevel(TargetForm.Handle, CooperativeLevel.Priority)
    End Sub

    ' モブ音
    Public Sub MobSound(ByVal Types As Integer, ByVal MobGameIndex As Integer)
        ' File, Look and a trailing zero are joined as text, and adding 100 turns the result into
        ' a number: File 2, Look 3 and Types 1 give "230" + 100 = 330, so the name is "330-1.wav".
        PlaySound((CStr(CInt(Variables.Mob(MobGameIndex).File) & CInt(Variables.Mob(MobGameIndex).Look) & 0) + 100) & "-" & Types & ".wav")
    End Sub

    ' アクターの攻撃の SFX
    Public Sub ActorAttackSound()
    End Sub

    ' プレイヤーの攻撃の SFX
    Public Sub PlayerAttackSound(ByVal Index As Integer)

    End Sub

    ' アクターがスタンした
    Public Sub ActorStunSound()

        ' male
        If Variables.Actor.Gender = clsPlayer.Genders.Male Then
            ' A gender that matches neither value plays nothing.
            PlaySound("138.wav")
            ' female
        ElseIf Variables.Actor.Gender = clsPlayer.Genders.Female Then
            PlaySound("139.wav")
        End If

    End Sub

    ' アクターがdied
    Public Sub ActorDieSound()

        ' male
        If Variables.Actor.Gender = clsPlayer.Genders.Male Then
            PlaySound("144.wav")
            ' female
        ElseIf Variables.Actor.Gender = clsPlayer.Genders.Female Then
            PlaySound("145.wav")
        End If

    End Sub

    ' プレイヤーがスタンした
    Public Sub PlayerStunSound(ByVal Index As Integer)

        ' male
        If Variables.Player(Index).Gender = Variables.PlayerType.Genders.Male Then
            PlaySound("138.wav")
            ' female
        ElseIf Variables.Player(Index).Gender = Variables.PlayerType.Genders.Female Then
            PlaySound("139.wav")
        End If

    End Sub

    ' プレイヤーがdied
    Public Sub PlayerDieSound(ByVal Index As Integer)

        ' male
        If Variables.Player(Index).Gender = Variables.PlayerType.Genders.Male Then
            PlaySound("144.wav")
            ' female
        ElseIf Variables.Player(Index).Gender = Variables.PlayerType.Genders.Female Then
            PlaySound("145.wav")
        End If

    End Sub

    ' アクターの動きのSFX
    Public Sub ActorMoveSound()

        ' 各タイプの動き
        If Variables.Actor.MoveType = 1 Then
            ' MoveType 1 uses files 21 and 22, and any other type uses 23 and 24; only animation
            ' frames 2 and 4 make a sound.
            If Variables.Actor.Animation = 2 Then
                PlaySound("21.wav")
            ElseIf Variables.Actor.Animation = 4 Then
                PlaySound("22.wav")
            End If
        Else
            ' 各タイプの動き
            If Variables.Actor.Animation = 2 Then
                PlaySound("23.wav")
            ElseIf Variables.Actor.Animation = 4 Then
                PlaySound("24.wav")
            End If
        End If

    End Sub

    ' プレイヤーの動きのSFX
    Public Sub PlayerMoveSound(ByVal Index)

        ' 各タイプの動き
        If Variables.Player(Index).MoveType = 1 Then
            If Variables.Player(Index).Animation = 2 Then
                PlaySound("21.wav")
            ElseIf Variables.Player(Index).Animation = 4 Then
                PlaySound("22.wav")
            End If
        Else
            ' 各タイプの動き
            If Variables.Player(Index).Animation = 2 Then
                PlaySound("23.wav")
            ElseIf Variables.Player(Index).Animation = 4 Then
                PlaySound("24.wav")
            End If
        End If

    End Sub

    'Soundの管理をスタックからバッファーにシンクロします 
    Public Sub CheckSound()

        ' Ticks count 100 ns units, so 1,000,000 ticks requires at least 0.1 s since the last
        ' sound; while the flag is held or the gap is shorter, the call does nothing.
        If Variables.SoundPlayBusy = False And Variables.SoundPlayTick + 1000000L < DateTime.Now.Ticks Then
            Variables.SoundPlayBusy = True

            ' The scan starts at slot 0, so the lowest-numbered waiting sound goes first, and each
            ' call handles only one sound.
            For i As Short = 0 To 20
                If StackSoundExist(i) Then
                    Try
                        OpenSound(StackSoundPath(i))
                    Finally
                        ' Because this is in Finally, a failing file still frees its slot,
                        ' restarts the timer and drops the flag; the exception still reaches the
                        ' caller.
                        StackSoundExist(i) = False
                        Variables.SoundPlayTick = DateTime.Now.Ticks
                        Variables.SoundPlayBusy = False
                    End Try
                    Return

                End If
            Next
            Variables.SoundPlayBusy = False
        Else

        End If
    End Sub

    'スタックにSoundを貯めます
    Public Sub PlaySound(ByVal Path As String)

        ' Spins until the busy flag clears; if Running is false, the loop is skipped and the sound
        ' is never queued.
        Do While Variables.Running = True
            If Variables.SoundPlayBusy = False Then
                Variables.SoundPlayBusy = True

                ' Takes the first free slot among 0 to 19; when all 20 are taken, the name is
                ' discarded.
                For i As Short = 0 To 19
                    'スタックが貯まっていない時にSoundをスタックに格納します
                    If StackSoundExist(i) = False Then
                        StackSoundExist(i) = True
                        StackSoundPath(i) = Path
                        Variables.SoundPlayBusy = False
                        Return
                    End If
                Next
                Variables.SoundPlayBusy = False
                Return

            End If
        Loop
    End Sub

    'バッファーにSoundがバッファーされていない時にバッファーに格納します
    Sub OpenSound(ByVal Path As String)
        ' When SoundOn is false, the request is dropped, and CheckSound still clears the slot.
        Dim I, ii As Integer

        'フラグで確認して、バッファーに格納します
        If Variables.SoundOn = False Then Exit Sub

        'バッファーが貯まっているかを確認します
        '貯まっていない時は使われていないメモリーに作ります
        '貯まっている時は 0-25 と 25-50 を解放します
        Do While True

            ' 開いている空きバッファーを探す
            For I = 0 To 50

                ' アイテムエラーチェック
                If SoundBuffer(I) Is Nothing Then
                    ' 新しいバッファを追加
                    Using WavStream As New System.IO.FileStream(My.Application.Info.DirectoryPath & "\Wav\" & Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                        ' Reads the file from the Wav folder beside the application; if it is
                        ' missing, the call throws here and the slot stays empty.
                        SoundBuffer(I) = New SecondaryBuffer(WavStream, DS)
                    End Using
                    ' Plays once from the start without looping.
                    SoundBuffer(I).Play(0, BufferPlayFlags.Default)
                    Exit Sub
                End If
            Next

            'すべてのバッファがいっぱいです！ -バッファーの解放
            If SoundBuffer(50) Is Nothing = False Then

                ' Free 0-25
                For ii = 0 To 25
                    ' Reached only when every slot is in use, so slot 50 is set and slots 0 to 25
                    ' are freed.
                    If SoundBuffer(ii) IsNot Nothing Then SoundBuffer(ii).Dispose()
                    SoundBuffer(ii) = Nothing
                Next

            End If

            ' Slot 50 is still set after the first block, so this block also runs and frees 25 to
            ' 50, leaving every buffer empty; the next pass then uses slot 0.
            If SoundBuffer(50) Is Nothing = False Then

                ' Free 25-50
                For ii = 25 To 50
                    If SoundBuffer(ii) IsNot Nothing Then SoundBuffer(ii).Dispose()
                    SoundBuffer(ii) = Nothing
                Next

            End If

        Loop

    End Sub

End Module
