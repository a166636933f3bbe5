''' <summary>
''' Wizard step that loads the data source named in a label file, shows its rows in a pick list and
''' lets the user move chosen rows into a second grid. Load reads the DataLinkInfo element of the
''' label XML, builds a DataSet through DataSetGenerator according to the connection type, and
''' copies its column names into the generator table and both grids in the same order. The Add and
''' Remove buttons move whole rows between the two grids. Next copies the chosen rows into
''' dtsDataForGenerator and hands it with the label path to frmWizardSt4. Dragging the title label
''' moves the borderless form through a timer.
''' </summary>
Public Class frmWizardSt3b

    Private util As New Utilities
    ''' <summary>
    ''' oloc and ocur are the form location and cursor position at the last snapshot; each timer
    ''' tick moves the form by how far the cursor has travelled from ocur.
    ''' </summary>
    Private oloc As New Point(0, 0)
    Private ocur As New Point(Cursor.Position)
    Private labelPath As String


    ''' <summary>
    ''' Re-snapshots both positions so that each tick applies only the movement since the previous
    ''' tick.
    ''' </summary>
    Private Sub refpositions()
        'Refrshing mouse and from location
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pnlBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseDown
        'When moue is down on topbar drag form
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveTmr.Tick
        'Timer start form drag
        Me.Location = oloc - CType(ocur, Size) + CType(Cursor.Position, Size)
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseUp
        'Stop form Drag
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The label path is needed by Load and is passed on by both Previous and Next.
    ''' </summary>
    Sub New(ByVal labelpath As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.labelPath = labelpath

    End Sub

    Private Sub frmWizardSt3_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Table 0 starts empty; it gets the source column names here and the chosen rows in
        ' osNext_Click.
        dtsDataForGenerator.Tables.Add(New DataTable)

        Dim doc As New Xml.XmlDocument
        doc.Load(labelPath)

        ' Takes the first DataLinkInfo element: its first attribute must parse as an integer
        ' connection type, or Integer.Parse throws, and its first child's text is the
        ' comma-separated connection string.
        Dim oNode As Xml.XmlElement = doc.GetElementsByTagName("DataLinkInfo")(0)
        Dim conNumb As Constants.Connections = Integer.Parse(oNode.Attributes(0).Value)
        Dim constr As String
        Select Case conNumb
            Case Constants.Connections.Excell
                ' For Excel the stored text is relative to ALP\data under My Documents, so that
                ' folder is prefixed.
                constr = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\data\" & oNode.FirstChild.InnerText
            Case Else
                constr = oNode.FirstChild.InnerText
        End Select

        Dim dtsgen As New DataSetGenerator
        ' Each type expects a set number of comma fields: Excel 2, Oracle 4, MySQL 5. Fewer fields
        ' throw an index error, and any other connection value assigns nothing here.
        Select Case conNumb
            Case Constants.Connections.Excell
                dtsSelectableData = dtsgen.ExcelToDataset(constr.Split(",")(0), constr.Split(",")(1))
            Case Constants.Connections.Oracle
                dtsSelectableData = dtsgen.CreateDataSetOracle(constr.Split(",")(0), constr.Split(",")(1), constr.Split(",")(2), constr.Split(",")(3))
            Case Constants.Connections.MySQL
                dtsSelectableData = dtsgen.CreateDataSetMySQL(constr.Split(",")(0), constr.Split(",")(1), constr.Split(",")(2), constr.Split(",")(3), constr.Split(",")(4))
        End Select


        ' Only the first table is used; adding columns in one order to all three targets keeps
        ' their column indexes aligned, which osNext_Click relies on.
        For Each diColumn As DataColumn In dtsSelectableData.Tables(0).Columns
            dtsDataForGenerator.Tables(0).Columns.Add(diColumn.ColumnName)
            dgvData.Columns.Add(diColumn.ColumnName, diColumn.ColumnName)
            dgvDataToSelectFrom.Columns.Add(diColumn.ColumnName, diColumn.ColumnName)
        Next

        For Each dirow As DataRow In dtsSelectableData.Tables(0).Rows
            ' ItemArray fills the cells in column order.
            dgvDataToSelectFrom.Rows.Add(dirow.ItemArray)
        Next

        dgvData.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvDataToSelectFrom.SelectionMode = DataGridViewSelectionMode.FullRowSelect


        Me.Size = New System.Drawing.Size(830, 517)


        'TRANSLATIONS
        Dim ht As Hashtable = util.ReadLanguagesWithNames("frmWizardSt3b")

        ' The language code is used below only to nudge the positions of the two navigation
        ' labels.
        Dim currentLanguage As String = util.getXmlElement(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\settings\Settings.xml", "//settings/language").InnerText
        Me.Text = ht.Item("title")

        lblTitle.Text = ht.Item("title")
        lblStep3.Text = ht.Item("lblStep3")
        lblEnterData.Text = ht.Item("lblEnterData")
        lblPrevious.Text = ht.Item("lblPrevious")
        lblNext.Text = ht.Item("lblNext")


        ' Each known code shifts lblNext left and sets lblPrevious's X; an unlisted code keeps the
        ' designer layout.
        Select Case currentLanguage
            Case "1"
                lblNext.Location = New Point(lblNext.Location.X - 5, lblNext.Location.Y)
                lblPrevious.Location = New Point(13, lblPrevious.Location.Y)

            Case "2"
                lblNext.Location = New Point(lblNext.Location.X - 7, lblNext.Location.Y)
                lblPrevious.Location = New Point(16, lblPrevious.Location.Y)

            Case "3"
                lblNext.Location = New Point(lblNext.Location.X - 5, lblNext.Location.Y)
                lblPrevious.Location = New Point(7, lblPrevious.Location.Y)

            Case "4"
                lblNext.Location = New Point(lblNext.Location.X - 6, lblNext.Location.Y)
                lblPrevious.Location = New Point(13, lblPrevious.Location.Y)
        End Select
        'TRANSLATIONS END

    End Sub

    Private Sub osPrevious_Click(sender As Object, e As EventArgs) Handles lblPrevious.Click, osPrevious.Click
        util.SwitchForms(New frmWizardSt2(labelPath), Me)
    End Sub

    ''' <summary>
    ''' Each grid row becomes a new DataRow, filled cell by cell by column index.
    ''' </summary>
    Private Sub osNext_Click(sender As Object, e As EventArgs) Handles lblNext.Click, osNext.Click
        If dgvData.Rows.Count > 0 Then
            For Each row As DataGridViewRow In dgvData.Rows
                Dim drnew As DataRow = dtsDataForGenerator.Tables(0).Rows.Add
                For Each cell As DataGridViewCell In row.Cells
                    drnew.Item(cell.ColumnIndex) = cell.Value
                Next
            Next
            util.SwitchForms(New frmWizardSt4(labelPath, dtsDataForGenerator, "3b"), Me)
        Else
            ' Reached only when no rows have been moved into dgvData.
            frmMessagebox.showMessagebox("No data selected", "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Label and shape are recoloured together so they look like one button: Silver on hover,
    ''' Gainsboro on press and on leave.
    ''' </summary>
    Private Sub lblPrevious_MouseDown(sender As Object, e As MouseEventArgs) Handles lblPrevious.MouseDown, osPrevious.MouseDown
        lblPrevious.BackColor = Color.Gainsboro
        osPrevious.FillColor = Color.Gainsboro
    End Sub

    Private Sub lblPrevious_MouseEnter(sender As Object, e As EventArgs) Handles lblPrevious.MouseEnter, osPrevious.MouseEnter
        lblPrevious.BackColor = Color.Silver
        osPrevious.FillColor = Color.Silver
    End Sub

    Private Sub lblPrevious_MouseLeave(sender As Object, e As EventArgs) Handles lblPrevious.MouseLeave, osPrevious.MouseLeave
        lblPrevious.BackColor = Color.Gainsboro
        osPrevious.FillColor = Color.Gainsboro
    End Sub

    Private Sub lblNext_MouseDown(sender As Object, e As MouseEventArgs) Handles lblNext.MouseDown, osNext.MouseDown
        lblNext.BackColor = Color.Gainsboro
        osNext.FillColor = Color.Gainsboro
    End Sub

    Private Sub lblNext_MouseEnter(sender As Object, e As EventArgs) Handles lblNext.MouseEnter, osNext.MouseEnter
        lblNext.BackColor = Color.Silver
        osNext.FillColor = Color.Silver
    End Sub

    Private Sub lblNext_MouseLeave(sender As Object, e As EventArgs) Handles lblNext.MouseLeave, osNext.MouseLeave
        lblNext.BackColor = Color.Gainsboro
        osNext.FillColor = Color.Gainsboro
    End Sub


    Private Sub btnAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd.Click
        ' Runs once per selected row. Each pass takes the last entry of SelectedRows, and removing
        ' that row from the source grid drops it from the collection, so the next pass gets
        ' another one. For example, 3 selected rows give 3 passes, ending with the first. The row
        ' is removed before it is added because a row can belong to only one grid at a time.
        For index = dgvDataToSelectFrom.SelectedRows.Count To 1 Step -1
            Dim row As DataGridViewRow = dgvDataToSelectFrom.SelectedRows(dgvDataToSelectFrom.SelectedRows.Count - 1)
            dgvDataToSelectFrom.Rows.Remove(row)
            dgvData.Rows.Add(row)
        Next
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        ' Same move in the opposite direction, returning rows to the pick list.
        For index = dgvData.SelectedRows.Count To 1 Step -1
            Dim row As DataGridViewRow = dgvData.SelectedRows(dgvData.SelectedRows.Count - 1)
            dgvData.Rows.Remove(row)
            dgvDataToSelectFrom.Rows.Add(row)
        Next
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
    End Sub
End Class
