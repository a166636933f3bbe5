''' <summary>
''' Asks the thickness and colour of a line.
''' </summary>
Public Class LineDialog
    Inherits Form

    Friend WithEvents cboSize As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(10, 10)}
    Friend WithEvents pnlColor As New Panel With {.BackColor = Color.Black, .BorderStyle = BorderStyle.FixedSingle, .Location = New Point(140, 10), .Size = New Size(40, 21)}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(10, 45)}
    Public lineThickness As Integer = 1
    Public lineColor As Color = Color.Black

    Public Sub New()
        Text = "Line"
        ClientSize = New Size(200, 80)
        For size As Integer = 1 To 10
            cboSize.Items.Add(size)
        Next
        cboSize.SelectedIndex = 0
        Controls.AddRange({cboSize, pnlColor, btnOk})
        AcceptButton = btnOk
    End Sub

    Private Sub pnlColor_Click(sender As Object, e As EventArgs) Handles pnlColor.Click
        Dim dialog As New ColorDialog With {.Color = pnlColor.BackColor}
        If dialog.ShowDialog() = DialogResult.OK Then pnlColor.BackColor = dialog.Color
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        lineThickness = cboSize.SelectedItem
        lineColor = pnlColor.BackColor
    End Sub
End Class
