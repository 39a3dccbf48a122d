' Stand-in for Managed DirectX (Microsoft.DirectX), which can't be had here: a renderer is not
' rebuilt. These types keep what the client sets and reads back, and draw nothing.
Namespace Microsoft.DirectX

    Public Structure Vector2
        Public X As Single
        Public Y As Single

        Public Sub New(ByVal X As Single, ByVal Y As Single)
            Me.X = X
            Me.Y = Y
        End Sub
    End Structure

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
            Me.X = X
            Me.Y = Y
            Me.Z = Z
        End Sub
    End Structure

    Public Structure Matrix
        Public Left, Right, Bottom, Top, ZNear, ZFar As Single

        Public Shared Function OrthoOffCenterLH(ByVal Left As Single, ByVal Right As Single, ByVal Bottom As Single, ByVal Top As Single, ByVal ZNear As Single, ByVal ZFar As Single) As Matrix
            Return New Matrix With {.Left = Left, .Right = Right, .Bottom = Bottom, .Top = Top, .ZNear = ZNear, .ZFar = ZFar}
        End Function
    End Structure

End Namespace
