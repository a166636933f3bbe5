Imports BarcodeLib

''' <summary>
''' Makes a barcode of a chosen type, or a QR code, from a text.
''' </summary>
Public Class frmBarcodeGenerator
    Inherits Form

    Friend WithEvents cboType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(10, 10), .Width = 150}
    Friend WithEvents txtContent As New TextBox With {.Location = New Point(170, 10), .Width = 200}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .Location = New Point(10, 45)}
    Private util As New Utilities
    Private image As Bitmap
    Private barcodeTag As String

    Public Sub New()
        Text = "Barcode"
        ClientSize = New Size(380, 80)
        cboType.Items.AddRange([Enum].GetNames(GetType(TYPE)).Skip(1).ToArray())
        cboType.Items.Add("QR")
        cboType.SelectedItem = "CODE128"
        Controls.AddRange({cboType, txtContent, btnOk})
        AcceptButton = btnOk
    End Sub

    ''' <summary>
    ''' A text that the type cannot hold is refused and the dialog stays open.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            If cboType.Text.Equals("QR") Then
                barcodeTag = "4,M,1|0|QR|" & txtContent.Text
                image = util.makeQR(txtContent.Text, "4", "M", "1", "0")
            Else
                barcodeTag = CInt([Enum].Parse(GetType(TYPE), cboType.Text)) & "|0|barcode|" & txtContent.Text
                image = util.makeBarcode(txtContent.Text, [Enum].Parse(GetType(TYPE), cboType.Text), "0")
            End If
            DialogResult = DialogResult.OK
        Catch ex As Exception
            frmMessagebox.showMessagebox(ex.Message, "Barcode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Function getImage() As Bitmap
        Return image
    End Function

    Public Function getTag() As String
        Return barcodeTag
    End Function
End Class
