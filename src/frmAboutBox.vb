Public Class frmAboutBox

    Private Sub frmAboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblProduct.Text = My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString
    End Sub

    Private Sub frmAboutBox_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' As with Settings, the movie form is re-enabled however the box goes away.
        My.Forms.frmMovie.Enabled = True
        My.Forms.frmMovie.Focus()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
