Imports System.Reflection
Imports Microsoft.VisualBasic.PowerPacks

''' <summary>
''' The label editor, created directly as frmMain creates it once the licence check passes.
''' </summary>
Public Class EditorTests
    Implements IDisposable

    Private editor As frmLabelEditor

    Public Sub New()
        Run(Sub() editor = NewEditor())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub() editor.Dispose())
    End Sub

    ''' <summary>
    ''' The label's own objects in the order they were added, without fold lines, handles and
    ''' selection lines.
    ''' </summary>
    Private Function Objects() As List(Of Control)
        Return editor.pnlLabel.Controls.Cast(Of Control)().Where(Function(c) (TypeOf c Is PictureBox Or TypeOf c Is TurnableLabel Or TypeOf c Is ShapeContainer) And Not c.Name Like "horizontal#" And Not c.Name Like "vertical#").Reverse().ToList()
    End Function

    Private Sub Invoke(ByVal method As String, ParamArray args() As Object)
        Dim found = GetType(frmLabelEditor).GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).First(Function(m) m.Name = method And m.GetParameters().Length = args.Length)
        found.Invoke(editor, args)
    End Sub

    ''' <summary>
    ''' Presses on c and drags it by (dx, dy) with the mouse.
    ''' </summary>
    Private Sub Drag(ByVal c As Control, ByVal dx As Integer, ByVal dy As Integer)
        Dim start As Point = c.PointToScreen(New Point(2, 2))
        Cursor.Position = start
        Invoke("Shape_MouseDown", c, New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0))
        Cursor.Position = start + New Size(dx, dy)
        Invoke("Shape_MouseMove", c, New MouseEventArgs(MouseButtons.Left, 0, 2 + dx, 2 + dy, 0))
        Invoke("Shape_MouseUp", c, New MouseEventArgs(MouseButtons.Left, 1, 2 + dx, 2 + dy, 0))
    End Sub

    Private Sub AddText(ByVal at As Point)
        Answering(DialogResult.OK, Sub() editor.btnText.PerformClick())
        Invoke("pnlLabel_MouseDown", editor.pnlLabel, New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0))
    End Sub

    Private Sub AddBarcode(ByVal type As String, ByVal content As String)
        Answering(DialogResult.OK, Sub() editor.btnAddBarcode.PerformClick(), Sub(f)
                                                                                 Dim dialog As frmBarcodeGenerator = f
                                                                                 dialog.cboType.SelectedItem = type
                                                                                 dialog.txtContent.Text = content
                                                                                 dialog.btnOk.PerformClick()
                                                                             End Sub)
    End Sub

    <Fact>
    Public Sub NewLabelComesFromTheChooser()
        Dim seen = Answering(DialogResult.OK, Sub() editor.btnNew.PerformClick(), Sub(f)
                                                                                       Dim chooser As frmLabelChooserDialog = f
                                                                                       chooser.cboLabel.SelectedItem = "105x74"
                                                                                   End Sub)
        Assert.Equal({"frmLabelChooserDialog"}, seen)
        Run(Sub()
                Assert.Equal("105x74", editor.labelType)
                Assert.Equal(New Size(397, 280), editor.pnlLabel.Size)
                Assert.Equal("105x74", editor.lblLabelName.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub AddsEachKindOfObjectAndUndoesIt()
        Dim logo As String = Path.GetTempFileName() & ".png"
        Dim bmp As New Bitmap(30, 20)
        bmp.Save(logo)
        Run(Sub()
                AddText(New Point(5, 5))
                Answering(DialogResult.OK, Sub() editor.btnAddImage.PerformClick(), Sub(f) CType(f, frmLabelPicChooser).btnOk.PerformClick())
                Answering(DialogResult.OK, Sub() editor.btnAddLogo.PerformClick(), Sub(f)
                                                                                        CType(f, frmNewImageDialog).txtPath.Text = logo
                                                                                        CType(f, frmNewImageDialog).btnOk.PerformClick()
                                                                                    End Sub)
                AddBarcode("CODE128", "ABC-123")
                AddBarcode("QR", "https://label.example/1")
                Answering(DialogResult.OK, Sub() editor.btnDrawLine.PerformClick(), Sub(f)
                                                                                         CType(f, LineDialog).cboSize.SelectedItem = 3
                                                                                         CType(f, LineDialog).btnOk.PerformClick()
                                                                                     End Sub)
                Dim kinds = Objects().Select(Function(c) If(TypeOf c Is PictureBox, CStr(c.Tag).Split("|")(2), c.GetType().Name)).ToList()
                Assert.Equal({"TurnableLabel", "Label", "Custom", "barcode", "QR", "ShapeContainer"}, kinds)
                Assert.Equal("Text", Objects()(0).Text)
                Assert.Equal(3, CType(CType(Objects()(5), ShapeContainer).Shapes(0), LineShape).BorderWidth)
                For i As Integer = 6 To 1 Step -1
                    editor.btnUndo.PerformClick()
                    Assert.Equal(i - 1, Objects().Count)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub SelectsMovesAndResizesWithUndo()
        Run(Sub()
                AddText(New Point(10, 10))
                Dim text As Control = Objects()(0)
                Drag(text, 30, 20)
                Assert.Equal(New Point(40, 30), text.Location)
                Assert.True(editor.btnDelete.Enabled)
                editor.btnRight.PerformClick()
                editor.btnDown.PerformClick()
                Assert.Equal(New Point(44, 34), text.Location)
                editor.txtWidth.Text = "20"
                editor.resizeWidthOfSelectedControls()
                Assert.Equal(76, text.Width)
                editor.btnUndo.PerformClick()
                Assert.NotEqual(76, text.Width)
                editor.btnUndo.PerformClick()
                editor.btnUndo.PerformClick()
                editor.btnUndo.PerformClick()
                Assert.Equal(New Point(10, 10), text.Location)
            End Sub)
    End Sub

    <Fact>
    Public Sub AWidthTypedForALineRunsAlongItsLength()
        Run(Sub()
                Answering(DialogResult.OK, Sub() editor.btnDrawLine.PerformClick(), Sub(f) CType(f, LineDialog).btnOk.PerformClick())
                Dim line As LineShape = CType(CType(Objects()(0), ShapeContainer).Shapes(0), LineShape)
                line.EndPoint = New Point(40, 30)
                Invoke("addOrRemoveObjectToSelection", Objects()(0))
                editor.txtWidth.Text = "20"
                editor.resizeWidthOfSelectedControls()
                Assert.Equal(New Point(76, 30), line.EndPoint)
            End Sub)
    End Sub

    <Fact>
    Public Sub ATextTurnedAQuarterIsDrawnInsideItsImage()
        Run(Sub()
                Dim text As New TurnableLabel With {.Size = New Size(20, 100)}
                text.Text = "WWWW"
                text.rotationAngle = 90
                Using image As Bitmap = text.DrawAsImage()
                    Assert.True(Enumerable.Range(image.Width \ 2, image.Width \ 2).Any(Function(x) Enumerable.Range(0, image.Height).Any(Function(y) image.GetPixel(x, y).A > 0)))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub AlignsToEachOtherAndToTheLabelEdges()
        Run(Sub()
                AddText(New Point(10, 10))
                AddText(New Point(60, 50))
                Dim first As Control = Objects()(0), second As Control = Objects()(1)
                Drag(first, 0, 0)
                Invoke("addOrRemoveObjectToSelection", second)
                editor.btnToTop.PerformClick()
                Assert.Equal(first.Top, second.Top)
                editor.btnAlignLeft.PerformClick()
                Assert.Equal(first.Left, second.Left)
                editor.btnAlignRight.PerformClick()
                Assert.Equal(first.Right, second.Right)
                editor.btnToBottom.PerformClick()
                Assert.Equal(first.Bottom, second.Bottom)
                editor.btnToVerticalCenter.PerformClick()
                editor.btnAlignHorizontalCenter.PerformClick()
                Assert.Equal(first.Top + first.Height \ 2, second.Top + second.Height \ 2, 1)
                Invoke("pnlLabel_MouseDown", editor.pnlLabel, New MouseEventArgs(MouseButtons.Left, 1, 200, 130, 0))
                Drag(first, 0, 0)
                editor.tsmiRight.PerformClick()
                Assert.Equal(editor.pnlLabel.Width - 2, first.Right)
                editor.tsmiTop.PerformClick()
                Assert.Equal(2, first.Top)
            End Sub)
    End Sub
    <Fact>
    Public Sub GroupsAndStacksObjects()
        Run(Sub()
                AddText(New Point(10, 10))
                AddText(New Point(60, 50))
                AddText(New Point(120, 80))
                Dim texts = Objects()
                Drag(texts(0), 0, 0)
                Invoke("addOrRemoveObjectToSelection", texts(1))
                editor.btnGroup.PerformClick()
                Invoke("pnlLabel_MouseDown", editor.pnlLabel, New MouseEventArgs(MouseButtons.Left, 1, 200, 130, 0))
                Drag(texts(0), 5, 5)
                Assert.Equal({New Point(15, 15), New Point(65, 55), New Point(120, 80)}, texts.Select(Function(t) t.Location))
                editor.btnToBack.PerformClick()
                Assert.Equal(texts(2), Objects()(2))
                editor.btnToFront.PerformClick()
                Assert.Equal(texts(2), Objects()(0))
                editor.btnUngroup.PerformClick()
                Drag(texts(1), 5, 5)
                Assert.Equal({New Point(15, 15), New Point(70, 60)}, texts.Take(2).Select(Function(t) t.Location))
            End Sub)
    End Sub

    <Fact>
    Public Sub RotatesStylesAndColoursTexts()
        Run(Sub()
                AddText(New Point(10, 10))
                Dim text As TurnableLabel = Objects()(0)
                Dim size As Size = text.Size
                Drag(text, 0, 0)
                editor.btnTurnRight.PerformClick()
                Assert.Equal(90D, text.rotationAngle)
                Assert.Equal(New Size(size.Height, size.Width), text.Size)
                editor.btnBold.PerformClick()
                editor.btnItalic.PerformClick()
                editor.btnUnderline.PerformClick()
                editor.btnStrikeOut.PerformClick()
                Assert.Equal(FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline Or FontStyle.Strikeout, text.Font.Style)
                editor.cboFontSize.SelectedItem = 20
                Assert.Equal(20.0F, text.Font.Size)
                editor.cboFontFamily.SelectedItem = editor.cboFontFamily.Items(0)
                Assert.Equal(editor.cboFontFamily.Items(0), text.Font.FontFamily.Name)
                Answering(DialogResult.OK, Sub() editor.btnForeColor.PerformClick(), Sub(f) editor.dlgForeColor.Color = Color.Red)
                Assert.Equal(Color.Red.ToArgb(), text.ForeColor.ToArgb())
                Answering(DialogResult.OK, Sub() editor.btnBackColor.PerformClick(), Sub(f) editor.dlgColor.Color = Color.Yellow)
                Assert.Equal(Color.Yellow.ToArgb(), editor.pnlLabel.BackColor.ToArgb())
                For Each undone In {"color", "family", "size", "strike", "underline", "italic", "bold"}
                    editor.btnUndo.PerformClick()
                Next
                Assert.Equal(FontStyle.Regular, text.Font.Style)
                Assert.NotEqual(Color.Red.ToArgb(), text.ForeColor.ToArgb())
                editor.btnUndo.PerformClick()
                Assert.Equal(0D, text.rotationAngle)
            End Sub)
    End Sub

    <Fact>
    Public Sub FoldLinesAndDataGridSwitchOnAndOff()
        Run(Sub()
                editor.btnHorizontalFoldLines.PerformClick()
                editor.btnVerticalFolding.PerformClick()
                Assert.Equal(4, editor.pnlLabel.Controls.Cast(Of Control)().Count(Function(c) c.Name Like "horizontal#" Or c.Name Like "vertical#"))
                editor.btnHorizontalFoldLines.PerformClick()
                Assert.Equal(2, editor.pnlLabel.Controls.Cast(Of Control)().Count(Function(c) c.Name Like "horizontal#" Or c.Name Like "vertical#"))
                Dim shown As Boolean = editor.pnlMoveDataGrid.Visible
                editor.btnShowGrid.PerformClick()
                Assert.NotEqual(shown, editor.pnlMoveDataGrid.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub CutsCopiesPastesAndDeletes()
        Run(Sub()
                AddText(New Point(10, 10))
                Dim text As Control = Objects()(0)
                Drag(text, 0, 0)
                editor.tsmiCopy.PerformClick()
                Invoke("pnlLabel_MouseDown", editor.pnlLabel, New MouseEventArgs(MouseButtons.Right, 1, 100, 60, 0))
                editor.tsmiPaste.PerformClick()
                Assert.Equal(2, Objects().Count)
                Assert.Equal(New Point(100, 60), Objects()(1).Location)
                Drag(text, 0, 0)
                editor.tsmiCut.PerformClick()
                Assert.Equal(1, Objects().Count)
                editor.tsmiPaste.PerformClick()
                Assert.Equal(2, Objects().Count)
                Drag(Objects()(1), 0, 0)
                editor.tsmiDelete.PerformClick()
                Assert.Equal(1, Objects().Count)
                editor.btnUndo.PerformClick()
                Assert.Equal(2, Objects().Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub SavesAndLoadsTheSameObjects()
        Dim file As String = Documents & "/labels/EditorTest.lp"
        Dim before As List(Of String) = Nothing
        Dim describe = Function(c As Control) c.GetType().Name & " " & c.Name & " " & c.Text & " " & CStr(c.Tag) & " " & If(TypeOf c Is ShapeContainer, CType(c, ShapeContainer).Shapes(0).BorderWidth.ToString(), c.Location.ToString())
        Try
            Run(Sub()
                    AddText(New Point(38, 19))
                    AddBarcode("CODE128", "LP-2024-0042")
                    Answering(DialogResult.OK, Sub() editor.btnDrawLine.PerformClick(), Sub(f) CType(f, LineDialog).btnOk.PerformClick())
                    editor.btnVerticalFolding.PerformClick()
                    Invoke("save", Documents & "\labels\EditorTest.lp")
                    before = Objects().Select(describe).ToList()
                    Dim loaded As New frmLabelEditor("903785446")
                    loaded.MdiParent = Main
                    loaded.Show()
                    loaded.loadLabel(Documents & "\labels\EditorTest.lp")
                    editor.Dispose()
                    editor = loaded
                    Assert.Equal(before, Objects().Select(describe))
                    Assert.Equal("LP-2024-0042", New ZXing.BarcodeReader().Decode(CType(Objects().OfType(Of PictureBox)().Single().Image, Bitmap))?.Text)
                    Assert.Equal(2, editor.pnlLabel.Controls.Cast(Of Control)().Count(Function(c) c.Name Like "vertical#"))
                    Assert.Equal(New Size(265, 140), editor.pnlLabel.Size)
                End Sub)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SizeAndPlaceBoxesSkipTextThatIsNoNumber()
        Run(Sub()
                AddText(New Point(10, 10))
                Dim text As Control = Objects()(0)
                Dim before As Rectangle = text.Bounds
                For Each box In {editor.txtWidth, editor.txtHeigth, editor.txtLeft, editor.txtTop}
                    box.Text = "12 mm"
                Next
                editor.resizeWidthOfSelectedControls()
                editor.resizeHeigthOfSelectedControls()
                editor.relocateSelectedControlsToLeft()
                editor.relocateSelectedControlsToTop()
                Assert.Equal(before, text.Bounds)
            End Sub)
    End Sub

    <Fact>
    Public Sub ALabelNameKeepsTheDotsBeforeItsExtension()
        Dim file As String = Documents & "/labels/Shelf.v2.lp"
        Try
            Run(Sub()
                    AddText(New Point(38, 19))
                    Invoke("save", Documents & "\labels\Shelf.v2.lp")
                    Dim loaded As New frmLabelEditor("903785446")
                    loaded.MdiParent = Main
                    loaded.Show()
                    loaded.loadLabel(Documents & "\labels\Shelf.v2.lp")
                    editor.Dispose()
                    editor = loaded
                    Assert.Equal("Shelf.v2", editor.lblLabelName.Text)
                End Sub)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ExitAsksToSaveAChangedLabel()
        Run(Sub() AddText(New Point(10, 10)))
        Dim seen = Answering(DialogResult.Cancel, Sub() editor.btnExit.PerformClick())
        Assert.Equal({Words("frmLabelEditor")("msgSave")}, seen)
        Run(Sub() Assert.True(editor.Visible))
        seen = Answering(DialogResult.No, Sub() editor.btnExit.PerformClick())
        Run(Sub() Assert.True(editor.IsDisposed))
    End Sub

    <Fact>
    Public Sub PrintHandsTheLabelToTheWizardsLastStep()
        Dim file As String = Documents & "/labels/PrintTest.lp"
        Try
            Run(Sub()
                    AddText(New Point(38, 19))
                    Invoke("save", Documents & "\labels\PrintTest.lp")
                    editor.btnPrint.PerformClick()
                    Assert.NotNull(OpenChild(Of frmWizardSt4)())
                    CloseChildren()
                End Sub)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
