''' <summary>
''' Picks the category and type of a new label from labelProperties.xml and the custom pages; the
''' strip labels need more than the standard edition.
''' </summary>
Public Class frmLabelChooserDialog
    Inherits Form

    Friend WithEvents cboCategory As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(10, 10), .Width = 180}
    Friend WithEvents cboLabel As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(200, 10), .Width = 180}
    Friend WithEvents chkDefaultCharacters As New CheckBox With {.Text = "Default characters", .Location = New Point(10, 40), .Width = 200}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(10, 70)}
    Private util As New Utilities
    Private pages As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\pages"

    Public Sub New(ByVal version As String)
        Text = "New label"
        ClientSize = New Size(390, 105)
        For Each category As Xml.XmlElement In util.getXmlElements(Application.StartupPath & "\Resources\labelProperties.xml", "//labels")
            If Not (category.GetAttribute("name").Equals("Aries Strip Labels") And version.Equals("256160813")) Then cboCategory.Items.Add(category.GetAttribute("name"))
        Next
        If IO.Directory.GetFiles(pages, "*.xml").Length > 0 Then cboCategory.Items.Add("Custom Pages")
        Controls.AddRange({cboCategory, cboLabel, chkDefaultCharacters, btnOk})
        cboCategory.SelectedIndex = 0
        AcceptButton = btnOk
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCategory.SelectedIndexChanged
        cboLabel.Items.Clear()
        If cboCategory.Text.Equals("Custom Pages") Then
            For Each page As String In IO.Directory.GetFiles(pages, "*.xml")
                cboLabel.Items.Add(IO.Path.GetFileNameWithoutExtension(page))
            Next
        Else
            For Each label As Xml.XmlElement In util.getXmlElements(Application.StartupPath & "\Resources\labelProperties.xml", "//labels/category[@name='" & cboCategory.Text & "']")
                cboLabel.Items.Add(label.GetAttribute("name"))
            Next
        End If
        cboLabel.SelectedIndex = 0
    End Sub

    Public Function getDefaulCharactersOption() As Boolean
        Return chkDefaultCharacters.Checked
    End Function

    Public Function getLabelCategory() As String
        Return cboCategory.Text
    End Function

    Public Function getLabelSort() As String
        Return cboLabel.Text
    End Function
End Class
