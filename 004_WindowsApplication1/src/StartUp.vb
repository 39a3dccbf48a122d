''' <summary>
''' Startup form: it chooses the window mode, stores the chosen index in the shared PresentMode and
''' then opens FrmDirectX, unless Button3 ends the process.
''' </summary>
Public Class StartUp
    Private Sub StartUp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.A1.Select()
        Me.A1.Text = "Windowed Mode"
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        End
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        ' SelectedIndex is -1 when no item is selected.
        PresentMode = A1.SelectedIndex
        FrmDirectX.Show()
    End Sub
End Class
