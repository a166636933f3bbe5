Imports ClosedXML.Excel

''' <summary>
''' The print wizard, the label generator, printer alignment and the master editor, opened
''' directly as frmMain opens them once the licence check passes.
''' </summary>
Public Class WizardTests
    Implements IDisposable

    Private ReadOnly workbook As String = Documents & "/data/wizard-items.xlsx"
    Private ReadOnly label As String = Documents & "\labels\WizardTest.lp"

    ''' <summary>
    ''' A label whose text shows the Code column of a sheet, made in the editor.
    ''' </summary>
    Public Sub New()
        Using book As New XLWorkbook()
            Dim sheet = book.AddWorksheet("Items")
            sheet.Cell(1, 1).Value = "Code"
            sheet.Cell(2, 1).Value = "A12"
            sheet.Cell(3, 1).Value = "B34"
            book.SaveAs(workbook)
        End Using
        Run(Sub()
                Dim editor As frmLabelEditor = NewEditor()
                Answering(DialogResult.OK, Sub() editor.btnImport.PerformClick(), Sub(f)
                                                                                       CType(f, frmImportDialog).txtServer.Text = workbook
                                                                                       CType(f, frmImportDialog).btnOk.PerformClick()
                                                                                   End Sub)
                Answering(DialogResult.OK, Sub() editor.btnText.PerformClick())
                Handle(editor, "pnlLabel_MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 38, 19, 0))
                editor.btnSelectAll.PerformClick()
                editor.tsmiQuickLinkSelector.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Code").PerformClick()
                editor.GetType().GetMethod("save", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {label})
                editor.Dispose()
            End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(AddressOf CloseChildren)
        IO.File.Delete(label)
        IO.File.Delete(workbook)
    End Sub

    ''' <summary>
    ''' From step 1 to step 2 with the label chosen in the tree.
    ''' </summary>
    Private Function StepTwo() As frmWizardSt2
        Dim wizard As New frmWizard
        Run(Sub()
                wizard.MdiParent = Main
                wizard.Show()
                wizard.tvManager.SelectedNode = wizard.tvManager.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "WizardTest.lp")
                Handle(wizard, "Next_Click")
            End Sub)
        Return OpenChild(Of frmWizardSt2)()
    End Function

    <Fact>
    Public Sub EnteredRowsBecomeAPreviewAndGoBackToExcel()
        Dim st4 As frmWizardSt4 = Nothing
        Run(Sub()
                Dim st2 As frmWizardSt2 = StepTwo()
                st2.rdbNewData.Checked = True
                Handle(st2, "lblNext_Click")
                Dim st3 As frmWizardSt3 = OpenChild(Of frmWizardSt3)()
                Dim rows As DataTable = st3.dgvData.DataSource
                Assert.Equal({"Code"}, rows.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
                rows.Rows.Add("E90")
                rows.Rows.Add("F12")
                Handle(st3, "osNext_Click")
                st4 = OpenChild(Of frmWizardSt4)()
                Dim filled = st4.pnlPage.Controls.OfType(Of PictureBox)().Where(Function(p) p.Image IsNot Nothing).ToList()
                Assert.Equal(2, filled.Count)
                Assert.Equal(24, st4.pnlPage.Controls.Count)
            End Sub)
        Dim seen = Answering(DialogResult.OK, Sub() st4.btnSave.PerformClick())
        Assert.Equal({"Data saved in Excel!"}, seen)
        Using book As New XLWorkbook(workbook)
            Assert.Equal({"A12", "B34", "E90", "F12"}, Enumerable.Range(2, 4).Select(Function(r) book.Worksheet("Items").Cell(r, 1).GetString()))
        End Using
    End Sub

    <Fact>
    Public Sub RowsPickedFromTheLinkedSheetBecomeAPreview()
        Run(Sub()
                Dim st2 As frmWizardSt2 = StepTwo()
                st2.rdbSelectData.Checked = True
                Handle(st2, "lblNext_Click")
                Dim st3b As frmWizardSt3b = OpenChild(Of frmWizardSt3b)()
                Assert.Equal(2, st3b.dgvDataToSelectFrom.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
                st3b.dgvDataToSelectFrom.ClearSelection()
                st3b.dgvDataToSelectFrom.Rows(1).Selected = True
                st3b.btnAdd.PerformClick()
                Handle(st3b, "osNext_Click")
                Dim st4 As frmWizardSt4 = OpenChild(Of frmWizardSt4)()
                Assert.Equal(1, st4.pnlPage.Controls.OfType(Of PictureBox)().Count(Function(p) p.Image IsNot Nothing))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheGeneratorDrawsEachRowIntoTheLabelAt600Dpi()
        Dim rows As New DataSet
        rows.Tables.Add().Columns.Add("Code")
        rows.Tables(0).Rows.Add("I")
        rows.Tables(0).Rows.Add("WWWWWW")
        Dim generator As New LabelGenerator(label, rows, 600)
        Dim dark = Function(image As Bitmap) Enumerable.Range(0, image.Width \ 3).Sum(Function(x) Enumerable.Range(0, image.Height \ 3).Count(Function(y) image.GetPixel(x * 3, y * 3).GetBrightness() < 0.5))
        Dim first As Bitmap = generator.getLabel(0)
        Assert.Equal(New Size(1654, 874), first.Size)
        Assert.True(dark(generator.getLabel(1)) > 3 * dark(first))
        ' fitted into 35 x 30 mm in its own proportions: half its 70 x 37 mm
        Assert.Equal(New Size(827, 437), generator.getLabelOfSize(35, 30).Size)
    End Sub

    <Fact>
    Public Sub TheGeneratorScalesATextAtTheLeftEdgeDown()
        Dim edge As String = Documents & "\labels\EdgeTest.lp"
        Run(Sub()
                Dim editor As frmLabelEditor = NewEditor()
                Answering(DialogResult.OK, Sub() editor.btnText.PerformClick())
                Handle(editor, "pnlLabel_MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 40, 0))
                editor.GetType().GetMethod("save", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {edge})
                editor.Dispose()
            End Sub)
        Try
            Dim generator As New LabelGenerator(edge, Nothing, 600)
            Assert.Equal(New Point(0, 260), generator.loadLabel(edge, Nothing).Controls.OfType(Of TurnableLabel)().Single().Location)
        Finally
            IO.File.Delete(edge)
        End Try
    End Sub

    ''' <summary>
    ''' The PDFs that CUPS-PDF has written into ~/PDF (the home /etc/passwd gives the user, whatever HOME says).
    ''' </summary>
    Private Shared Function Pdfs() As String()
        Dim folder As String = (From line In File.ReadAllLines("/etc/passwd") Where line.StartsWith(Environment.UserName & ":")).First().Split(":"c)(5) & "/PDF"
        Return If(Directory.Exists(folder), Directory.GetFiles(folder, "*.pdf"), {})
    End Function

    Private Shared Function PdfCount() As Integer
        Return Pdfs().Length
    End Function

    Private Shared Function Tool(ByVal name As String, ByVal arguments As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo(name, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Private Shared Function PrintedPdf(ByVal before As Integer) As Boolean
        For i As Integer = 1 To 60
            If PdfCount() > before Then Return True
            Threading.Thread.Sleep(500)
        Next
        Return False
    End Function

    <Fact>
    Public Sub PrintingIsRefusedWithoutActivationAndPrintsToThePdfQueueBehindIt()
        Dim st4 As frmWizardSt4 = Nothing
        Dim rows As New DataSet
        rows.Tables.Add().Columns.Add("Code")
        rows.Tables(0).Rows.Add("PRINTED")
        Run(Sub()
                st4 = New frmWizardSt4(label, rows, "2")
                st4.MdiParent = Main
                st4.Show()
            End Sub)
        Dim seen = Answering(DialogResult.OK, Sub() st4.btnPrint.PerformClick())
        Assert.Equal({Words("frmWizardSt4")("msgPrintDenied")}, seen)
        Dim before As Integer = PdfCount()
        Run(Sub()
                Dim document As Printing.PrintDocument = GetType(frmWizardSt4).GetField("_printDoc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(st4)
                document.PrinterSettings.PrinterName = "PDF"
                document.DocumentName = "Ixmevik Labelprint"
                document.Print()
            End Sub)
        Assert.True(PrintedPdf(before))
    End Sub

    ''' <summary>
    ''' A label with a text and a barcode, made in the editor, handed on by its Print, and three of
    ''' it put on the sheet by a click on the first place; the print behind the activation check
    ''' lands them in the PDF. The labels are printed as pictures, so pdftotext finds no text:
    ''' the page is rendered (pdftoppm), its text read by tesseract and its barcodes by ZXing.
    ''' </summary>
    <Theory>
    <InlineData("70x37")>
    <InlineData("105x74")>
    Public Sub ThreeLabelsWithTextAndBarcodeLandInThePdf(ByVal size As String)
        Dim st4 As frmWizardSt4 = Nothing
        Dim editor As frmLabelEditor = Nothing
        Run(Sub()
                editor = NewEditor()
                editor.newLabel("Sheet Labels", size)
                Answering(DialogResult.OK, Sub() editor.btnAddBarcode.PerformClick(), Sub(f)
                                                                                         CType(f, frmBarcodeGenerator).cboType.SelectedItem = "CODE128"
                                                                                         CType(f, frmBarcodeGenerator).txtContent.Text = "LP-2024-0042"
                                                                                         CType(f, frmBarcodeGenerator).btnOk.PerformClick()
                                                                                     End Sub)
                Dim barcode As PictureBox = editor.pnlLabel.Controls.OfType(Of PictureBox)().Single(Function(p) CStr(p.Tag).Contains("|barcode|"))
                editor.GetType().GetMethod("addOrRemoveObjectToSelection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {barcode})
                editor.txtWidth.Text = "60"
                editor.resizeWidthOfSelectedControls()
                Answering(DialogResult.OK, Sub() editor.btnText.PerformClick())
                Handle(editor, "pnlLabel_MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 20, 110, 0))
                Dim text As TurnableLabel = editor.pnlLabel.Controls.OfType(Of TurnableLabel)().Single()
                Answering(DialogResult.OK, Sub() editor.GetType().GetMethod("label_DoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {text, EventArgs.Empty}),
                          Sub(f) f.Controls.OfType(Of TextBox)().Single().Text = "SHELF")
                editor.GetType().GetMethod("save", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {label})
                editor.btnPrint.PerformClick()
                st4 = OpenChild(Of frmWizardSt4)()
            End Sub)
        Answering(DialogResult.OK, Sub() GetType(frmWizardSt4).GetMethod("labelMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(st4, {st4.pnlPage.Controls("Picture_0"), EventArgs.Empty}),
                  Sub(f) f.Controls.OfType(Of TextBox)().Single().Text = "3")
        Dim before As String() = Pdfs()
        Dim places As List(Of Rectangle) = Nothing
        Run(Sub()
                ' The places filled on the 40 dpi sheet, at the 300 dpi that the page is rendered at.
                places = st4.pnlPage.Controls.OfType(Of PictureBox)().Where(Function(p) p.Image IsNot Nothing).Select(Function(p) New Rectangle(p.Left * 15 \ 2, p.Top * 15 \ 2, p.Width * 15 \ 2, p.Height * 15 \ 2)).ToList()
                Assert.Equal(3, places.Count)
                Dim document As Printing.PrintDocument = GetType(frmWizardSt4).GetField("_printDoc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(st4)
                document.PrinterSettings.PrinterName = "PDF"
                document.Print()
                editor.Dispose()
            End Sub)
        ' Other prints may land in the folder too: this one is the new PDF with three pictures.
        Dim pdf As String = Nothing
        For i As Integer = 1 To 60
            pdf = Pdfs().Except(before).FirstOrDefault(Function(f) Tool("pdfimages", "-list " & f).Split(ControlChars.Lf).Count(Function(l) l.Contains(" image ")) = 3)
            If pdf IsNot Nothing Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(pdf)
        Dim page As String = Path.GetTempFileName()
        Tool("pdftoppm", "-r 300 -png -singlefile " & pdf & " " & page)
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(Tool("tesseract", page & ".png -"), "SHELF").Count)
        Using sheet As New Bitmap(page & ".png")
            Dim reader As New ZXing.BarcodeReader
            Assert.Equal({"LP-2024-0042", "LP-2024-0042", "LP-2024-0042"}, places.Select(Function(r) reader.Decode(sheet.Clone(Rectangle.Intersect(r, New Rectangle(Point.Empty, sheet.Size)), sheet.PixelFormat))?.Text))
        End Using
        File.Delete(page)
        File.Delete(page & ".png")
    End Sub

    <Fact>
    Public Sub AlignPrinterSavesItsOffsetsAndPrintsTheCrosshairPage()
        Dim util As New Utilities
        util.EditXml("0", "xAsDelta")
        util.EditXml("0", "yAsDelta")
        Run(Sub()
                Dim align As New frmAlignPrinter With {.MdiParent = Main}
                align.Show()
                For i As Integer = 1 To 3
                    align.btnRight.PerformClick()
                Next
                align.btnUp.PerformClick()
                align.btnOk.PerformClick()
            End Sub)
        Assert.Equal("3", util.readXmlValue(Documents & "\settings\Settings.xml", "//settings/xAsDelta"))
        Assert.Equal("1", util.readXmlValue(Documents & "\settings\Settings.xml", "//settings/yAsDelta"))
        Dim before As Integer = PdfCount()
        Dim again As frmAlignPrinter = Nothing
        Run(Sub()
                again = New frmAlignPrinter With {.MdiParent = Main}
                again.Show()
                Assert.Equal("X=3, Y=1", again.lblValues.Text)
                Dim document As Printing.PrintDocument = GetType(frmAlignPrinter).GetField("_printDocument", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(again)
                document.PrinterSettings.PrinterName = "PDF"
            End Sub)
        Dim seen = Answering(DialogResult.OK, Sub() again.btnTest.PerformClick())
        Assert.Single(seen)
        Assert.True(PrintedPdf(before))
        util.EditXml("0", "xAsDelta")
        util.EditXml("0", "yAsDelta")
    End Sub

    <Fact>
    Public Sub AlignPrinterShowsAndPrintsAnOffsetUpWhereUpLeftIt()
        Dim util As New Utilities
        util.EditXml("0", "yAsDelta")
        Run(Sub()
                Dim align As New frmAlignPrinter With {.MdiParent = Main}
                align.Show()
                align.btnUp.PerformClick()
                align.btnUp.PerformClick()
                Dim moved As Point = align.pnlPage.Location
                align.btnOk.PerformClick()
                Dim again As New frmAlignPrinter With {.MdiParent = Main}
                again.Show()
                Assert.Equal(moved, again.pnlPage.Location)
                ' The crosshair's horizontal line, 100 pixels right of the page centre.
                Dim x As Integer = New Scaler().MilimetersToPixels(210, 100) / 2 + 100
                Dim y As Integer = New Scaler().MilimetersToPixels(297, 100) / 2
                Using page As New Bitmap(850, 1200), g As Graphics = Graphics.FromImage(page)
                    g.Clear(Color.White)
                    Handle(again, "pdoc_PrintPage", New Printing.PrintPageEventArgs(g, Rectangle.Empty, Rectangle.Empty, New Printing.PageSettings()))
                    Assert.Equal({Color.Black.ToArgb(), Color.White.ToArgb()}, {page.GetPixel(x, y - 2).ToArgb(), page.GetPixel(x, y + 2).ToArgb()})
                End Using
                again.Close()
            End Sub)
        util.EditXml("0", "yAsDelta")
    End Sub

    <Fact>
    Public Sub MasterEditorSavesAPageDesign()
        Dim page As String = Documents & "/pages/MasterTest.xml"
        Dim master As frmMasterEditor = Nothing
        Run(Sub()
                master = New frmMasterEditor With {.MdiParent = Main}
                master.Show()
            End Sub)
        Dim seen = Answering(DialogResult.OK, Sub() master.btnSave.PerformClick(), Sub(f) f.Controls.OfType(Of TextBox)().First().Text = "MasterTest")
        Try
            Assert.Equal(Words("frmMasterEditor")("msgSaved"), seen.Last())
            Dim util As New Utilities
            Assert.Equal("A4", util.getXmlElement(page, "//page/pagetype").GetAttribute("pagename"))
            Assert.Equal("Custom", util.getXmlElement(page, "//page/labeltype").GetAttribute("labelname"))
        Finally
            IO.File.Delete(page)
        End Try
    End Sub

    <Fact>
    Public Sub ManyRowsFillSeveralSheetsToBrowse()
        Dim rows As New DataSet
        rows.Tables.Add().Columns.Add("Code")
        For i As Integer = 1 To 30
            rows.Tables(0).Rows.Add("R" & i)
        Next
        Run(Sub()
                Dim st4 As New frmWizardSt4(label, rows, "3") With {.MdiParent = Main}
                st4.Show()
                Assert.Equal("1/2", st4.lblPageNav.Text)
                Assert.Equal(24, st4.pnlPage.Controls.OfType(Of PictureBox)().Count(Function(p) p.Image IsNot Nothing))
                st4.btnNextPage.PerformClick()
                Assert.Equal("2/2", st4.lblPageNav.Text)
                Assert.Equal(6, st4.pnlPage.Controls.OfType(Of PictureBox)().Count(Function(p) p.Image IsNot Nothing))
                st4.btnPrevPage.PerformClick()
                Assert.Equal("1/2", st4.lblPageNav.Text)
                ' A click on the fourth place starts the rows there; the amount (shown with a licence) limits them.
                Dim filled = Function() st4.pnlPage.Controls.OfType(Of PictureBox)().Where(Function(p) p.Image IsNot Nothing).Select(Function(p) p.Name).ToList()
                GetType(frmWizardSt4).GetMethod("labelMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(st4, {st4.pnlPage.Controls("Picture_3"), EventArgs.Empty})
                Assert.Equal(21, filled().Count)
                Assert.Equal("Picture_3", filled().First())
                st4.nmrAmount.Value = 5
                Assert.Equal({"Picture_0", "Picture_1", "Picture_2", "Picture_3", "Picture_4"}, filled())
            End Sub)
    End Sub
End Class
