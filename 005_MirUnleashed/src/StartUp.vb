''' <summary>
''' Preselects windowed mode, then either ends the program or hides itself, stores the chosen index
''' as PresentMode and shows FrmDirectX.
''' </summary>
Public Class StartUp

    Private Sub StartUp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        A1.Select()
        A1.Text = "Windowed Mode"
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        End
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        PresentMode = A1.SelectedIndex
        FrmDirectX.Show()
    End Sub
End Class
