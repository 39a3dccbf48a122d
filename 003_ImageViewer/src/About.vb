''' <summary>
''' Fills the about label with a version line and a credit line when the form loads, and closes the
''' form when OK is clicked.
''' </summary>
Public Class About

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblAbout.Text = "Version 1.0" & vbCrLf & _
                        "Created by Northwind Studio"
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
