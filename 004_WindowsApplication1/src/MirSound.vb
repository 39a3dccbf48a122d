' Plays wave files through DirectSound from a pool of 51 secondary buffers. InitalizeSound must
' run first, because it creates the device bound to the form's window. The move-sound routines
' choose a file from the mover's MoveType and Animation frame and pass its path to PlaySound.
' PlaySound loads that file into the first empty slot and starts it.
Imports Microsoft.DirectX.DirectSound
Imports System.IO
Module MirSound
    Public DS As Device

    ''' <summary>
    ''' Slots 0 to 50. A slot stays filled after playback ends and is only emptied when the whole
    ''' pool is full.
    ''' </summary>
    Public SoundBuffer(50) As SecondaryBuffer
    Public Sub InitalizeSound(ByVal TargetForm As Form)
        DS = New Device
        DS.SetCooperativeLevel(TargetForm.Handle, CooperativeLevel.Priority)
    End Sub

    Public Sub ActorMoveSound()
        ' MoveType 1 uses 21/22 and any other type uses 23/24. Sound starts only on frames 2 and
        ' 4, so other frames stay silent.
        If Actor.MoveType = 1 Then
            If Actor.Animation = 2 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\21.wav")
            ElseIf Actor.Animation = 4 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\22.wav")
            End If
        Else
            If Actor.Animation = 2 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\23.wav")

            ElseIf Actor.Animation = 4 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\24.wav")
            End If
        End If
    End Sub

    Public Sub PlayerMoveSound(ByVal Index)
        If Player(Index).MoveType = 1 Then
            If Player(Index).Animation = 2 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\21.wav")
            ElseIf Player(Index).Animation = 4 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\22.wav")
            End If
        Else
            If Player(Index).Animation = 2 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\23.wav")

            ElseIf Player(Index).Animation = 4 Then
                PlaySound(My.Application.Info.DirectoryPath & "\Wav\24.wav")
            End If
        End If
    End Sub
    Public Sub PlaySound(ByVal Path As String)

        Dim I, X As Integer
        Do
            ' This check sits inside the loop, so muted sound returns before any file is opened.
            If SoundOn = False Then Exit Sub
            For I = 0 To 50
                If SoundBuffer(I) Is Nothing Then
                    Using FS As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.Read)
                        SoundBuffer(I) = New SecondaryBuffer(FS, DS)
                    End Using
                    SoundBuffer(I).Play(0, BufferPlayFlags.Default)
                    Exit Sub
                End If
            Next I

            ' This is reached only when all 51 slots are taken. Slot 50 is still set after the
            ' first clear, so both halves are emptied and the next pass fills slot 0.
            If SoundBuffer(50) Is Nothing = False Then
                For X = 0 To 25
                    If SoundBuffer(X) IsNot Nothing Then SoundBuffer(X).Dispose()
                    SoundBuffer(X) = Nothing
                Next X
            End If

            If SoundBuffer(50) Is Nothing = False Then
                For X = 25 To 50
                    If SoundBuffer(X) IsNot Nothing Then SoundBuffer(X).Dispose()
                    SoundBuffer(X) = Nothing
                Next X
            End If
        Loop
    End Sub
End Module
