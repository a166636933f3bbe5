''' <summary>
''' Picks an image file for a logo.
''' </summary>
Public Class frmNewImageDialog
    Inherits Form

    Friend WithEvents txtPath As New TextBox With {.Location = New Point(10, 10), .Width = 280}
    Friend WithEvents btnBrowse As New Button With {.Text = "...", .Location = New Point(295, 9), .Width = 30}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(10, 45)}
    Public path As String

    Public Sub New()
        Text = "Logo"
        ClientSize = New Size(335, 80)
        Controls.AddRange({txtPath, btnBrowse, btnOk})
        AcceptButton = btnOk
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim dialog As New OpenFileDialog With {.Filter = "Images|*.png;*.jpg;*.jpeg;*.gif;*.bmp"}
        If dialog.ShowDialog() = DialogResult.OK Then txtPath.Text = dialog.FileName
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        path = txtPath.Text
    End Sub
End Class
