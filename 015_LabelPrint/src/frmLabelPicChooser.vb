''' <summary>
''' Picks a label of the image library: its folder gives the first image, and LabelSizes.xml its
''' category and type.
''' </summary>
Public Class frmLabelPicChooser
    Inherits Form

    Friend WithEvents lstLabels As New ListBox With {.Location = New Point(10, 10), .Size = New Size(200, 120)}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .Location = New Point(10, 140)}
    Public imagePath, labelCat, labelType As String
    Private util As New Utilities

    Public Sub New()
        Text = "Label image"
        ClientSize = New Size(220, 175)
        For Each category As Xml.XmlElement In util.getXmlElements(Application.StartupPath & "\Settings\LabelSizes.xml", "//LabelSizes")
            For Each type As Xml.XmlElement In category.ChildNodes
                lstLabels.Items.Add(category.Name & "/" & type.Name & "/" & type("Folder").InnerText)
            Next
        Next
        lstLabels.SelectedIndex = 0
        Controls.AddRange({lstLabels, btnOk})
        AcceptButton = btnOk
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click, lstLabels.DoubleClick
        Dim parts() As String = lstLabels.Text.Split("/")
        labelCat = parts(0)
        labelType = parts(1)
        imagePath = Application.StartupPath & "\Images\" & parts(2) & "\Index.gif|0"
        DialogResult = DialogResult.OK
    End Sub
End Class
