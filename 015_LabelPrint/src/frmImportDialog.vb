''' <summary>
''' Loads the label data from an Excel sheet, a MySQL table or an Oracle table. An Excel file is
''' copied to Documents\ALP\data, where a saved label finds it again.
''' </summary>
Public Class frmImportDialog
    Inherits Form

    Friend WithEvents cboSource As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(10, 10), .Width = 120}
    Friend WithEvents txtServer As New TextBox With {.Location = New Point(140, 10), .Width = 230}
    Friend WithEvents btnBrowse As New Button With {.Text = "...", .Location = New Point(375, 9), .Width = 30}
    Friend WithEvents cboSheet As New ComboBox With {.Location = New Point(140, 40), .Width = 230}
    Friend WithEvents txtUser As New TextBox With {.Location = New Point(140, 70), .Width = 110}
    Friend WithEvents txtPassword As New TextBox With {.Location = New Point(260, 70), .Width = 110, .UseSystemPasswordChar = True}
    Friend WithEvents txtDatabase As New TextBox With {.Location = New Point(140, 100), .Width = 110}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .Location = New Point(10, 135)}
    Private dataSet As DataSet
    Private connectionString As String

    Public Sub New()
        Text = "Import data"
        ClientSize = New Size(415, 170)
        cboSource.Items.AddRange({"Excel", "MySQL", "Oracle"})
        cboSource.SelectedIndex = 0
        Controls.AddRange({cboSource, txtServer, btnBrowse, cboSheet, txtUser, txtPassword, txtDatabase, btnOk})
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim dialog As New OpenFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx"}
        If dialog.ShowDialog() = DialogResult.OK Then txtServer.Text = dialog.FileName
    End Sub

    ''' <summary>
    ''' The sheets of the chosen workbook.
    ''' </summary>
    Private Sub txtServer_Leave(sender As Object, e As EventArgs) Handles txtServer.TextChanged
        If cboSource.Text.Equals("Excel") And IO.File.Exists(txtServer.Text) Then
            cboSheet.Items.Clear()
            cboSheet.Items.AddRange(New DataSetGenerator().getSheetNames(txtServer.Text, True).Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
            If cboSheet.Items.Count > 0 Then cboSheet.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Excel reads the sheet; MySQL the table (the sheet box) of the database; Oracle the table
    ''' of the service given as service=host:port.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim generator As New DataSetGenerator
        Select Case cboSource.Text
            Case "Excel"
                Dim copy As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\data\" & IO.Path.GetFileName(txtServer.Text)
                If Not IO.File.Exists(copy) Then IO.File.Copy(txtServer.Text, copy)
                dataSet = generator.ExcelToDataset(copy, cboSheet.Text)
                connectionString = copy & "," & cboSheet.Text
            Case "MySQL"
                dataSet = generator.CreateDataSetMySQL(txtServer.Text, txtUser.Text, txtPassword.Text, txtDatabase.Text, cboSheet.Text)
                connectionString = String.Join(",", txtServer.Text, txtUser.Text, txtPassword.Text, txtDatabase.Text, cboSheet.Text)
            Case "Oracle"
                dataSet = generator.CreateDataSetOracle(txtServer.Text, txtUser.Text, txtPassword.Text, cboSheet.Text)
                connectionString = String.Join(",", txtServer.Text, txtUser.Text, txtPassword.Text, cboSheet.Text)
        End Select
        If Not IsNothing(dataSet) Then DialogResult = DialogResult.OK
    End Sub

    Public Function getDataSet() As DataSet
        Return dataSet
    End Function

    ''' <summary>
    ''' The source as a Constants.Connections number.
    ''' </summary>
    Public Function getConnectionType() As Integer
        Return cboSource.SelectedIndex + Constants.Connections.Excell
    End Function

    Public Function getConnectionString() As String
        Return connectionString
    End Function
End Class
