' Toolbar handlers for the label editor open a dialog for a line, barcode, logo, picture, data
' import or font, apply the result to pnlLabel and set the shared changed flag to mark unsaved
' edits. New lines go through the two addLine overloads, which wrap a LineShape in a
' ShapeContainer, wire the shared shape mouse handlers and record the name in controlOrder and the
' undo controller. The z-order buttons move each selected object together with its selection lines
' and handle panels, then mirror the result in controlOrder and lift the fold lines on top. The
' fold-line buttons toggle the per-direction flags and draw or remove the lines.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.PowerPacks
Imports MySql.Data.MySqlClient
Imports LabelPrint.Constants
Imports System.Drawing.Drawing2D
Imports Oracle.DataAccess.Client
Imports System.Xml
Imports System.Net.Mail

Partial Public Class frmLabelEditor
    Inherits Form

#Region "Drag DataGrid"

    ''' <summary>
    ''' Chooses the cursor by zone using strict comparisons, so an edge zone is the last 4 pixels.
    ''' For a 200-pixel-wide sender, X from 196 to 199 counts as the right edge. The corner test
    ''' must come first because a corner also passes both edge tests. Edges are checked before the
    ''' 20-pixel top strip, so a point that is both on the right edge and near the top shows SizeWE,
    ''' not SizeAll.
    ''' </summary>
    Private Sub pnlMoveDataGrid_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If (e.Location.X > sender.Width - 5) And (e.Location.X < sender.Width) And (e.Location.Y > sender.Height - 5) And (e.Location.Y < sender.Height) Then
            Me.Cursor = Cursors.SizeNWSE
        ElseIf (e.Location.X > sender.Width - 5) And (e.Location.X < sender.Width) Then
            Me.Cursor = Cursors.SizeWE
        ElseIf (e.Location.Y > sender.Height - 5) And (e.Location.Y < sender.Height) Then
            Me.Cursor = Cursors.SizeNS
        ElseIf e.Location.Y > 0 And e.Location.Y < 20 Then
            Me.Cursor = Cursors.SizeAll
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Without this reset, a resize cursor set in MouseMove would remain after the pointer leaves
    ''' the panel.
    ''' </summary>
    Private Sub pnlMoveDataGrid_MouseLeave(sender As Object, e As System.EventArgs)
        Me.Cursor = Cursors.Default
    End Sub

    'Geef eigenschap door aan StopDrag 
    Private Sub StopDrag(ByVal Control As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Clears every drag and resize flag together and empties the Tag of the control that was
        ' dragged.
        controlDragging = False
        gridResise = False
        sizeBottom = False
        sizeRight = False
        Control.Tag = Nothing
    End Sub
#End Region

    Private Sub btnDrawLine_Click(sender As Object, e As EventArgs) Handles btnDrawLine.Click
        Dim lineDlg As New LineDialog
        If lineDlg.ShowDialog = DialogResult.OK Then
            ' Every new line starts as a horizontal 40-pixel segment at the top left, from (0,10)
            ' to (40,10), with the thickness and colour picked in the dialog.
            addLine(New Point(0, 10), New Point(40, 10), lineDlg.lineThickness, lineDlg.lineColor)
            changed = True
        End If
    End Sub

    Private Sub addLine(startPoint As Point, endPoint As Point, thickness As Integer, lineColor As Color)
        ' The name comes from the tot counter, so with tot = 3 the line is named "Line3" and tot
        ' becomes 4. Passing undo as False lets the line be recorded in the undo history.
        addLine(startPoint, endPoint, "Line" & tot, False, thickness, lineColor)
        tot += 1
    End Sub


    Private Sub addLine(startPoint As Point, endPoint As Point, name As String, undo As Boolean, thickness As Integer, lineColor As Color)

        Dim shapeC As New ShapeContainer
        Dim Line1 As New LineShape()

        Line1.StartPoint = startPoint
        Line1.EndPoint = endPoint
        ' Setting Parent places the line in the container's Shapes collection, and
        ' shape_doubleClick later reads it back as Shapes(0).
        Line1.Parent = shapeC

        ' A transparent selection colour hides the highlight that PowerPacks would otherwise draw
        ' around a clicked shape.
        Line1.SelectionColor = Color.Transparent

        Line1.BorderWidth = thickness
        Line1.BorderColor = lineColor

        With shapeC
            ' The size is end minus start, so the default line (0,10)-(40,10) gives a container 40
            ' wide and 0 high.
            .Width = Line1.EndPoint.X - Line1.StartPoint.X
            .Height = Line1.EndPoint.Y - Line1.StartPoint.Y
            .BorderStyle = BorderStyle.None
            .Name = name
            ' These are the same handlers the editor uses for shape clicking, dragging and
            ' double-click editing.
            AddHandler .MouseClick, AddressOf Shape_Click
            AddHandler .MouseDown, AddressOf Shape_MouseDown
            AddHandler .MouseUp, AddressOf Shape_MouseUp
            AddHandler .MouseMove, AddressOf Shape_MouseMove
            AddHandler .DoubleClick, AddressOf shape_doubleClick
        End With
        pnlLabel.Controls.Add(shapeC)
        ' The name is added to controlOrder before BringToFront, so the new line is tracked in the
        ' z-order list and also appears above existing objects.
        addToOrder(shapeC.Name)
        shapeC.BringToFront()
        ' No undo entry is made while a label is being loaded or while an undo action recreates
        ' the line, so replaying history does not add to it.
        If (Not loadingALabel And Not undo) Then
            undoController.AddItem(shapeC, "added")
        End If
    End Sub

    Private Sub shape_doubleClick(sender As Object, e As System.EventArgs)

        Dim shapeC As ShapeContainer = CType(sender, ShapeContainer)
        ' This cast depends on the container holding a LineShape as its first shape, which addLine
        ' guarantees.
        Dim laeiam As LineShape = CType(shapeC.Shapes(0), LineShape)

        Dim dialog As New LineDialog()
        ' The dialog is prefilled with the current width and colour, so pressing OK without edits
        ' keeps the line as it was.
        dialog.cboSize.SelectedItem = laeiam.BorderWidth
        dialog.pnlColor.BackColor = laeiam.BorderColor
        dialog.lineThickness = laeiam.BorderWidth
        dialog.lineColor = laeiam.BorderColor

        If dialog.ShowDialog() = DialogResult.OK Then
            laeiam.BorderWidth = dialog.lineThickness
            laeiam.BorderColor = dialog.lineColor
            ' The undo entry stores the container under "lineChanged", the same object reference
            ' passed to AddItem when the line was added.
            undoController.AddItem(shapeC, "lineChanged")
        End If

    End Sub

    Private Sub btnBackColor_Click(sender As Object, e As EventArgs) Handles btnBackColor.Click
        If dlgColor.ShowDialog = DialogResult.OK Then
            pnlLabel.BackColor = dlgColor.Color
            ' DefaultColor keeps the chosen colour separately from the panel's BackColor.
            DefaultColor = dlgColor.Color
            changed = True
        End If
        ' The background and fold lines are refreshed even when the colour dialog is cancelled.
        refreshBackground()
        redrawFoldLines()

    End Sub

    Private Sub btnAddBarcode_Click(sender As Object, e As EventArgs) Handles btnAddBarcode.Click
        Dim barcodeGenerator As New frmBarcodeGenerator
        Dim rs As DialogResult = barcodeGenerator.ShowDialog()
        If rs = Windows.Forms.DialogResult.OK Then
            ' The barcode is placed at the top-left corner, and its tag comes from the generator
            ' so the barcode settings travel with the image.
            addImage("barcode", CType(barcodeGenerator.getImage, Bitmap), barcodeGenerator.getTag, New Point(0, 0), False)
            changed = True
        End If
        barcodeGenerator.Dispose()
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Dim importDialog As New frmImportDialog
        If importDialog.ShowDialog() = DialogResult.OK Then
            dtsData = importDialog.getDataSet()
            ' The connection type, connection string, grid data and menus are updated only when
            ' the import returned a dataset; otherwise the previous data source stays.
            If Not IsNothing(dtsData) Then
                connectionType = CType(importDialog.getConnectionType, Constants.Connections)
                connectionString = importDialog.getConnectionString
                pnlMoveDataGrid.dataSet = dtsData
                generateMenus()
                changed = True
                ' The current label name is passed back through setlblLabelNameText after the new
                ' data is set.
                setlblLabelNameText(lblLabelName.Text)
            End If
        End If
        importDialog.Dispose()
    End Sub

    Private Sub btnAddLogo_Click(sender As Object, e As EventArgs) Handles btnAddLogo.Click
        Dim namechoose As New frmNewImageDialog
        If namechoose.ShowDialog() = DialogResult.OK Then
            ' Opening a Bitmap from a path keeps the file locked until it is disposed, so the
            ' source is copied into b and then released.
            Dim customLogo As Bitmap = New Bitmap(namechoose.path)
            Dim b As New Bitmap(80, 80)
            Dim g As Graphics = Graphics.FromImage(b)
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            ' The logo is stretched to 80 by 80 pixels regardless of aspect ratio; a 400x200 image
            ' is squeezed to a square.
            g.DrawImage(customLogo, New Rectangle(0, 0, 80, 80), New Rectangle(0, 0, customLogo.Width, customLogo.Height), GraphicsUnit.Pixel)
            g.Dispose()
            customLogo.Dispose()

            ' The tag joins the file path with "|Up|Custom".
            addImage("logo", b, namechoose.path & "|Up|Custom", New Point(0, 0), False)
            changed = True
        End If
    End Sub

    Private Sub btnFolding_Click(sender As Object, e As EventArgs) Handles btnHorizontalFoldLines.Click, btnVerticalFolding.Click
        ' One handler serves both buttons, so the button's Name decides the direction.
        If sender.Name.Equals("btnVerticalFolding") Then
            enableFoldLines("Vertical")
        Else
            enableFoldLines("Horizontal")
        End If
    End Sub

    Public Sub enableFoldLines(direction As String)
        ' Any direction other than "Vertical" is treated as horizontal. Calling the method again
        ' for the same direction switches it off.
        If direction.Equals("Vertical") Then
            If Not VerticalfoldLines Then
                VerticalfoldLines = True
                drawFoldLines("Vertical")
            Else
                VerticalfoldLines = False
                RemoveFoldLines("Vertical")
            End If
        Else
            If Not HoriztontalfoldLines Then
                HoriztontalfoldLines = True
                drawFoldLines("Horizontal")
            Else
                HoriztontalfoldLines = False
                RemoveFoldLines("Horizontal")
            End If
        End If
        changed = True
    End Sub

    ''' <summary>
    ''' Only directions that are switched on are rebuilt, each by removing the lines and drawing
    ''' them again.
    ''' </summary>
    Private Sub redrawFoldLines()
        If HoriztontalfoldLines Then
            RemoveFoldLines("Horizontal")
            drawFoldLines("Horizontal")
        End If
        If VerticalfoldLines Then
            RemoveFoldLines("Vertical")
            drawFoldLines("Vertical")
        End If
    End Sub

    Private Sub btnText_Click(sender As Object, e As EventArgs) Handles btnText.Click
        Try

            If dlgFontChooser.ShowDialog() = DialogResult.OK Then
                ' Choosing a font with OK switches text-insert mode; the IBeam cursor shows that
                ' clicking the panel will place text. Cancel leaves the mode unchanged.
                If textInsert Then
                    textInsert = False
                    pnlLabel.Cursor = Cursors.Default

                Else

                    textInsert = True
                    pnlLabel.Cursor = Cursors.IBeam
                End If
                changed = True
            End If

        Catch ex As Exception
            ' Any exception from the font dialog is shown with the localised "msgFontNotValid"
            ' caption instead of propagating.
            frmMessagebox.showMessagebox(ex.Message, langList.item("msgFontNotValid"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#Region "Move"

    Private Sub MoveDirection(sender As Object, e As EventArgs) Handles btnToTop.Click, btnToVerticalCenter.Click, btnToBottom.Click, btnAlignLeft.Click, btnAlignHorizontalCenter.Click, btnAlignRight.Click, btnLeftLabel.Click, btnRightLabel.Click, btnTopLabel.Click, btnBotomLabel.Click

        ' The Select uses the button names exactly as spelled, including btnBotomLabel. The first
        ' argument gives the target edge or centre and the second gives the axis it applies to.
        Select Case sender.Name()
            Case ("btnToTop")
                AlignObjectsTo("Top", "Y")

            Case ("btnToBottom")
                AlignObjectsTo("Bottom", "Y")

            Case ("btnToVerticalCenter")
                AlignObjectsTo("VerticalCenter", "Y")

            Case ("btnAlignLeft")
                AlignObjectsTo("Left", "X")

            Case ("btnAlignRight")
                AlignObjectsTo("Right", "X")

            Case ("btnAlignHorizontalCenter")
                AlignObjectsTo("HorizontalCenter", "X")

            Case ("btnLeftLabel")
                moveObjectToObjectHorizontal("Left")

            Case ("btnRightLabel")
                moveObjectToObjectHorizontal("Right")

            Case ("btnTopLabel")
                moveObjectToObjectVertical("Top")

            Case ("btnBotomLabel")
                moveObjectToObjectVertical("Bottom")

        End Select

        changed = True
    End Sub
#End Region

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' save is called with an empty string argument.
        save("")
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        deleteSelectedObjects()
        changed = True
    End Sub

    Private Sub btnAddImage_Click(sender As Object, e As EventArgs) Handles btnAddImage.Click

        Dim imgPicChooser As New frmLabelPicChooser
        imgPicChooser.ShowDialog()

        If imgPicChooser.DialogResult = DialogResult.OK Then

            Dim scl = New Scaler()
            ' imagePath holds two fields separated by "|", which are passed to
            ' util.generateBitmapFromLocation.
            Dim pathSplit() As String = imgPicChooser.imagePath.Split(New Char() {"|"c})
            Dim image = CType(util.generateBitmapFromLocation(pathSplit(0), pathSplit(1)), Bitmap)
            Dim pWidth As Integer = scl.MilimetersToPixels((CDbl(util.readXmlValue(Application.StartupPath & "\Settings\LabelSizes.xml", "//LabelSizes/" & imgPicChooser.labelCat & "/" & imgPicChooser.labelType & "/Width"))), dpi)
            Dim pHeigth As Integer = scl.MilimetersToPixels((CDbl(util.readXmlValue(Application.StartupPath & "\Settings\LabelSizes.xml", "//LabelSizes/" & imgPicChooser.labelCat & "/" & imgPicChooser.labelType & "/Heigth"))), dpi)
            ' A landscape image keeps the XML width and height order unless its type is
            ' NameLabelLetters or LargeLetters. In every other case the two are swapped. For
            ' example, a 300x100 image whose XML gives 50 mm by 20 mm is added as 50 by 20 mm in
            ' pixels, but a 100x300 image is added as 20 by 50.
            If (image.Width > image.Height And Not imgPicChooser.labelType.Equals("NameLabelLetters") And Not imgPicChooser.labelType.Equals("LargeLetters")) Then
                addImage(image, pathSplit(0) & "|" & pathSplit(1) & "|Label", New Point(0, 0), pWidth, pHeigth, False)
            Else
                addImage(image, pathSplit(0) & "|" & pathSplit(1) & "|Label", New Point(0, 0), pHeigth, pWidth, False)
            End If

            tot += 1
            changed = True
        End If
    End Sub

    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        selectAll()
    End Sub

    Private Sub ToFrontOrToBack(sender As Object, e As EventArgs) Handles btnToFront.Click, btnToBack.Click
        If sender.name = "btnToFront" Then

            ' For each object, the selection lines and handles are moved first and the object
            ' itself last. controlOrder is then updated so a saved label keeps the same stacking.
            For Each i In selectedObjects
                SelectionLinesToFront(i)
                draggingPanelToFront(i)
                i.BringToFront()
                changecontrolOrder("front", i.name)
            Next i
        ElseIf sender.name = "btnToBack" Then
            For Each i In selectedObjects
                SelectionLinesToBack(i)
                draggingPanelToBack(i)
                i.SendToBack()
                changecontrolOrder("back", i.name)
            Next i
        End If
        ' Fold lines are brought to the front at the end so they stay visible above any object
        ' that was moved.
        bringFoldLinesToFront()
    End Sub

    Private Sub changecontrolOrder(frontOrBack As String, name As String)
        ' The name is removed before it is inserted, so it appears once: at index 0 for front, or
        ' at the end for back.
        If controlOrder.Contains(name) Then
            controlOrder.Remove(name)
        End If
        If frontOrBack.Equals("front") Then
            controlOrder.Insert(0, name)
        Else
            controlOrder.Add(name)
        End If
    End Sub

    Private Sub draggingPanelToFront(ByVal o As Object)
        ' Handle panels are named "<Position>|<object name>". Find(...)(0) raises an exception if
        ' a handle is absent, so every object passed here must currently show its handles.
        pnlLabel.Controls.Find("LeftAbove|" & o.name, False)(0).BringToFront()

        pnlLabel.Controls.Find("RightAbove|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("LeftBottom|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("RightBottom|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("LeftMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("RightMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("RightMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("BottomMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("TopMiddle|" & o.name, False)(0).BringToFront()
    End Sub

    Private Sub draggingPanelToBack(ByVal o As Object)
        ' These calls use BringToFront like draggingPanelToFront, so the handles stay above the
        ' object after it has been sent back.
        pnlLabel.Controls.Find("LeftAbove|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("RightAbove|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("LeftBottom|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("RightBottom|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("LeftMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("RightMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("RightMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("BottomMiddle|" & o.name, False)(0).BringToFront()
        pnlLabel.Controls.Find("TopMiddle|" & o.name, False)(0).BringToFront()
    End Sub
    Private Sub SelectionLinesToFront(ByVal o As Object)
        ' Selection lines are named with the object name followed by upperSelectLine,
        ' lowerSelectLine, leftSelectLine or rightSelectLine, and each must exist or the index
        ' raises an exception.
        pnlLabel.Controls.Find(o.name & "upperSelectLine", False)(0).BringToFront()
        pnlLabel.Controls.Find(o.name & "lowerSelectLine", False)(0).BringToFront()
        pnlLabel.Controls.Find(o.name & "leftSelectLine", False)(0).BringToFront()
        pnlLabel.Controls.Find(o.name & "rightSelectLine", False)(0).BringToFront()
    End Sub
    Private Sub SelectionLinesToBack(ByVal o As Object)
        pnlLabel.Controls.Find(o.name & "upperSelectLine", False)(0).SendToBack()
        pnlLabel.Controls.Find(o.name & "lowerSelectLine", False)(0).SendToBack()
        pnlLabel.Controls.Find(o.name & "leftSelectLine", False)(0).SendToBack()
        pnlLabel.Controls.Find(o.name & "rightSelectLine", False)(0).SendToBack()
    End Sub
End Class
