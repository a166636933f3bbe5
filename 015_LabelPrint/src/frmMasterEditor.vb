' A dialog for designing a label sheet: the user picks a page size and orientation, margins, gaps
' and either a catalogued or a custom label size, sees the labels as scaled grey panels, and saves
' the layout as an XML file. Load reads the page sizes and the label catalogue from XML resources
' and selects the first entries, which fires the handlers that fill the rest. Most input handlers
' store a field and then call CalculateTotalPanels, which refills cboTotalLabels; changing that
' selection rebuilds the preview through addPanel. Every preview coordinate is divided by
' percentSmaller, so changePaperLayout must have set it before panels are drawn.
Imports LabelPrint.Utilities
Imports System.Xml
Imports System.IO

Public Class frmMasterEditor

    ''' <summary>
    ''' Supplies the XML reading, language texts and number formatting used throughout the form.
    ''' </summary>
    Private util As New Utilities

    'Label properties
    Private labelWidth As Double = 0
    Private labelHeight As Double = 0

    'Start coördinates of the labels
    Private x As Integer
    Private y As Integer

    'pagesize
    Private pageHeight As Double = 0
    Private pageWidth As Double = 0

    'Label turned
    Private turned As Boolean = False

    'Standard sizes
    Private labelSize As Integer
    Private pageSize As Integer

    'Moving form
    Dim oloc As New Point(0, 0)
    Dim ocur As New Point(Cursor.Position)

    'Global variables
    Dim labels As New List(Of XmlElement)
    Dim pages As New List(Of XmlElement)
    ''' <summary>
    ''' Divisor from page units to preview pixels, chosen from the page width in changePaperLayout.
    ''' </summary>
    Dim percentSmaller As Double

    'Marges
    Dim rightMargin As Double
    Dim leftMargin As Double
    Dim topMargin As Double
    Dim bottomMargin As Double
    ''' <summary>
    ''' verticalMargin and horizontalMargin are the gaps between labels, the others the page edges.
    ''' </summary>
    Dim verticalMargin As Double
    Dim horizontalMargin As Double

    ''' <summary>
    ''' Maps control names and message keys to text in the configured language.
    ''' </summary>
    Dim list As Hashtable

    Public Sub New()
        list = util.ReadLanguagesWithNames("frmMasterEditor")
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Takes a new snapshot so the next tick moves the form only by the cursor movement since this
    ''' call.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Refresh()
    End Sub

    ''' <summary>
    ''' Dragging polls the cursor with a timer while the title label is held, instead of handling
    ''' mouse moves.
    ''' </summary>
    Private Sub pnlBar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As System.EventArgs) Handles MoveTmr.Tick
        ' Example: form at (100,100), cursor moved from (150,110) to (160,115), so the form goes
        ' to (110,105).
        Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Setting SelectedIndex below fires the handlers: cboPages loads the page size first, so the
    ''' label filter in cboCategory then compares against it.
    ''' </summary>
    Private Sub frmPageLayout_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim language As String = util.getXmlElement(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml", "//settings/language").InnerText
        pages = util.getXmlElements(Application.StartupPath + "\Resources\PageSizes.xml", "//pages")
        labels = util.getXmlElements(Application.StartupPath + "\Resources\labelProperties.xml", "//labels")

        'Combobox zetten
        For Each pageSize As XmlNode In pages
            cboPages.Items.Add(pageSize.Attributes("name").Value)
        Next

        'Fill combobox
        For Each node As XmlElement In labels
            cboCategory.Items.Add(node.Attributes("name").Value)
        Next

        're-select the first selection
        cboPages.SelectedIndex = 0
        cboCategory.SelectedIndex = 0
        rdbNormal.Checked = True
        rdbPortrait.Checked = True
        rbCustom.Checked = True
        cboTotalLabels.SelectedIndex = 0

        'Set language change
        Text = list("title")
        lblTitle.Text = list("title")
        grpPageProperties.Text = list("grpPageProperties")
        lblPage.Text = list("lblPage")
        lblPageWidth.Text = list("lblPageWidth")
        lblPageHeight.Text = list("lblPageHeight")
        lblOrientation.Text = list("lblOrientation")
        rdbPortrait.Text = list("rdbPortrait")
        rdbLandscape.Text = list("rdbLandscape")
        gbMargins.Text = list("gbMargins")
        lblLeftMargin.Text = list("lblLeftMargin")
        lblRightMargin.Text = list("lblRightMargin")

        lblTopMargin.Text = list("lblTopMargin")
        lblBottomMargin.Text = list("lblBottomMargin")

        grpLabelProperties.Text = list("grpLabelProperties")
        rdbNormal.Text = list("rdbNormal")
        rdbSideways.Text = list("rdbSideways")
        lblHorizontalMargin.Text = list("lblHorizontalMargin")
        lblVerticalMargin.Text = list("lblVerticalMargin")
        lblTotalLabels.Text = list("lblTotalLabels")
        gbLabelType.Text = list("gbLabelType")
        rbExisting.Text = list(rbExisting.Name)
        rbCustom.Text = list(rbCustom.Name)
        gbCustom.Text = list(gbCustom.Name)
        lblLabelWidth.Text = list(lblLabelWidth.Name)
        lblLabelHeigth.Text = list("lblLabelHeight")
        gbExisting.Text = list(gbExisting.Name)
        lblLabelCategory.Text = list(lblLabelCategory.Name)
        lblLabel.Text = list(lblLabel.Name)
        btnSave.Text = list(btnSave.Name)

        ' Language codes 1, 2 and 4 shift or widen some controls; any other code keeps the
        ' designer layout.
        Select Case util.getXmlElement(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml", "//settings/language").InnerText
            Case "1"
                rbCustom.Location = New Point(rbCustom.Location.X + 20, rbCustom.Location.Y)
            Case "2"
                rbCustom.Location = New Point(rbCustom.Location.X + 40, rbCustom.Location.Y)
                gbLabelType.Size = New Size(gbLabelType.Size.Width + 10, gbLabelType.Size.Height)
                gbCustom.Size = New Size(gbCustom.Size.Width + 20, gbCustom.Size.Height)
                gbExisting.Size = New Size(gbExisting.Width + 20, gbExisting.Height)

                cboCategory.Location = New Point(cboCategory.Location.X + 4, cboCategory.Location.Y)
                cboLabel.Location = New Point(cboLabel.Location.X + 4, cboLabel.Location.Y)

                grpLabelProperties.Size = New Size(grpLabelProperties.Size.Width + 10, grpLabelProperties.Size.Height)

            Case "4"
                rbCustom.Location = New Point(rbCustom.Location.X + 40, rbCustom.Location.Y)

        End Select

    End Sub
    ''' <summary>
    ''' If no page name matches, the previous width and height stay in place.
    ''' </summary>
    Private Sub cboPages_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboPages.SelectedIndexChanged
        For Each pageSize As XmlNode In pages
            If pageSize.Attributes("name").Value.Equals((cboPages.SelectedItem)) Then
                pageWidth = CDbl(pageSize.ChildNodes.Item(0).InnerText)
                pageHeight = CDbl(pageSize.ChildNodes.Item(1).InnerText)
            End If
        Next

        'Set new pagesize
        txtPageWidth.Text = pageWidth
        txtPageHeight.Text = pageHeight

        'Calculate the new total amount of labels
        changePaperLayout()

    End Sub

    ''' <summary>
    ''' Counts how many labels fit on the printable area and offers 1 to that count; runs only when
    ''' page and label sizes are all positive.
    ''' </summary>
    Private Sub CalculateTotalPanels()
        Dim selectedPanel As Integer = cboTotalLabels.SelectedIndex

        If pageWidth > 0 And pageHeight > 0 And labelWidth > 0 And labelHeight > 0 Then
            Dim total As Double
            Dim pageMeasure, heigth As Double
            Dim labelMeasureWidth, labelMeasureHeigth As Double

            'Pagina instellingen
            If rdbLandscape.Checked Then
                pageMeasure = pageHeight - rightMargin - leftMargin
                heigth = pageWidth - topMargin - bottomMargin
            Else
                pageMeasure = pageWidth - rightMargin - leftMargin
                heigth = pageHeight - topMargin - bottomMargin
            End If

            'Label breedte en hoogte instellen
            If turned Then
                labelMeasureWidth = labelWidth + horizontalMargin
                labelMeasureHeigth = labelHeight + verticalMargin
            Else
                labelMeasureWidth = labelHeight + horizontalMargin
                labelMeasureHeigth = labelWidth + verticalMargin
            End If

            ' Example: portrait 210 x 297, margins 10, label 70 x 37 not turned, gaps 0:
            ' floor(190/70)=2 columns times floor(277/37)=7 rows gives 14.
            total = Math.Floor(pageMeasure / labelMeasureHeigth) * Math.Floor((heigth / labelMeasureWidth))

            cboTotalLabels.Items.Clear()
            For i As Integer = 1 To total
                cboTotalLabels.Items.Add(i)
            Next
            ' When nothing fits, a single 0 entry keeps a selection possible and the preview stays
            ' empty.
            If total < 1 Then
                cboTotalLabels.Items.Add(0)
            End If

            ' Keeps the earlier choice when it still exists, else falls back to the first entry;
            ' the selection change redraws the preview.
            If selectedPanel < cboTotalLabels.Items.Count Then
                cboTotalLabels.SelectedIndex = selectedPanel
            Else
                cboTotalLabels.SelectedIndex = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the preview from scratch, starting at the scaled top-left margin and adding one
    ''' panel per selected label.
    ''' </summary>
    Private Sub cboTotalLabels_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboTotalLabels.SelectedIndexChanged
        'Remove all panels
        pnlPage.Controls.Clear()

        'Create start coördinates
        x = leftMargin / percentSmaller
        y = topMargin / percentSmaller

        'Add the following amount of panels/labels
        For i As Integer = 1 To CInt(cboTotalLabels.SelectedItem)
            addPanel(i)
        Next
    End Sub

    ''' <summary>
    ''' Places one scaled panel at (x, y), then moves x right by its width plus the scaled
    ''' verticalMargin, wrapping to a new row when the next panel would cross the right margin.
    ''' </summary>
    Private Sub addPanel(ByVal i As Integer)
        Dim newPanel As New Panel
        newPanel.Name = "pnlLabel" & i
        If turned Then
            newPanel.Size = New Size(labelHeight / percentSmaller, labelWidth / percentSmaller)
        Else
            newPanel.Size = New Size(labelWidth / percentSmaller, labelHeight / percentSmaller)
        End If
        newPanel.Location = New Point(x, y)
        newPanel.BackColor = Color.LightGray
        newPanel.BorderStyle = BorderStyle.FixedSingle
        ' Right-hand limit in preview pixels.
        Dim margin As Double = pnlPage.Width - (rightMargin / percentSmaller)

        x += newPanel.Width + (verticalMargin / percentSmaller)
        ' Example: page 210 px, right margin 10 so limit 200, left margin 10, panel 70, gap 0:
        ' panels at x=10 and 80, then 150+70 exceeds 200 and x wraps to 10.
        If x + newPanel.Width + (verticalMargin / percentSmaller) > margin Then
            x = leftMargin / percentSmaller
            ' The row step uses horizontalMargin as the vertical gap.
            y += newPanel.Height + (horizontalMargin / percentSmaller)
        End If

        pnlPage.Controls.Add(newPanel)
    End Sub

    ''' <summary>
    ''' Lists the labels of the chosen category whose width and heigth fit the portrait page size;
    ''' the "none" category leaves the list empty.
    ''' </summary>
    Private Sub cboCategory_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboCategory.SelectedIndexChanged

        cboLabel.Items.Clear()
        If Not cboCategory.SelectedItem.Equals("none") Then
            For Each node As XmlElement In labels
                If node.Attributes("name").InnerText.Equals((cboCategory.SelectedItem)) Then
                    For q = 0 To node.ChildNodes.Count - 1
                        If CDbl(node.ChildNodes(q).ChildNodes(1)("width").InnerText) <= pageWidth And CDbl(node.ChildNodes(q).ChildNodes(1)("heigth").InnerText) <= pageHeight Then
                            cboLabel.Items.Add(node.ChildNodes(q).Attributes("name").InnerText)
                        End If
                    Next
                End If
            Next
        End If
        ' With no matching labels the selection is left unset, so the label size is not reloaded.
        If cboLabel.Items.Count > 0 Then
            cboLabel.SelectedIndex = 0
        End If
    End Sub

    Private Sub cboLabel_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboLabel.SelectedIndexChanged
        setExistingLabelSize()
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler; turned follows the sender's name, not its Checked
    ''' state.
    ''' </summary>
    Private Sub rdbNormal_CheckedChanged(sender As Object, e As System.EventArgs) Handles rdbNormal.CheckedChanged, rdbSideways.CheckedChanged
        If sender.name.Equals(rdbNormal.Name) Then
            turned = False
        Else
            turned = True
        End If

        'Int waarde aanpassen
        CalculateTotalPanels()

    End Sub

    ''' <summary>
    ''' Builds a page root holding pagetype (page name, four margins, orientation) and labeltype
    ''' (label name, size, gaps, orientation, amount), then asks for a file name and saves it.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As System.EventArgs) Handles btnSave.Click
        Dim xmlDoc As XmlDocument = New XmlDocument
        Dim labelElement As XmlElement = xmlDoc.CreateElement("page")
        Dim pageType As XmlElement = xmlDoc.CreateElement("pagetype")
        Dim pageAttribute As XmlAttribute = xmlDoc.CreateAttribute("pagename")
        pageAttribute.Value = cboPages.SelectedItem
        pageType.Attributes.Append(pageAttribute)

        ' Locals share the fields' names, so the field values are reached through Me.
        Dim leftMargin As XmlElement = xmlDoc.CreateElement("leftmargin")
        ' Numbers are written through stringifyBelgianDouble rather than the default conversion.
        leftMargin.InnerText = util.stringifyBelgianDouble(Me.leftMargin)
        pageType.AppendChild(leftMargin)

        Dim rightMargin As XmlElement = xmlDoc.CreateElement("rightmargin")
        rightMargin.InnerText = util.stringifyBelgianDouble(Me.rightMargin)
        pageType.AppendChild(rightMargin)

        Dim topMargin As XmlElement = xmlDoc.CreateElement("topmargin")
        topMargin.InnerText = util.stringifyBelgianDouble(Me.topMargin)
        pageType.AppendChild(topMargin)

        Dim bottomMargin As XmlElement = xmlDoc.CreateElement("bottommargin")
        bottomMargin.InnerText = util.stringifyBelgianDouble(Me.bottomMargin)
        pageType.AppendChild(bottomMargin)

        labelElement.AppendChild(pageType)

        Dim pageOrientation As XmlElement = xmlDoc.CreateElement("orientation")
        If rdbPortrait.Checked Then
            pageOrientation.InnerText = "Portrait"
        Else
            pageOrientation.InnerText = "Landscape"
        End If
        pageType.AppendChild(pageOrientation)

        Dim labelType As XmlElement = xmlDoc.CreateElement("labeltype")
        Dim labelName As XmlAttribute = xmlDoc.CreateAttribute("labelname")
        ' A custom size is saved under the label name "Custom".
        If rbExisting.Checked Then
            labelName.Value = cboLabel.SelectedItem
        Else
            labelName.Value = "Custom"
        End If
        labelType.Attributes.Append(labelName)

        Dim labelWidth As XmlElement = xmlDoc.CreateElement("width")
        labelWidth.InnerText = util.stringifyBelgianDouble(Me.labelWidth)
        labelType.AppendChild(labelWidth)

        Dim labelHeigth As XmlElement = xmlDoc.CreateElement("heigth")
        labelHeigth.InnerText = util.stringifyBelgianDouble(Me.labelHeight)
        labelType.AppendChild(labelHeigth)

        Dim horizontalMargin As XmlElement = xmlDoc.CreateElement("horizontalmargin")
        horizontalMargin.InnerText = util.stringifyBelgianDouble(Me.horizontalMargin)
        labelType.AppendChild(horizontalMargin)

        Dim verticalMargin As XmlElement = xmlDoc.CreateElement("verticalmargin")
        verticalMargin.InnerText = util.stringifyBelgianDouble(Me.verticalMargin)
        labelType.AppendChild(verticalMargin)

        Dim labelOrientation As XmlElement = xmlDoc.CreateElement("orientation")
        If rdbNormal.Checked Then
            labelOrientation.InnerText = "Normal"
        Else
            labelOrientation.InnerText = "Sideways"
        End If
        labelType.AppendChild(labelOrientation)

        Dim amount As XmlElement = xmlDoc.CreateElement("amount")
        ' The amount is the number of preview panels, which matches the selected label count.
        amount.InnerText = pnlPage.Controls.Count
        labelType.AppendChild(amount)

        labelElement.AppendChild(labelType)

        xmlDoc.AppendChild(labelElement)

        ' A cancelled or empty input gives an empty name, which ends in the empty-name error.
        Dim pagename As String = InputBox(list("msgNamePage"), list("msgNamePageTitle"))

        If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\pages\") Then
            Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\pages\")
        End If
        Dim path As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\pages\" + pagename + ".xml"
        ' Nothing converts to False, so no success message unless a save happens.
        Dim flag As Boolean = Nothing

        ' A name with characters not allowed in file names is shown back as an error and nothing
        ' is saved.
        If Not String.IsNullOrEmpty(pagename) AndAlso pagename.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 Then
            frmMessagebox.showMessagebox(pagename, list("msgNamePageTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Not String.IsNullOrEmpty(pagename) Then
            If File.Exists(path) Then
                Dim result As Windows.Forms.DialogResult = frmMessagebox.showMessagebox(list("msgOverwrite"), list("msgOverwriteTitle"), System.Windows.Forms.MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information)
                If result = DialogResult.Yes Then
                    xmlDoc.Save(path)
                    flag = True
                ElseIf result = DialogResult.No Then
                    ' No runs the whole save again, rebuilding the document and asking for another
                    ' name; Cancel saves nothing.
                    btnSave.PerformClick()
                End If
            Else
                xmlDoc.Save(path)
                flag = True
            End If
            If flag Then
                frmMessagebox.showMessagebox(list("msgSaved"), list("msgSavedTitle"), MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            End If
        Else
            frmMessagebox.showMessagebox(list("msgEmptyName"), list("msgEmptyNameTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub rdbPortrait_CheckedChanged(sender As Object, e As System.EventArgs) Handles rdbPortrait.CheckedChanged
        changePaperLayout()
    End Sub

    Private Sub rdbLandscape_CheckedChanged(sender As Object, e As System.EventArgs) Handles rdbLandscape.CheckedChanged
        changePaperLayout()
    End Sub

    ''' <summary>
    ''' Picks the preview scale from the page width and sizes pnlPage to the scaled page, swapped
    ''' for landscape, then recounts labels.
    ''' </summary>
    Private Sub changePaperLayout()
        Dim temppageMeasure As Double = pageWidth
        ' Example: width 210 falls in the 190 and over band, so percentSmaller is 1 and the panel
        ' is 210 x 297; below 190 the divisor 0.5 doubles the preview.
        If temppageMeasure > 400 Then
            percentSmaller = 1.3
        ElseIf temppageMeasure > 300 Then
            percentSmaller = 1.1
        ElseIf temppageMeasure >= 190 Then
            percentSmaller = 1
        ElseIf temppageMeasure < 190 Then
            percentSmaller = 0.5
        End If

        'Switch height and width
        If rdbPortrait.Checked Then
            pnlPage.Size = New Size(pageWidth / percentSmaller, pageHeight / percentSmaller)
        Else
            pnlPage.Size = New Size(pageHeight / percentSmaller, pageWidth / percentSmaller)
        End If

        'Calculate total amount of labels
        CalculateTotalPanels()
    End Sub

    ''' <summary>
    ''' Non-numeric text is replaced by "0"; that assignment fires this handler once more with valid
    ''' text, so it settles.
    ''' </summary>
    Private Sub txtLeftMargin_TextChanged(sender As Object, e As System.EventArgs) Handles txtLeftMargin.TextChanged
        txtLeftMargin.Text = checkNumeric(txtLeftMargin.Text)
        leftMargin = CDbl(txtLeftMargin.Text)

        ' Selecting the 0 lets the next keystroke replace it.
        If leftMargin = 0 Then
            txtLeftMargin.SelectAll()
        End If

        'Calculate total labels
        CalculateTotalPanels()
    End Sub

    Private Sub txtRightMargin_TextChanged(sender As Object, e As System.EventArgs) Handles txtRightMargin.TextChanged
        txtRightMargin.Text = checkNumeric(txtRightMargin.Text)
        rightMargin = CDbl(txtRightMargin.Text)

        If rightMargin = 0 Then
            txtRightMargin.SelectAll()
        End If

        'Calculate total labels
        CalculateTotalPanels()
    End Sub

    Private Sub txtTopMargin_TextChanged(sender As Object, e As System.EventArgs) Handles txtTopMargin.TextChanged
        txtTopMargin.Text = checkNumeric(txtTopMargin.Text)
        topMargin = CDbl(txtTopMargin.Text)

        If topMargin = 0 Then
            txtTopMargin.SelectAll()
        End If

        'Calculate total labels
        CalculateTotalPanels()
    End Sub

    Private Sub txtBottomMargin_TextChanged(sender As Object, e As System.EventArgs) Handles txtBottomMargin.TextChanged
        txtBottomMargin.Text = checkNumeric(txtBottomMargin.Text)
        bottomMargin = CDbl(txtBottomMargin.Text)

        If bottomMargin = 0 Then
            txtBottomMargin.SelectAll()
        End If

        'Calculate total labels
        CalculateTotalPanels()
    End Sub

    ''' <summary>
    ''' Only one size group is enabled at a time; the catalogue size is reloaded right away.
    ''' </summary>
    Private Sub rbExisting_CheckedChanged(sender As Object, e As EventArgs) Handles rbExisting.CheckedChanged
        gbCustom.Enabled = False
        gbExisting.Enabled = True
        setExistingLabelSize()
    End Sub

    Private Sub rbCustom_CheckedChanged(sender As Object, e As EventArgs) Handles rbCustom.CheckedChanged
        gbCustom.Enabled = True
        gbExisting.Enabled = False
        setCustomLabelSize()
    End Sub

    ''' <summary>
    ''' Reads both size boxes into the label fields only when neither is empty.
    ''' </summary>
    Public Sub setCustomLabelSize()
        If Not String.IsNullOrEmpty(txtLabelHeigth.Text) And Not String.IsNullOrEmpty(txtLabelWidth.Text) Then
            labelWidth = CDbl(txtLabelWidth.Text)
            labelHeight = CDbl(txtLabelHeigth.Text)
            CalculateTotalPanels()
        End If
    End Sub

    ''' <summary>
    ''' Finds the selected label in the selected category and copies its size into the fields and
    ''' text boxes.
    ''' </summary>
    Public Sub setExistingLabelSize()
        For Each node As XmlElement In labels
            If node.Attributes("name").InnerText.Equals((cboCategory.SelectedItem)) Then
                For q = 0 To node.ChildNodes.Count - 1
                    If node.ChildNodes(q).Attributes("name").InnerText.Equals((cboLabel.SelectedItem)) Then
                        labelWidth = CDbl(node.ChildNodes(q).ChildNodes(1)("width").InnerText)
                        ' Writing the box fires its TextChanged, which in turn runs
                        ' setCustomLabelSize on the new text.
                        txtLabelWidth.Text = labelWidth

                        labelHeight = CDbl(node.ChildNodes(q).ChildNodes(1)("heigth").InnerText)
                        txtLabelHeigth.Text = labelHeight
                    End If
                Next
            End If
        Next
        CalculateTotalPanels()
    End Sub

    ''' <summary>
    ''' A non-numeric width becomes "0", and the label fields are then updated from both boxes.
    ''' </summary>
    Private Sub txtLabelWidth_TextChanged(sender As Object, e As EventArgs) Handles txtLabelWidth.TextChanged
        txtLabelWidth.Text = checkNumeric(txtLabelWidth.Text)
        If txtLabelWidth.Text.Equals("0") Then
            txtLabelWidth.SelectAll()
        End If
        setCustomLabelSize()
    End Sub

    Private Sub txtLabelHeigth_TextChanged(sender As Object, e As EventArgs) Handles txtLabelHeigth.TextChanged
        txtLabelHeigth.Text = checkNumeric(txtLabelHeigth.Text)
        If txtLabelHeigth.Text.Equals("0") Then
            txtLabelHeigth.SelectAll()
        End If
        setCustomLabelSize()
    End Sub

    ''' <summary>
    ''' This value is used as the vertical step between panel rows in addPanel.
    ''' </summary>
    Private Sub txtHorizontalMargin_TextChanged(sender As Object, e As EventArgs) Handles txtHorizontalMargin.TextChanged
        txtHorizontalMargin.Text = checkNumeric(txtHorizontalMargin.Text)
        horizontalMargin = CDbl(txtHorizontalMargin.Text)
        If txtHorizontalMargin.Text.Equals("0") Then
            txtHorizontalMargin.SelectAll()
        End If
        CalculateTotalPanels()
    End Sub

    ''' <summary>
    ''' Returns the text unchanged when IsNumeric accepts it, else "0"; empty text also gives "0".
    ''' </summary>
    Private Function checkNumeric(ByVal text As String) As String
        If IsNumeric(text) And Not String.IsNullOrEmpty(text) Then
            Return text
        End If
        Return "0"
    End Function

    ''' <summary>
    ''' This value is used as the horizontal step between panels in addPanel.
    ''' </summary>
    Private Sub txtVerticalmargin_TextChanged(sender As Object, e As EventArgs) Handles txtVerticalmargin.TextChanged
        txtVerticalmargin.Text = checkNumeric(txtVerticalmargin.Text)
        verticalMargin = CDbl(txtVerticalmargin.Text)
        If txtVerticalmargin.Text.Equals("0") Then
            txtVerticalmargin.SelectAll()
        End If
        CalculateTotalPanels()
    End Sub

End Class
