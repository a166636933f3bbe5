' Builds the third wizard step, where the user enters data for a label. On load it reads the
' label's XML file and turns each link into a string column of the first table in
' dtsDataForGenerator, then binds that table to the grid for editing. Step 2 is rebuilt from the
' label path alone, while step 4 receives the same data set. The title label drags the borderless
' form through a timer, and the Previous and Next labels share hover colours with their shapes.
Imports System.Text.RegularExpressions
Imports System.Xml

Public Class frmWizardSt3
    Private util As New Utilities
    ''' <summary>
    ''' oloc and ocur hold the form and cursor positions from the last drag step, and the tick
    ''' handler moves the form by the difference.
    ''' </summary>
    Private oloc As New Point(0, 0)
    Private ocur As New Point(Cursor.Position)
    Private labelPath As String

    Private Sub refpositions()
        ' Each tick resets the baseline, so the next tick moves the form only by how far the
        ' cursor has moved since then.
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' Form at (100,100) and cursor at (150,110); if the cursor moves to (160,115), the form
        ' moves to (110,105) and keeps the same offset.
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Close()
    End Sub

    Public Sub New(labelpath As String, dataSet As DataSet)
        Me.InitializeComponent()

        Me.labelPath = labelpath
        ' Load adds columns to the first table of this copy, so columns already in it keep their
        ' values.
        Me.dtsDataForGenerator = dataSet.Copy()
    End Sub

    Public Sub New(labelpath As String)
        Me.InitializeComponent()

        Me.labelPath = labelpath
        ' Adds a table so that Load always has a Tables(0) to fill.
        Me.dtsDataForGenerator.Tables.Add(New DataTable)
    End Sub

    Private Sub frmWizardSt3_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(labelPath)

        ' Only the first DataLink element is read. Every child of it needs a Value element with a
        ' Type attribute. A LabelLink keeps its text in TextValue, a String link is the text.
        Dim dataElement As XmlElement = xmlDoc.GetElementsByTagName("DataLink")(0)

        For Each subElement As XmlElement In dataElement.ChildNodes
            Dim valueElement As XmlElement = subElement.GetElementsByTagName("Value")(0)
            Dim colName As String = ""

            If valueElement.Attributes.GetNamedItem("Type").Value.Equals("LabelLink") Or valueElement.Attributes.GetNamedItem("Type").Value.Equals("String") Then
                Dim counter As Integer = 0
                ' The class excludes braces, so only the innermost pair is taken: "Lot {LOT} /
                ' {DATE}" gives LOT and DATE, and "{a{b}}" gives b.
                Dim anyRegex As String = "({[^{}]*})"
                ' A LabelLink without a TextValue child falls back to the Value element's own
                ' text.
                Dim text As String = If(valueElement("TextValue"), valueElement).InnerText

                For Each match As Match In Regex.Matches(text, anyRegex)
                    colName = match.Value.Replace("{", "").Replace("}", "")

                    ' A placeholder used more than once, or by several links, gets only one
                    ' column.
                    If Not dtsDataForGenerator.Tables(0).Columns.Contains(colName) Then
                        dtsDataForGenerator.Tables(0).Columns.Add(colName, GetType(String))
                    End If
                Next
            Else
                ' Any other link type names its column directly in a ColumnName element.
                colName = subElement.GetElementsByTagName("ColumnName")(0).InnerText

                If Not dtsDataForGenerator.Tables(0).Columns.Contains(colName) Then
                    dtsDataForGenerator.Tables(0).Columns.Add(colName, GetType(String))
                End If
            End If
        Next

        ' The grid edits this table directly, so rows typed here are in the data set handed on by
        ' the Next handler.
        dgvData.DataSource = dtsDataForGenerator.Tables(0)

        Me.Size = New Size(1000, 600)

        Dim formText As String = "frmWizardSt3"
        Dim languageTextBoxes As Hashtable = util.ReadLanguagesWithNames(formText)
        ' The language ID comes from the settings file in the user's Documents folder and only
        ' chooses the label offsets below.
        Dim languageID As String = util.getXmlElement(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\settings\Settings.xml", "//settings/language").InnerText

        Me.Text = languageTextBoxes("title")
        lblTitle.Text = languageTextBoxes("title")
        lblStep3.Text = languageTextBoxes("lblStep3")
        lblEnterData.Text = languageTextBoxes("lblEnterData")
        lblPrevious.Text = languageTextBoxes("lblPrevious")
        lblNext.Text = languageTextBoxes("lblNext")

        ' Each ID nudges Next left and fixes the x position of Previous for its translated text;
        ' any other ID leaves both where the designer put them.
        Select Case languageID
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
    End Sub

    Private Sub osPrevious_Click(sender As Object, e As EventArgs) Handles osPrevious.Click, lblPrevious.Click
        ' Only the path goes back, so the data entered on this step is not passed to step 2.
        util.SwitchForms(New frmWizardSt2(labelPath), Me)
    End Sub

    Private Sub osNext_Click(sender As Object, e As EventArgs) Handles osNext.Click, lblNext.Click
        util.SwitchForms(New frmWizardSt4(labelPath, dtsDataForGenerator, "3"), Me)
    End Sub

#Region "Label"
    Private Sub lblPrevious_MouseDown(sender As Object, e As MouseEventArgs) Handles lblPrevious.MouseDown, osPrevious.MouseDown
        ' Each label and its shape share these handlers and colours, so together they act as one
        ' button: Silver while hovered, Gainsboro when pressed or left.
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
#End Region
End Class
