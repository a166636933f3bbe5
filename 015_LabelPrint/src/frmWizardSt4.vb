' Builds the print step of the label wizard. It lays out a scaled page preview as a grid of
' PictureBox slots, fills the slots with label images rendered from data rows, and keeps each
' filled page in a table keyed by page number. It then prints those pages. Load reads page sizes,
' print offsets and the label file, and calls SetPage, which sizes the panel and calls fillPage to
' build the slots. Load then renders every row into dataImages and calls setContinuousPrintingMode
' to fill the pages. fillFromPos fills slots and recurses onto further pages. updatePage stores
' the panel's images and navToPage restores a page. The "current/total" text of lblPageNav is
' state that most methods parse and rewrite.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security.Cryptography

Imports Oracle.DataAccess.Client
Imports MySql.Data.MySqlClient
Imports System.Threading
Imports System.Drawing.Printing
Imports System.Xml
Imports System.ComponentModel

Public Class frmWizardSt4
    ''' <summary>
    ''' Index of the next data row loadAllData renders; Load sets it to 0 before and after loading.
    ''' </summary>
    Dim counter As Integer
    ''' <summary>
    ''' Counts the images drawn during a print job; set to 0 just before each Print call.
    ''' </summary>
    Dim labelCounter As Integer
    Dim util As New Utilities

    ''' <summary>
    ''' Field initializers run before the constructor body, so this table of texts for the form is
    ''' ready when Load runs.
    ''' </summary>
    Dim languagelist As Hashtable = util.ReadLanguagesWithNames("frmWizardSt4")

    ' otherstuff
    Dim pages As New List(Of XmlElement)

    ''' <summary>
    ''' Form location and cursor position at the last sample; dragging moves the form by the
    ''' cursor's change since that sample.
    ''' </summary>
    Dim oloc As New Point(0, 0)
    Dim ocur As New Point(Cursor.Position)
    ''' <summary>
    ''' Cursor position and form size taken when a resize starts; each resize tick is measured
    ''' against these.
    ''' </summary>
    Dim curPos As New Point(0, 0)
    Dim appSize As New Point(0, 0)

    Dim data As Data.DataSet
    Dim previousStep As String
    Dim labelFilePath As String
    Dim version As String

    ' Page properties
    Dim pageHeight As Double = 0
    Dim pageWidth As Double = 0
    Dim percentSmaller As Double
    Dim pageName As String
    Dim landscape As Boolean

    Dim label As New XmlDocument
    Dim img As Image
    Dim customPage As New XmlDocument

    Dim labelTemplateProperties As XmlElement

    ''' <summary>
    ''' Declared WithEvents so that pdoc_PrintPage can handle its PrintPage event.
    ''' </summary>
    Private WithEvents printDoc As New Drawing.Printing.PrintDocument
    Dim generator As LabelGenerator

    Dim currentLabelIndex As Integer

    Dim pnlLocation As Point

    Dim amountOfPages As Integer = 1
    ''' <summary>
    ''' Maps a page number (Integer) to a Hashtable of slot name to Image; updatePage, addPage and
    ''' resetPages write it, and navToPage reads it.
    ''' </summary>
    Dim printPages As New Hashtable
    ''' <summary>
    ''' Preview scale used to convert millimetres to panel pixels; the print handler converts
    ''' positions back through millimetres.
    ''' </summary>
    Dim dpi As Integer = 40
    ''' <summary>
    ''' Offsets read from Settings.xml; at print time X is added and Y is subtracted from every
    ''' image position.
    ''' </summary>
    Dim xAsDelta As Integer
    Dim yAsDelta As Integer
    ''' <summary>
    ''' Next page to print, 1-based; the print handler sets it back to 1 when a job ends.
    ''' </summary>
    Dim pageCounter As Integer = 1
    ''' <summary>
    ''' Name of the slot where fillFromPos starts assigning images; fillFromPos sets it to Picture_0
    ''' so that later pages start at the first slot.
    ''' </summary>
    Dim startControlName As String


    Private loadDataThread As Thread
    Private dataImages As List(Of Image)

    ''' <summary>
    ''' Stays True through Load, so the ValueChanged handlers that fire when Load sets maxima and
    ''' values do not refill the pages.
    ''' </summary>
    Private initializing As Boolean = True
    Private ld As Boolean = True

    Dim imageToBePrinted As Bitmap
    Dim oldPrinter As String
    Dim newPrinter As String
    Dim emptyBitmapPrinting As Boolean = False
    Dim pageChanged As Boolean = False
    ''' <summary>
    ''' Previous nmrStart value, used to decide which way nmrAmount.Maximum moves.
    ''' </summary>
    Dim oldValue As Integer = 1

#Region "Properties"
    Public Sub New(ByVal labelpath As String, ByVal data As Data.DataSet, ByVal previousStep As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Keeps the data set, label path and step so that Load, printing and Back can use them;
        ' the generator renders the label images from the same path and data.
        Me.data = data
        Me.labelFilePath = labelpath
        Me.previousStep = previousStep

        ' Add any initialization after the InitializeComponent() call.
        generator = New LabelGenerator(labelpath, data, 600)
        currentLabelIndex = 0

    End Sub
#End Region

    Private Sub Sync()
        curPos = Cursor.Position
        appSize = Me.Size
    End Sub
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
    End Sub
    Private Sub pnlBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveTmr.Tick
        ' Moves the form by the cursor's change since the last tick. For example, oloc (100,100),
        ' ocur (500,300) and a cursor at (510,305) give a location of (110,105). refpositions then
        ' takes a new sample, so each tick applies only the new movement.
        Me.Location = (oloc - ocur) + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub pnlResize_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlResize.MouseDown
        RszTmr.Start()
        Sync()
    End Sub

    Private Sub pnlResize_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlResize.MouseUp
        RszTmr.Stop()
        Sync()
    End Sub

    Private Sub RszTmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RszTmr.Tick
        ' Neither curPos nor appSize is sampled again during the drag, so the size is always the
        ' starting size plus the total cursor movement since the mouse went down.
        Me.Size = appSize - curPos + Cursor.Position
        refpositions()
    End Sub

    Private Sub frmWizardSt4_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The second-to-last path segment is the folder that holds the label, so the path must
        ' contain at least one backslash.
        Dim tempLabelList As String() = labelFilePath.Split("\")

        ' A label opened from the temporary save folder is deleted along with that folder when the
        ' form closes; Directory.Delete without a recursive flag needs the folder to be empty by
        ' then.
        If tempLabelList(tempLabelList.Count - 2).Equals("PrintingTempSaveFileLocation") Then
            File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\PrintingTempSaveFileLocation\TempLabel.lp")
            Directory.Delete(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\PrintingTempSaveFileLocation")
        End If
    End Sub

    Private Sub frmWizardSt4b_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        counter = 0

        pages = util.getXmlElements(Application.StartupPath + "\Resources\PageSizes.xml", "//pages")

        ' The values read from settings are converted implicitly to Integer when assigned.
        xAsDelta = util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml", "//settings/xAsDelta")
        yAsDelta = util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml", "//settings/yAsDelta")

        label.Load(labelFilePath)

        Dim lv = New LicenseValidator
        ' version stays Nothing when the license check fails or the license cannot be read; below,
        ' Nothing and the value "256160813" are treated the same way, with the start and amount
        ' controls hidden.
        If Not lv.checkLicense() Then
            version = Nothing
        Else
            ' getLicense Document
            Dim s As New XmlDocument

            Try
                s.Load(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\license\license.alpl")
                s = lv.getLicense(s)
                version = s.GetElementsByTagName("Version")(0).InnerText
            Catch ex As Exception
                Logger.log(ex, "debug")
                version = Nothing
            End Try
        End If

        If version Is Nothing OrElse version.Equals("256160813") Then
            nmrAmount.Visible = False
            nmrStart.Visible = False
            lblStart.Visible = False
            lblAmount.Visible = False
        Else
            ' Without any data table the amount box is disabled, and the label-click handler asks
            ' for the amount instead.
            If data.Tables.Count >= 1 Then
                nmrAmount.Visible = True
                nmrStart.Visible = True
                lblStart.Visible = True
                lblAmount.Visible = True
            Else
                nmrAmount.Enabled = False
            End If
        End If

        ' With no previous step neither Back nor Save is offered; Save appears only when the form
        ' was reached from step "3".
        If previousStep Is Nothing Then
            btnBack.Visible = False
            btnSave.Visible = False
        Else
            If Not previousStep.Equals("3") Then
                btnSave.Visible = False
            End If
        End If

        Dim language As String = util.getXmlElement(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml", "//settings/language").InnerText

        Me.Text = languagelist.Item("title")
        lblTitle.Text = languagelist.Item("title")
        lblWherePrinted.Text = languagelist.Item("lblWherePrinted")
        lblStart.Text = languagelist.Item("lblStart")
        lblAmount.Text = languagelist.Item("lblAmount")
        btnPrint.Text = languagelist.Item("btnPrint")

        ' Must run before any filling, because it builds the slot PictureBoxes that fillFromPos
        ' walks.
        SetPage()

        ' get label category - type
        Dim category As String = label.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("category").Value
        Dim typeName As String = label.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("type").Value


        If data IsNot Nothing Then
            If data.Tables.Count >= 1 Then
                dataImages = New List(Of Image)
                ' When the threading setting reads "False", the images render on the UI thread,
                ' with a warning at 100 rows or more. Otherwise a background thread renders them,
                ' but Join makes Load wait until it finishes.
                If util.getXmlElement(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml", "//settings/threading").InnerText.Equals("False") Then
                    If data.Tables(0).Rows.Count >= 100 Then
                        frmMessagebox.showMessagebox(languagelist.Item("msgThreading"), "Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    loadAllData()
                Else
                    loadDataThread = New Threading.Thread(AddressOf loadAllData)
                    loadDataThread.IsBackground = True
                    loadDataThread.Start()
                    loadDataThread.Join()
                End If

                counter = 0
                ' Both maxima become the row count. Setting Value fires ValueChanged, but
                ' initializing is still True here, so nothing is refilled.
                nmrStart.Maximum = data.Tables(0).Rows.Count
                nmrAmount.Maximum = data.Tables(0).Rows.Count
                nmrAmount.Value = data.Tables(0).Rows.Count

            End If
        End If

        ' From here on, changes to nmrStart and nmrAmount refill the pages.
        initializing = False

        setContinuousPrintingMode()

        ld = False
    End Sub

    Private Sub loadAllData()
        ' Renders rows in order from counter, so each row's index in dataImages equals its row
        ' index; fillFromPos relies on this when it treats nmrStart - 1 as a position in
        ' dataImages.
        While counter < data.Tables(0).Rows.Count
            dataImages.Add(generator.getLabel(counter))
            counter += 1
        End While
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the preview panel and builds one PictureBox slot per label. Label size, gaps,
    ''' orientation and slot count come from the second child of labelTemplateProperties, and the
    ''' start offset comes from the first child. All values are in millimetres, converted at dpi.
    ''' </summary>
    Sub fillPage()
        ' populate page with pictureboxes
        Dim vHor As Integer = 0
        Dim vVer As Integer = 0
        Dim zijkant As Integer = 0
        Dim width As Double = 0
        Dim height As Double = 0
        Dim rand As Double = 0
        Dim pRand As Double = 0
        Dim orientation As String = ""
        Dim s As New Scaler

        Dim sb As New StringBuilder()
        Using writer As New StringWriter(sb)
            Using xw = XmlWriter.Create(writer)
                labelTemplateProperties.WriteTo(xw)
            End Using
        End Using

        If label.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("category").Value.Equals("Custom Pages") Then
            ' For custom pages the first slot's offset reuses the same two values that are also
            ' used as the vertical and horizontal gaps.
            vHor = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(1).ChildNodes(2).InnerText), dpi)
            vVer = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(1).ChildNodes(3).InnerText), dpi)
        Else
            vHor = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(0).ChildNodes(0).InnerText), dpi)
            vVer = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(0).ChildNodes(2).InnerText), dpi)
        End If

        width = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(1).ChildNodes(0).InnerText), dpi)
        height = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(1).ChildNodes(1).InnerText), dpi)
        pRand = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(1).ChildNodes(2).InnerText), dpi)
        rand = s.MilimetersToPixels(util.parseBelgianDouble(labelTemplateProperties.ChildNodes(1).ChildNodes(3).InnerText), dpi)
        orientation = labelTemplateProperties.ChildNodes(1).ChildNodes(4).InnerText
        ' The slot count arrives as text and is converted implicitly to Integer.
        zijkant = labelTemplateProperties.ChildNodes(1).ChildNodes(5).InnerText

        Dim posx As Integer = vHor
        Dim posy As Integer = vVer
        Dim lpWidth As Integer = width
        Dim lpHeight As Integer = height
        Dim portrait As Boolean = True
        Dim row As Integer = 0
        ' pageWidth was already swapped by SetPage for landscape pages, so rows wrap against the
        ' width as shown.
        Dim maxWidth As Double = s.MilimetersToPixels(pageWidth, dpi)

        ' Erase all pictures
        pnlPage.Controls.Clear()

        ' Switch height and width when label is in landscape view

        If Not orientation.Equals("Normal") Then
            Dim newWidth As Integer = lpHeight
            Dim newHeight As Integer = lpWidth
            lpWidth = newWidth
            lpHeight = newHeight
            portrait = False
        End If

        ' construct all pictureboxes
        While row < zijkant
            Dim pic As New PictureBox
            pic.Location = New Point(posx, posy)
            pic.BackColor = Color.LightGray
            pic.BorderStyle = BorderStyle.FixedSingle
            pic.Width = lpWidth
            pic.Height = lpHeight
            ' The name "Picture_n" is the key used in the page tables and in startControlName.
            pic.Name = "Picture_" & row

            ' Advances one label plus a gap, and wraps to a new row when the next slot would pass
            ' the page edge. For example, maxWidth 800, vHor 10, label width 200 and gap 10 place
            ' slots at 10, 220 and 430. After the third slot posx is 640, and 640+200+10 = 850 >
            ' 800, so the fourth slot goes to x 10 on the next row.
            posx = posx + (lpWidth + rand)

            If (posx + lpWidth) + rand > maxWidth Then
                posx = vHor
                posy = posy + (lpHeight + pRand)
            End If

            ' Gray is the resting colour, and the enter and leave handlers toggle it with
            ' LightGray as a hover highlight.
            pic.BackColor = Color.Gray
            pic.SizeMode = PictureBoxSizeMode.StretchImage

            AddHandler pic.MouseEnter, AddressOf labelMouseEnter
            AddHandler pic.MouseLeave, AddressOf labelMouseLeave
            AddHandler pic.MouseClick, AddressOf labelMouseClick

            pnlPage.Controls.Add(pic)

            row += 1
        End While

        If Not portrait Then
            img = util.turnBitmap(img, "Right")
        End If
    End Sub

#Region "mouse events"
    Private Sub labelMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender is late-bound, so any control with BackColor works here.
        sender.BackColor = System.Drawing.Color.LightGray
    End Sub

    Private Sub labelMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        sender.backColor = System.Drawing.Color.Gray
    End Sub

    Private Sub labelMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Remembers the page being viewed so that, after the refill, the view returns to the same
        ' page number.
        Dim currentPos As String = lblPageNav.Text.Split("/")(0)
        If Not data Is Nothing Then
            ' The clicked slot becomes the place where filling begins.
            startControlName = sender.Name
            If data.Tables.Count >= 1 Then
                resetAll()
                ' With a license value other than Nothing or "256160813", the chosen amount is
                ' filled. Otherwise every row is filled. Either way filling begins at row nmrStart
                ' - 1, because nmrStart is 1-based.
                If version IsNot Nothing AndAlso Not version.Equals("256160813") Then
                    fillFromPos(nmrAmount.Value, nmrStart.Value - 1)
                Else
                    fillFromPos(data.Tables(0).Rows.Count, nmrStart.Value - 1)
                End If
            Else
                ' Without data tables the user is asked for a count. Non-numeric text asks again,
                ' and empty text (which is also what a cancelled InputBox returns) abandons the
                ' fill.
                Dim amount As String = Nothing
                Dim cnt As Boolean = False
                Dim back As Boolean = False
                While cnt = False And back = False
                    Dim input As String = InputBox(languagelist.Item("msgEmptyOrNumeric"), languagelist.Item("msgTitleEmptyOrNumeric"))
                    If input.Count <> 0 Then
                        If IsNumeric(input) Then
                            amount = input
                            nmrAmount.Value = input
                            cnt = True
                        End If
                    Else
                        back = True
                    End If
                End While
                If Not back Then
                    resetAll()
                    fillFromPos(amount, 0)
                End If
            End If
            ' Stores the last filled page before navToPage returns to the remembered page.
            updatePage(lblPageNav.Text.Split("/")(0))
            navToPage(currentPos)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Leaves a single page with empty slots and no stored pages.
    ''' </summary>
    Private Sub resetAll()
        amountOfPages = 1
        printPages.Clear()
        clearAll()
        navToPage(1)
    End Sub
    ''' <summary>
    ''' Walks the slots in panel order, skips them until the one named startControlName, then fills
    ''' up to amount slots from row startPositionData. Remaining labels continue on the next page
    ''' through recursion.
    ''' </summary>
    Private Sub fillFromPos(ByVal amount As Integer, ByVal startPositionData As Integer)
        Dim flag As Boolean = False
        Dim pictureCntr As Integer = 0
        Dim dataPositionCounter As Integer = startPositionData
        Dim amountFullPageFilled As Integer = 0
        Dim rw As Boolean = False
        Dim standaardLabel As New PictureBox

        For Each ctrl In pnlPage.Controls
            If Not pictureCntr = amount Then
                If ctrl.Name.Equals(startControlName) Or flag Then
                    flag = True

                    ' always starting at first picture
                    startControlName = "Picture_0"

                    If data.Tables.Count >= 1 Then
                        ' Without a license value, rows are taken by index with no wrap-around.
                        ' With one, the index wraps to row 0, so 10 rows, a start index of 8 and
                        ' an amount of 5 give rows 8, 9, 0, 1, 2.
                        If version Is Nothing OrElse version.Equals("256160813") Then
                            ctrl.image = dataImages.Item(dataPositionCounter)
                        Else
                            If Not dataPositionCounter < dataImages.Count Then
                                dataPositionCounter = 0
                            End If
                            ctrl.image = dataImages.Item(dataPositionCounter)
                        End If

                        ' Each slot's Tag holds the row index its image came from.
                        ctrl.tag = dataPositionCounter
                        dataPositionCounter += 1
                    Else
                        ' Without a data table a single label is rendered once, by the call
                        ' without a row index, and that same image goes into every filled slot.
                        If Not rw Then
                            standaardLabel.Image = generator.getLabel
                            rw = True
                        End If
                        ctrl.image = standaardLabel.Image
                    End If

                    pictureCntr += 1
                    amountFullPageFilled += 1
                End If
            End If
        Next
        ' Mono's PictureBox lets go of its image when disposed, so the label is shared first.
        standaardLabel.Dispose()

        ' Labels still to place go onto a further page. The current page is stored first. A new
        ' page is then added when viewing the last page; otherwise the view moves to the next one.
        ' For example, 12 slots and an amount of 30 fill 12, then 12, then 6 across three pages.
        If amount - amountFullPageFilled > 0 Then
            updatePage(lblPageNav.Text.Split("/")(0))

            If lblPageNav.Text.Split("/")(0).Equals(lblPageNav.Text.Split("/")(1)) Then
                addPage()
            Else
                navToPage(lblPageNav.Text.Split("/")(0) + 1)
            End If
            fillFromPos(amount - amountFullPageFilled, dataPositionCounter)
        End If

    End Sub

    ''' <summary>
    ''' Every match overwrites the previous one, so the last page with the name wins; with no match
    ''' the size fields keep their earlier values.
    ''' </summary>
    Private Sub findPage(ByVal pageToFind As String)
        For Each page In pages
            If page.Attributes("name").Value.Equals(pageToFind) Then
                pageName = pageToFind
                pageWidth = util.parseBelgianDouble(page.ChildNodes(0).InnerText)
                pageHeight = util.parseBelgianDouble(page.ChildNodes(1).InnerText)
            End If
        Next
    End Sub

    Private Sub changePaperSize()
        Dim s As New Scaler
        Dim width As Double = s.MilimetersToPixels(pageWidth, dpi)
        ' The panel becomes the page size at preview scale, for example pageWidth in millimetres
        ' converted at 40 per inch.
        Dim height As Double = s.MilimetersToPixels(pageHeight, dpi)

        pnlPage.Size = New Size(width, height)
    End Sub

    ''' <summary>
    ''' Loads the label template properties, looks up the page size and orientation, sizes the
    ''' preview panel and builds the slots. Custom pages come from a file in the pages folder named
    ''' by the label type. Other labels come from labelProperties.xml, matched by category and label
    ''' name.
    ''' </summary>
    Private Sub SetPage()
        ' Get Labelproperties from xml file
        If label.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("category").Value.Equals("Custom Pages") Then
            customPage.Load(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\pages\" + label.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("type").Value + ".xml")
            labelTemplateProperties = customPage.FirstChild
        Else
            labelTemplateProperties = util.getXmlElement(Application.StartupPath + "\Resources\labelProperties.xml", "//labels/category[@name='" + label.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("category").Value + "']/label[@name='" + label.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("type").Value + "']")
        End If

        ' find the right page property
        findPage(labelTemplateProperties.ChildNodes(0).Attributes("pagename").Value)

        ' A page orientation other than "Portrait" swaps the page dimensions and sets landscape,
        ' which printing later passes to the printer.
        If Not labelTemplateProperties.ChildNodes(0).ChildNodes(4).InnerText.Equals("Portrait") Then
            landscape = True
            Dim temp As Double = pageWidth
            pageWidth = pageHeight
            pageHeight = temp
        Else
            landscape = False
        End If

        ' change the paper size of the labels
        changePaperSize()
        ' fill the panel with labels
        fillPage()
    End Sub

    ''' <summary>
    ''' Removes the images and tags from every slot but keeps the slots.
    ''' </summary>
    Private Sub clearAll()
        For Each ctrl In pnlPage.Controls
            ctrl.image = Nothing
            ctrl.tag = ""
        Next
    End Sub

#Region "Printing"
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Dim stringEncryptor As New StringEcryptor("<ENCRYPTION_KEY>")

        Dim activationFile As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\license\activation.xml"

        ' Printing needs the activation file. Its CFPL element holds the encrypted count of labels
        ' printed so far. The optional MFPL element holds the encrypted limit, which is 5000 when
        ' MFPL is absent.
        If File.Exists(activationFile) = True Then
            Dim activationXml As New XmlDocument
            Dim activation_data As XmlElement
            activationXml.Load(activationFile)
            activation_data = activationXml.GetElementsByTagName("ActivationData")(0)
            Dim amount As XmlElement = activation_data.GetElementsByTagName("CFPL")(0)
            Dim nrLabels = Integer.Parse(stringEncryptor.DecryptData(amount.InnerText))

            Dim maxPrintedLabels As Integer = 5000
            Dim maxList As XmlNodeList = activationXml.GetElementsByTagName("MFPL")

            If maxList.Count > 0 Then
                maxPrintedLabels = Integer.Parse(stringEncryptor.DecryptData(maxList(0).InnerText))
            End If

            If nrLabels >= maxPrintedLabels Then
                frmMessagebox.showMessagebox(languagelist.Item("msgPrintLimitReached"), languagelist.Item("msgTitlePrintLimitReached"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Warns once the count reaches 80% of the limit; with a limit of 5000 the warning
                ' starts at 4000.
                If nrLabels >= maxPrintedLabels * 0.8 Then
                    frmMessagebox.showMessagebox(languagelist.Item("msgAlmostPart1") & nrLabels & languagelist.Item("msgAlmostPart2"), languagelist.Item("msgTitleAlmost"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                ' Stores the current page, because the print handler navigates through every page.
                updatePage(lblPageNav.Text.Split("/")(0))
                Dim dlgPrint As New PrintDialog
                dlgPrint.Document = printDoc
                If dlgPrint.ShowDialog() = DialogResult.OK Then

                    ' On the first print oldPrinter is filled from the dialog, so newPrinter
                    ' always ends up holding the chosen printer's name.
                    If oldPrinter Is Nothing Then oldPrinter = dlgPrint.PrinterSettings.PrinterName

                    If dlgPrint.PrinterSettings.PrinterName.Equals(oldPrinter) Then
                        newPrinter = oldPrinter
                    Else
                        newPrinter = dlgPrint.PrinterSettings.PrinterName
                    End If

                    oldPrinter = dlgPrint.PrinterSettings.PrinterName
                    printDoc.PrinterSettings = dlgPrint.PrinterSettings

                    ' using duplex for printing reset to false
                    printDoc.PrinterSettings.Duplex = False

                    ' Set orientation
                    printDoc.DefaultPageSettings.Landscape = landscape

                    ' Set document name
                    printDoc.DocumentName = "Ixmevik Labelprint"

                    ' A nonzero table count is treated as True. In that case the row count of the
                    ' first table is added; otherwise the amount box value is added. The new total
                    ' is saved before Print runs.
                    If data.Tables.Count Then
                        nrLabels += data.Tables(0).Rows.Count
                    Else
                        nrLabels += nmrAmount.Value
                    End If

                    ' write amount of printed labels in Activation.xml
                    amount.InnerText = stringEncryptor.EncryptData(nrLabels)
                    activationXml.Save(activationFile)

                    ' nmrPages is hidden by setContinuousPrintingMode, so its current value sets
                    ' the copies here.
                    If version IsNot Nothing AndAlso Not version.Equals("256160813") Then
                        printDoc.PrinterSettings.Copies = nmrPages.Value
                    End If

                    ' start printing
                    labelCounter = 0
                    ' Print raises PrintPage once per page before it returns, and pageCounter is
                    ' expected to be 1 at this point.
                    printDoc.Print()
                End If
            End If
        Else
            frmMessagebox.showMessagebox(languagelist.Item("msgPrintDenied"), languagelist.Item("msgTitlePrintDenied"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub pdoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles printDoc.PrintPage
        ' Loads the page being printed into the slots so the loop reads that page's images.
        navToPage(pageCounter)
        Dim s As New Scaler
        emptyBitmapPrinting = True

        For Each ctrl In pnlPage.Controls
            If Not ctrl.Image Is Nothing Then
                emptyBitmapPrinting = False
                ' Slot positions go from preview pixels to whole millimetres, and then to units of
                ' 100 per inch to match the print Graphics' default unit of a hundredth of an
                ' inch. The printable-area origin is subtracted because drawing starts at that
                ' corner.
                Dim posX As Integer = s.PixelsToMilimeters(ctrl.Location.X, dpi)
                Dim posY As Integer = s.PixelsToMilimeters(ctrl.Location.Y, dpi)

                posX = s.MilimetersToPixels(posX, 100) - e.PageSettings.PrintableArea.X + xAsDelta
                posY = s.MilimetersToPixels(posY, 100) - e.PageSettings.PrintableArea.Y - yAsDelta

                ' At the image's own resolution, as GDI+ draws it; libgdiplus would take a pixel a unit.
                e.Graphics.DrawImage(ctrl.Image, posX, posY, ctrl.Image.Width * 100.0F / ctrl.Image.HorizontalResolution, ctrl.Image.Height * 100.0F / ctrl.Image.VerticalResolution)
                labelCounter += 1
            End If
        Next

        ' More pages follow while pageCounter is at or below the total shown in lblPageNav. After
        ' the last page the counter goes back to 1, so the next job starts at page 1.
        pageCounter += 1

        If pageCounter <= CType(lblPageNav.Text.Split("/")(1), Double) Then
            e.HasMorePages = True
            pageChanged = True
        Else
            imageToBePrinted = Nothing
            pageCounter = 1
            pageChanged = False
            e.HasMorePages = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Hides the copies controls, shows start and amount for a license value other than Nothing or
    ''' "256160813" with data present, and fills every row starting at the first slot. It then
    ''' stores the page left in the panel and shows page 1.
    ''' </summary>
    Private Sub setContinuousPrintingMode()
        nmrPages.Visible = False
        lblPages.Visible = False

        If version IsNot Nothing AndAlso Not version.Equals("256160813") Then
            If Not data.Tables.Count < 1 Then
                nmrAmount.Visible = True
                lblAmount.Visible = True
                nmrStart.Visible = True
                lblStart.Visible = True
            End If
        End If

        If data.Tables.Count >= 1 Then
            startControlName = "Picture_0"
            fillFromPos(data.Tables(0).Rows.Count, 0)
        End If

        updatePage(Integer.Parse(lblPageNav.Text.Split("/")(0)))
        navToPage(1)
    End Sub

    ''' <summary>
    ''' Stores the panel's images as a new page only when at least one slot holds an image. It then
    ''' clears the slots and shows the new page number, which updatePage later overwrites with that
    ''' page's actual contents.
    ''' </summary>
    Private Sub addPage()
        Dim page As New Hashtable

        For Each ctrl In pnlPage.Controls
            If Not ctrl.image Is Nothing Then
                page.Add(ctrl.name, ctrl.image)
            End If
        Next

        If page.Count Then
            amountOfPages += 1
            printPages.Add(amountOfPages, page)
        End If

        clearAll()
        changePageNumber(amountOfPages)
    End Sub

    ''' <summary>
    ''' Returns to one empty stored page with the label reading "1/1".
    ''' </summary>
    Private Sub resetPages()
        navToPage(1)
        amountOfPages = 1
        printPages.Clear()
        printPages.Add(amountOfPages, New Hashtable)
        lblPageNav.Text = "1/1"
    End Sub

#Region "Page Navigation"
    ''' <summary>
    ''' Clears the slots, then loads the stored page with this number if there is one. A page that
    ''' is not stored shows as empty slots, but the label still shows the number.
    ''' </summary>
    Private Sub navToPage(ByVal pageNumber As Integer)
        clearAll()
        For Each key As Integer In printPages.Keys
            If key = pageNumber Then
                showPage(printPages(key))
            End If
        Next

        changePageNumber(pageNumber)
    End Sub

    Private Sub changePageNumber(ByVal pageNumber As Integer)
        lblPageNav.Text = pageNumber & "/" & amountOfPages
    End Sub

    ''' <summary>
    ''' Places each stored image in the slot with the same name; slots without a stored image stay
    ''' empty.
    ''' </summary>
    Private Sub showPage(ByVal page As Hashtable)
        For Each ctrl In pnlPage.Controls
            For Each key In page.Keys
                If ctrl.name.Equals(key) Then
                    ctrl.image = page.Item(key)
                End If
            Next
        Next
    End Sub

    Private Sub btnNextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
        ' Current and total pages are parsed back out of the "current/total" label text.
        Dim cur As Integer = lblPageNav.Text.Split("/")(0)
        Dim max As Integer = lblPageNav.Text.Split("/")(1)

        If cur < max Then
            ' Stores the panel's images under the current page before moving away, so navigating
            ' keeps them.
            updatePage(cur)
            navToPage(lblPageNav.Text.Split("/")(0) + 1)
        End If
    End Sub

    Private Sub btnPrevPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevPage.Click
        If Not lblPageNav.Text.Split("/")(0).Equals("1") Then
            updatePage(lblPageNav.Text.Split("/")(0))
            ' The label text minus 1 is converted implicitly to a number for the previous page.
            navToPage(lblPageNav.Text.Split("/")(0) - 1)
        End If
    End Sub
#End Region

#Region "Navigating"
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        ' Goes back by opening the form for the recorded step; any other step value does nothing.
        Select Case previousStep
            Case "2"
                util.SwitchForms(New frmWizardSt2(labelFilePath), Me)
            Case "3"
                util.SwitchForms(New frmWizardSt3(labelFilePath, data), Me)
            Case "3b"
                util.SwitchForms(New frmWizardSt3b(labelFilePath), Me)

        End Select
    End Sub
#End Region

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        Dim labelDoc As New XmlDocument
        labelDoc.Load(labelFilePath)


        Dim dataLink As XmlElement = labelDoc.GetElementsByTagName("DataLinkInfo")(0)
        ' The first attribute of DataLinkInfo holds the connection type as an integer. Only the
        ' Excel type is saved; its link text lies under the data folder and is split on a comma
        ' into the two arguments of the save call.
        Dim connectionType As Constants.Connections = Integer.Parse(dataLink.Attributes(0).Value)

        Dim path As String
        If connectionType = Constants.Connections.Excell Then
            path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\data\" + dataLink.FirstChild.InnerText
        Else
            path = dataLink.FirstChild.InnerText
        End If

        Dim dataGen As New DataSetGenerator

        Select Case connectionType
            Case Constants.Connections.Excell
                dataGen.saveDatasetToExcel(path.Split(",")(0), path.Split(",")(1), data)
                frmMessagebox.showMessagebox("Data saved in Excel!", "Succes", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case Else
                frmMessagebox.showMessagebox("Only save to excel supported at the moment. Please use an excel datalink in your label")
        End Select
    End Sub

    Private Sub updatePage(ByVal pageNumber As Integer)
        ' Replaces the stored entry for this page with the images the slots hold now.
        printPages.Remove(pageNumber)
        Dim page As New Hashtable

        For Each ctrl In pnlPage.Controls
            If Not ctrl.image Is Nothing Then
                page.Add(ctrl.name, ctrl.image)
            End If
        Next

        printPages.Add(pageNumber, page)
    End Sub

#Region "numericUpDown handlers"
    Private Sub nmrStart_KeyUp(sender As Object, e As KeyEventArgs) Handles nmrStart.KeyUp
        ' KeyValue is an Integer, so this check passes for every key.
        If IsNumeric(e.KeyValue) Then
            nmrStart.Focus()
        End If
    End Sub

    Private Sub nmrStart_ValueChanged(sender As Object, e As EventArgs) Handles nmrStart.ValueChanged
        Try
            ' nmrAmount.Maximum moves by exactly one on each change, down when the start rises and
            ' up when it falls.
            If oldValue < nmrStart.Value Then
                nmrAmount.Maximum -= 1
            Else
                nmrAmount.Maximum += 1
            End If

            oldValue = nmrStart.Value

            ' After Load, changing the start goes back to page 1, shrinks the stored pages if
            ' fewer are needed, and fills the amount again from the new start row.
            If Not initializing Then
                navToPage(1)
                clearAll()
                checkCorrectNumberPages()
                fillFromPos(nmrAmount.Value, nmrStart.Value - 1)
            End If

        Catch ex As Exception
            Logger.log(ex, "Error")
        End Try
    End Sub

    Private Sub nmrAmount_KeyUp(sender As Object, e As KeyEventArgs) Handles nmrAmount.KeyUp
        If IsNumeric(e.KeyValue) Then
            nmrAmount.Focus()
        End If
    End Sub

    Private Sub nmrAmount_ValueChanged(sender As Object, e As EventArgs) Handles nmrAmount.ValueChanged
        ' Same refill as for the start value, here triggered by a new amount.
        If Not initializing Then
            checkCorrectNumberPages()
            navToPage(1)
            clearAll()
            fillFromPos(nmrAmount.Value, nmrStart.Value - 1)
        End If
    End Sub

    Private Sub checkCorrectNumberPages()
        ' Pages needed is amount divided by the slot count, rounded up; for example, 25 labels in
        ' 12 slots need 3 pages. When fewer pages are needed than exist, they are cut back to one,
        ' and fillFromPos adds pages again as it fills.
        Dim newAmountPages As Integer = CType(Math.Ceiling(CType(nmrAmount.Value / pnlPage.Controls.Count, Decimal)), Integer)
        If newAmountPages < amountOfPages Then
            resetPages()
        End If
    End Sub

#End Region
End Class
