''' <summary>
''' Plays background tracks held in the MainMusic slots. CheckMusic loads "Log-in-long2" into slot 0
''' or "sellect-loop2" into slot 1 once their MainMusicOn flag is set, using MainMusicUsed so each
''' is loaded only once. LoadMusic does nothing while MusicOn is off; otherwise it creates the track
''' from the Wav folder beside the program with playback starting immediately. When any track ends,
''' MusicEnds rewinds and replays the track at LastIndex, which is not necessarily the one that
''' ended.
''' </summary>
Module MirMusic
    Public MainMusic(5) As Microsoft.DirectX.AudioVideoPlayback.Audio
    Public MainMusicUsed(5) As Boolean
    Public MainMusicOn(5) As Boolean
    Public LastIndex As Integer

    Public Sub CheckMusic()
        Dim I As Integer

        For I = 0 To 1
            If MainMusicOn(I) = True And MainMusicUsed(I) = False And I = 0 Then
                MainMusicUsed(I) = True
                LoadMusic(0, "Log-in-long2")
            ElseIf MainMusicOn(I) = True And MainMusicUsed(I) = False And I = 1 Then
                MainMusicUsed(I) = True
                Call LoadMusic(1, "sellect-loop2")
            End If
        Next
    End Sub

    Public Sub LoadMusic(ByVal Index As Integer, ByVal Filename As String)
        If MusicOn = False Then Exit Sub
        MainMusic(Index) = New Microsoft.DirectX.AudioVideoPlayback.Audio(My.Application.Info.DirectoryPath & "\Wav\" & Filename & ".wav", True)
        AddHandler MainMusic(Index).Ending, AddressOf MusicEnds
    End Sub

    Public Sub MusicEnds(ByVal sender As Object, ByVal e As System.EventArgs)
        MainMusic(LastIndex).CurrentPosition = 0
        MainMusic(LastIndex).Stop()
        MainMusic(LastIndex).Play()
    End Sub


    Public Sub StopMusic(ByVal Index As Integer)
        If MusicOn = False Then Exit Sub

        If MainMusic(Index) IsNot Nothing Then MainMusic(Index).Stop()
    End Sub
End Module
