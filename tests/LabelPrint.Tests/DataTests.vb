Imports System.Reflection
Imports ClosedXML.Excel
Imports MySql.Data.MySqlClient

''' <summary>
''' The label's data: an Excel sheet, a MariaDB table and one through the Oracle stand-in, linked to
''' the label in the editor. The server is the MariaDB on this machine (.ci/run starts it).
''' </summary>
Public Class DataTests
    Implements IDisposable

    Private Const Server As String = "127.0.0.1"
    Private editor As frmLabelEditor
    Private ReadOnly workbook As String = Path.GetTempPath() & "labelprint-items.xlsx"

    Public Sub New()
        Using book As New XLWorkbook()
            Dim sheet = book.AddWorksheet("Items")
            sheet.Cell(1, 1).Value = "Code"
            sheet.Cell(1, 2).Value = "Colour"
            sheet.Cell(2, 1).Value = "A12"
            sheet.Cell(2, 2).Value = "red"
            sheet.Cell(3, 1).Value = "B34"
            sheet.Cell(3, 2).Value = "blue"
            book.AddWorksheet("Other")
            book.SaveAs(workbook)
        End Using
        Using connection As New MySqlConnection("Server=" & Server & ";User Id=labelprint;Password=labelprint;Database=labelprint")
            connection.Open()
            For Each command As String In {"DROP TABLE IF EXISTS items", "CREATE TABLE items (Code VARCHAR(10), Colour VARCHAR(10))", "INSERT INTO items VALUES ('C56', 'green'), ('D78', 'red')"}
                Call New MySqlCommand(command, connection).ExecuteNonQuery()
            Next
        End Using
        Run(Sub() editor = NewEditor())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub() editor.Dispose())
        IO.File.Delete(Documents & "/data/" & Path.GetFileName(workbook))
    End Sub

    Private Function Import(ByVal source As String, ByVal server As String, ByVal table As String) As List(Of String)
        Return Answering(DialogResult.OK, Sub() editor.btnImport.PerformClick(), Sub(f)
                                                                                      Dim dialog As frmImportDialog = f
                                                                                      dialog.cboSource.SelectedItem = source
                                                                                      dialog.txtServer.Text = server
                                                                                      dialog.txtUser.Text = "labelprint"
                                                                                      dialog.txtPassword.Text = "labelprint"
                                                                                      dialog.txtDatabase.Text = "labelprint"
                                                                                      dialog.cboSheet.Text = table
                                                                                      dialog.btnOk.PerformClick()
                                                                                  End Sub)
    End Function

    Private Function GridRows() As List(Of String)
        Return editor.pnlMoveDataGrid.grdData.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value) & "/" & CStr(r.Cells(1).Value)).ToList()
    End Function

    <Fact>
    Public Sub ImportsAnExcelSheetIntoTheGrid()
        Assert.Equal("Items;Other;", New DataSetGenerator().getSheetNames(workbook, True))
        Import("Excel", workbook, "Items")
        Run(Sub()
                Assert.Equal({"A12/red", "B34/blue"}, GridRows())
                Assert.True(IO.File.Exists(Documents & "/data/" & Path.GetFileName(workbook)))
            End Sub)
    End Sub

    <Fact>
    Public Sub ImportsAMariaDbTableAndOneThroughTheOracleStandIn()
        Import("MySQL", Server, "items")
        Run(Sub() Assert.Equal({"C56/green", "D78/red"}, GridRows()))
        Import("Oracle", "labelprint=" & Server & ":3306", "items")
        Run(Sub() Assert.Equal({"C56/green", "D78/red"}, GridRows()))
        Dim refused = Answering(DialogResult.OK, Sub() Assert.Null(New DataSetGenerator().CreateDataSetMySQL(Server, "labelprint", "wrong", "labelprint", "items")))
        Assert.Single(refused)
    End Sub

    <Fact>
    Public Sub LinkedTextAndPictureFollowTheSelectedRow()
        Import("Excel", workbook, "Items")
        Run(Sub()
                Answering(DialogResult.OK, Sub() editor.btnText.PerformClick())
                GetType(frmLabelEditor).GetMethod("pnlLabel_MouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(editor, {editor.pnlLabel, New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0)})
                Answering(DialogResult.OK, Sub() editor.btnAddImage.PerformClick(), Sub(f) CType(f, frmLabelPicChooser).btnOk.PerformClick())
                Dim text As Control = editor.pnlLabel.Controls.OfType(Of TurnableLabel)().Single()
                Dim picture As PictureBox = editor.pnlLabel.Controls.OfType(Of PictureBox)().Single()
                editor.btnSelectAll.PerformClick()
                editor.tsmiQuickLinkSelector.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Code").PerformClick()
                Dim grid As DataGridView = editor.pnlMoveDataGrid.grdData
                grid.CurrentCell = grid.Rows(1).Cells(0)
                Assert.Equal("B34", text.Text)
                Assert.EndsWith("\SL\B.gif", CStr(picture.Tag).Split("|")(0))
                grid.CurrentCell = grid.Rows(0).Cells(0)
                Assert.Equal("A12", text.Text)
                Assert.EndsWith("\SL\A.gif", CStr(picture.Tag).Split("|")(0))
            End Sub)
        Answering(DialogResult.OK, Sub() editor.btnAdvancedLink.PerformClick(), Sub(f)
                                                                                     Dim dialog As frmAdvancedLinkForColors = f
                                                                                     dialog.cboColumn.SelectedItem = "Colour"
                                                                                     dialog.OK_Button.PerformClick()
                                                                                 End Sub)
        Run(Sub()
                Dim picture As PictureBox = editor.pnlLabel.Controls.OfType(Of PictureBox)().Single()
                Dim grid As DataGridView = editor.pnlMoveDataGrid.grdData
                grid.CurrentCell = grid.Rows(1).Cells(1)
                Assert.EndsWith("\SL\Blue.gif", CStr(picture.Tag).Split("|")(0))
            End Sub)
    End Sub
End Class
