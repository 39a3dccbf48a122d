' Stand-in for Managed DirectX's DirectSound and AudioVideoPlayback, which can't be had here:
' sound devices are not rebuilt. Buffers and tracks keep their state and play nothing.
Namespace Microsoft.DirectX.DirectSound

    Public Enum CooperativeLevel
        Normal = 1
        Priority = 2
    End Enum

    <Flags>
    Public Enum BufferPlayFlags
        [Default] = 0
        Looping = 1
    End Enum

    Public Class Device
        Implements IDisposable

        Public Level As CooperativeLevel

        Public Sub SetCooperativeLevel(ByVal Owner As IntPtr, ByVal Level As CooperativeLevel)
            Me.Level = Level
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SecondaryBuffer
        Implements IDisposable

        Public Playing As Boolean

        ''' <summary>
        ''' Reads the whole wave from the stream, as the real buffer does.
        ''' </summary>
        Public Sub New(ByVal Source As IO.Stream, ByVal Parent As Device)
            Source.CopyTo(IO.Stream.Null)
        End Sub

        Public Sub Play(ByVal Priority As Integer, ByVal Flags As BufferPlayFlags)
            Playing = True
        End Sub

        Public Sub [Stop]()
            Playing = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace Microsoft.DirectX.AudioVideoPlayback

    Public Class Audio
        Implements IDisposable

        Public Event Ending As EventHandler
        Public CurrentPosition As Double
        Public Playing As Boolean

        Public Sub New(ByVal FileName As String, ByVal AutoRun As Boolean)
            Playing = AutoRun
        End Sub

        Public Sub Play()
            Playing = True
        End Sub

        Public Sub [Stop]()
            Playing = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
