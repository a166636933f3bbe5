''' <summary>
''' The settings of Settings.xml that the program reads: language, threaded preview and the label
''' that New starts without asking.
''' </summary>
Public Class frmSettings
    Inherits Form

    Friend WithEvents txtLanguage As New TextBox With {.Location = New Point(10, 10), .Width = 40}
    Friend WithEvents chkThreading As New CheckBox With {.Text = "Threading", .Location = New Point(60, 10)}
    Friend WithEvents chkDefault As New CheckBox With {.Text = "Default label", .Location = New Point(10, 40)}
    Friend WithEvents txtCategory As New TextBox With {.Location = New Point(120, 40), .Width = 120}
    Friend WithEvents txtLabel As New TextBox With {.Location = New Point(250, 40), .Width = 120}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .Location = New Point(10, 75)}
    Private util As New Utilities
    Private path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\settings\Settings.xml"

    Public Sub New()
        Text = "Settings"
        ClientSize = New Size(380, 110)
        txtLanguage.Text = util.readXmlValue(path, "//settings/language")
        chkThreading.Checked = CBool(util.readXmlValue(path, "//settings/threading"))
        chkDefault.Checked = CBool(util.readXmlValue(path, "//settings/defaultLabel/default"))
        txtCategory.Text = util.readXmlValue(path, "//settings/defaultCategory")
        txtLabel.Text = util.readXmlValue(path, "//settings/defaultLabel/name")
        Controls.AddRange({txtLanguage, chkThreading, chkDefault, txtCategory, txtLabel, btnOk})
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        util.EditXml(txtLanguage.Text, "language")
        util.EditXml(chkThreading.Checked, "threading")
        util.EditXml(chkDefault.Checked, "default")
        util.EditXml(txtCategory.Text, "defaultCategory")
        util.EditXml(txtLabel.Text, "name")
        Close()
    End Sub
End Class
