' Reverses one recorded edit on the label panel and applies a typed width to every selected
' control. The undo routine reads the controller's current action name and a positional string
' array from getCurrentValues. It uses that array either to restore the existing control found by
' name or to rebuild a removed one through the add helpers. The width handlers convert the typed
' millimetres to pixels. They record an undo entry on the controller before changing each control,
' which is what later gives undo the old size, position or line end points. controlOrder is kept
' free of duplicate names by addToOrder and removeFromOrder.
Imports BarcodeLib
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Math
Imports System.Linq
Imports Microsoft.VisualBasic.PowerPacks

Partial Public Class frmLabelEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Picks the inverse step from the current action name. Values are read by position: 0 holds
    ''' the control type, 1 the name, 2 a "|" separated descriptor (or a line's start point), 3 the
    ''' size as "w:h" (or a line's end point), 4 the location as "x:y", 5 the text, 6 the accessible
    ''' description, 7 the serialized font and 8 the fore colour as an ARGB integer.
    ''' </summary>
    Private Sub undo() 'This is the undo contoler 


        'this list will tell you the things that need to be set for undo
        'first is the undoing action no need explanition
        'second is the name of the object that being worked on

        Dim undoObject As Object = New Object()
        ' A removed control no longer exists and is rebuilt further down, so only the other
        ' actions look it up. Find searches only the panel's direct children, and the (0) index
        ' throws if no control has the stored name.
        If Not undoController.getCurrentAction().Equals("removed") Then
            undoObject = pnlLabel.Controls.Find(undoController.getCurrentValues()(1).ToString(), False)(0)
        End If


        Select Case undoController.getCurrentAction()
            ' The selection borders and dragging panels go first, so no handle stays attached to a
            ' control that is about to leave the panel.
            Case "added" ' the way undo an adding is straight forward delete the item 
                removeAllSelectBorders()
                If selectedObjects.Contains(undoObject) Then

                    selectedObjects.Remove(undoObject)
                    ' removeFromOrder is safe to call when the name is already gone, because it
                    ' checks Contains first.
                    removeFromOrder(undoObject.Name)
                End If
                RemoveDraggingPanels()

                pnlLabel.Controls.Remove(undoObject)
                removeFromOrder(undoObject.Name)
            Case "textChanged" 'again straight forward but depends on which control
                ' The previous text is stored at index 5.
                undoObject.Text = undoController.getCurrentValues()(5)

            Case "turnedLeft" 'turn back the turned elements
                ' Each turn is undone by one turn the other way.
                turnOneObject(undoObject, "Right")

            Case "turnedRight" 'turn it back
                turnOneObject(undoObject, "Left")

            ' The stored "x:y" string is split and each part converted to an integer, so "120:45"
            ' gives Point(120, 45).
            Case "moved" 'move back the movable objects to the last position 
                'it's store the tag of the picture or print the string of the turnable label position

                undoObject.Location = New Point(undoController.getCurrentValues()(4).Split(":")(0), undoController.getCurrentValues()(4).Split(":")(1))


            ' The third "|" field of the descriptor names the kind of picture, and that picks how
            ' the image is rebuilt at the stored "w:h" size.
            Case "imageChanged" 'now it's a little bit tricky
                ' if the image was changed we store the original picture in the tag field
                'in this case we have to resize the image to the size what we stored 
                'and put back the image

                Select Case undoController.getCurrentValues()(2).Split("|")(2)

                    ' The image is regenerated from the descriptor instead of being scaled from
                    ' the current bitmap.
                    Case "Label" ' if it was a label
                        'we have to put back the label text (with the size in the name,font, font size,forecolor(not really important)
                        undoObject.image = util.sizeBmpTo(undoController.getCurrentValues()(2),
                                                          undoController.getCurrentValues()(3).Split(":")(0),
                                                          undoController.getCurrentValues()(3).Split(":")(1))
                        ' The tag is reset to the old descriptor, so later edits and undos read
                        ' the restored state and not the replaced one.
                        undoObject.tag = undoController.getCurrentValues()(2)
                    ' Same rebuild as the Label case, from the stored descriptor and size.
                    Case "Custom" 'if it was imported picture
                        undoObject.image = util.sizeBmpTo(undoController.getCurrentValues()(2),
                                                         undoController.getCurrentValues()(3).Split(":")(0),
                                                         undoController.getCurrentValues()(3).Split(":")(1))
                        undoObject.tag = undoController.getCurrentValues()(2)
                    Case "QR" 'if it was a qr

                        ' The first "|" field holds three comma-separated values, passed in order
                        ' as the second to fourth arguments of makeQR. The fourth "|" field is the
                        ' first argument and the second "|" field is the last. For example,
                        ' "a,b,c|d|QR|text" gives makeQR("text", "a", "b", "c", "d").
                        Dim qrSplit As String = undoController.getCurrentValues()(2).Split("|")(0)
                        undoObject.Image = util.resize(util.makeQR(
                            undoController.getCurrentValues()(2).Split("|")(3),
                            qrSplit.Split(",")(0),
                            qrSplit.Split(",")(1),
                            qrSplit.Split(",")(2),
                            undoController.getCurrentValues()(2).Split("|")(1)), undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1))
                        undoObject.tag = undoController.getCurrentValues()(2)
                    Case "barcode"
                        ' The first "|" field is converted to the BarcodeLib TYPE enum, the fourth
                        ' is the encoded data and the second is the third argument.
                        Dim tempImage As Image = util.makeBarcode(undoController.getCurrentValues()(2).Split("|")(3),
                                                              CType(undoController.getCurrentValues()(2).Split("|")(0), TYPE),
                                                              undoController.getCurrentValues()(2).Split("|")(1))
                        undoObject.Image = util.resize(tempImage, undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1))
                        undoObject.tag = undoController.getCurrentValues()(2)
                End Select

            ' Pictures are regenerated at the stored size so that no stretched bitmap remains,
            ' while a TurnableLabel only gets its Width and Height back.
            Case "resized" 'the resizing 

                If Not TypeOf undoObject Is TurnableLabel Then ' in the case it's not tunableLabel
                    Select Case undoController.getCurrentValues()(2).Split("|")(2)
                        Case "barcode"
                            ' Here the barcode is rebuilt from the control's current tag, while
                            ' the kind is chosen from the stored descriptor.
                            Dim tempImage As Image = util.makeBarcode(undoObject.tag.Split("|")(3),
                                                              CType(undoObject.tag.Split("|")(0), TYPE),
                                                              undoObject.tag.Split("|")(1))
                            undoObject.Image = util.resize(tempImage, undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1))
                        Case "QR"
                            ' Same descriptor layout as the QR case of imageChanged.
                            Dim qrScount As String = undoController.getCurrentValues()(2).Split("|")(0)
                            undoObject.Image = util.resize(util.makeQR(
                            undoController.getCurrentValues()(2).Split("|")(3),
                            qrScount.Split(",")(0),
                            qrScount.Split(",")(1),
                            qrScount.Split(",")(2),
                            undoController.getCurrentValues()(2).Split("|")(1)), undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1))

                        Case Else
                            ' Every kind other than barcode and QR, including Label and Custom,
                            ' goes through sizeBmpTo.
                            undoObject.Image = util.sizeBmpTo(undoController.getCurrentValues()(2),
                                                         undoController.getCurrentValues()(3).Split(":")(0),
                                                         undoController.getCurrentValues()(3).Split(":")(1))
                    End Select
                Else
                    undoObject.Width = undoController.getCurrentValues()(3).Split(":")(0)
                    undoObject.Height = undoController.getCurrentValues()(3).Split(":")(1)
                End If

                ' The location is restored for both branches, from index 4.
                undoObject.Location = New Point(undoController.getCurrentValues()(4).Split(":")(0),
                                                undoController.getCurrentValues()(4).Split(":")(1))
            ' All three font actions restore the whole font from its serialized form at index 7,
            ' so size and style come back together.
            Case "fontChanged" 'straight forward
                undoObject.font = util.DeserializeFontObject(undoController.getCurrentValues()(7))
            Case "fontSizeChanged" 'straight forward
                undoObject.font = util.DeserializeFontObject(undoController.getCurrentValues()(7))
            Case "styleChanged" 'straight forward
                undoObject.font = util.DeserializeFontObject(undoController.getCurrentValues()(7))

            Case "foreColorChanged"
                ' The colour is kept as the text of an ARGB integer, so CInt is needed before
                ' FromArgb.
                undoObject.foreColor = Color.FromArgb(CInt(undoController.getCurrentValues()(8)))
            Case "lineChanged"
                ' A line lives in a ShapeContainer whose first shape is taken as the LineShape. If
                ' the container has no shapes, ElementAtOrDefault gives Nothing and the
                ' assignments below fail.
                Dim shap As ShapeContainer = CType(undoObject, ShapeContainer)
                Dim line1 As LineShape = CType(shap.Shapes.Cast(Of Object)().ElementAtOrDefault(0), LineShape)
                ' For lines, index 2 is the start point, 3 the end point, 4 the border width and 5
                ' the ARGB colour.
                line1.StartPoint = New Point(undoController.getCurrentValues()(2).Split(":")(0), undoController.getCurrentValues()(2).Split(":")(1))
                line1.EndPoint = New Point(undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1))
                line1.BorderWidth = undoController.getCurrentValues()(4)
                line1.BorderColor = Color.FromArgb(CInt(undoController.getCurrentValues()(5)))
            Case "removed"

                ' The control is rebuilt from its type name at index 0, and each add helper is
                ' passed True as its last argument.
                Select Case undoController.getCurrentValues()(0)
                    Case "PictureBox"
                        Select Case undoController.getCurrentValues()(2).Split("|")(2)

                            Case "barcode"
                                ' The barcode is generated and resized to the stored size before
                                ' addBarcode, which also gets the stored name and size.
                                Dim tempBarCode As Image = util.resize(util.makeBarcode(undoController.getCurrentValues()(2).Split("|")(3),
                                                          CType(undoController.getCurrentValues()(2).Split("|")(0), TYPE),
                                                          undoController.getCurrentValues()(2).Split("|")(1)),
                                                         undoController.getCurrentValues()(3).Split(":")(0),
                                                         undoController.getCurrentValues()(3).Split(":")(1))

                                addBarcode(tempBarCode, undoController.getCurrentValues()(2), New Point(undoController.getCurrentValues()(4).Split(":")(0), undoController.getCurrentValues()(4).Split(":")(1)), undoController.getCurrentValues()(1), undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1), True)


                            Case "QR"
                                Dim tempPic As String = undoController.getCurrentValues()(2)
                                Dim qrString As String = undoController.getCurrentValues()(2).Split("|")(0)

                                ' Unlike the barcode case, the QR image is handed over unresized,
                                ' and the stored width and height go to addImage as separate
                                ' arguments.
                                Dim tempQr As Image = util.makeQR(
                                    tempPic.Split("|")(3),
                                    qrString.Split(",")(0),
                                    qrString.Split(",")(1),
                                    qrString.Split(",")(2),
                                    tempPic.Split("|")(1))
                                addImage(
                                    tempQr,
                                         tempPic,
                                         New Point(undoController.getCurrentValues()(4).Split(":")(0), undoController.getCurrentValues()(4).Split(":")(1)),
                                         undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1), True)

                            Case Else

                                ' Any other picture kind is rebuilt at its stored size from the
                                ' descriptor.
                                Dim tempPic As Bitmap = util.sizeBmpTo(undoController.getCurrentValues()(2),
                                                          undoController.getCurrentValues()(3).Split(":")(0),
                                                          undoController.getCurrentValues()(3).Split(":")(1))
                                addPicBox(
                                    tempPic,
                                        New Point(undoController.getCurrentValues()(4).Split(":")(0), undoController.getCurrentValues()(4).Split(":")(1)),
                                        undoController.getCurrentValues()(1), undoController.getCurrentValues()(2), True)
                        End Select

                    Case "TurnableLabel"

                        ' A temporary PictureBox carries the stored name (with "|undo" appended),
                        ' location, text, description, font and colour into addTurnableLabel. It
                        ' is disposed right after that call.
                        Dim deleteLbl As New PictureBox
                        With deleteLbl
                            .Name = undoController.getCurrentValues()(1) + "|undo"
                            .Location = New Point(undoController.getCurrentValues()(4).Split(":")(0), undoController.getCurrentValues()(4).Split(":")(1))
                            .Text = undoController.getCurrentValues()(5)
                            .AccessibleDescription = undoController.getCurrentValues()(6)
                            .Font = util.DeserializeFontObject(undoController.getCurrentValues()(7))
                            .ForeColor = Color.FromArgb(CInt(undoController.getCurrentValues()(8)))

                            addTurnableLabel(deleteLbl)
                            .Dispose()
                        End With

                    Case "ShapeContainer"
                        Dim FirstPoint As Point = New Point(undoController.getCurrentValues()(2).Split(":")(0), undoController.getCurrentValues()(2).Split(":")(1))
                        Dim EndPoint As Point = New Point(undoController.getCurrentValues()(3).Split(":")(0), undoController.getCurrentValues()(3).Split(":")(1))
                        ' The colour at index 5 is passed to FromArgb here without CInt.
                        addLine(FirstPoint, EndPoint, undoController.getCurrentValues()(1), True, undoController.getCurrentValues()(4), Color.FromArgb(undoController.getCurrentValues()(5)))
                End Select


        End Select

    End Sub

    ''' <summary>
    ''' A name that is not in the list is ignored.
    ''' </summary>
    Private Sub removeFromOrder(ByVal name As String) 'this removes from the check order list the item
        If controlOrder.Contains(name) Then
            controlOrder.Remove(name)
        End If
    End Sub


    Private Sub pnlLabel_Click(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlLabel.MouseClick

    End Sub


    ''' <summary>
    ''' The Contains check keeps each name in the list at most once.
    ''' </summary>
    Private Sub addToOrder(ByVal name As String)
        If Not controlOrder.Contains(name) Then
            controlOrder.Add(name)
        End If
    End Sub

    ''' <summary>
    ''' Stores the flag in the form's defaultCharacters field.
    ''' </summary>
    Public Sub setDefaultCharacter(ByVal defaltCharacters As Boolean)
        defaultCharacters = defaltCharacters

    End Sub

    Private Sub Panel1_Click(sender As Object, e As System.EventArgs) Handles Panel1.Click
        ' Clicking the panel moves keyboard focus onto it.
        Panel1.Focus()
    End Sub

    ''' <summary>
    ''' Leaving the width box applies its value.
    ''' </summary>
    Private Sub txtWidth_LostFocus(sender As Object, e As System.EventArgs)
        resizeWidthOfSelectedControls()
    End Sub

    ''' <summary>
    ''' Enter applies the width as well. A second apply with the same value changes nothing, because
    ''' each branch compares before changing.
    ''' </summary>
    Private Sub txtWidth_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            resizeWidthOfSelectedControls()
        End If
    End Sub

    Public Sub resizeWidthOfSelectedControls()

        ' Empty text and text that is not a number do nothing; the current culture's decimal
        ' separator applies.
        Dim widthMm As Double
        If txtWidth.Text.Length > 0 AndAlso Double.TryParse(txtWidth.Text, widthMm) Then
            RemoveDraggingPanels()
            removeAllSelectBorders()
            ' The millimetre value is converted to whole pixels at the form's dpi.
            Dim width As Integer = scaler.MilimetersToPixels(widthMm, dpi)
            ' For lines the width is applied along X: the end point keeps its Y and is set width
            ' pixels left or right of the start, the side picked by the sign of the X difference.
            For Each thing As Object In selectedObjects

                If TypeOf thing Is ShapeContainer Then
                    For Each aLine As LineShape In thing.Shapes
                        ' Each line in the container is handled on its own, measured by the X
                        ' distance between its end points.
                        Dim horizontalDifference As Integer = calculateDifference(aLine.StartPoint.X, aLine.EndPoint.X)

                        ' A line that already has this width records no undo entry. The entry is
                        ' recorded before EndPoint moves, so it keeps the old points.
                        If width <> Math.Abs(horizontalDifference) Then
                            undoController.AddItem(thing, "lineChanged")
                            If horizontalDifference > 0 Then
                                aLine.EndPoint = New Point(aLine.StartPoint.X - width, aLine.EndPoint.Y)
                            Else
                                aLine.EndPoint = New Point(aLine.StartPoint.X + width, aLine.EndPoint.Y)
                            End If
                            ' The handles are rebuilt at the new ends, the left one 5 pixels left
                            ' of and 2 above the start, the right one 2 above the end.
                            AddShapeDraggingPanel("LineLeft", aLine, New Point(aLine.StartPoint.X - 5, aLine.StartPoint.Y - 2)) 'creates the leftSinde dragging panel
                            AddShapeDraggingPanel("LineRight", aLine, New Point(aLine.EndPoint.X, aLine.EndPoint.Y - 2)) 'creates the rightside dragging panel
                        End If

                    Next aLine
                Else
                    ' An unchanged width records nothing. Otherwise the old state is recorded, the
                    ' width is set, the image is regenerated at the new width and current height,
                    ' and the handles are rebuilt.
                    If width <> thing.Width Then
                        undoController.AddItem(thing, "resized")
                        thing.Width = width
                        resizeImage(thing, width, thing.Height)
                        AddDraggingPanels(thing)

                    End If
                End If


            Next thing
            ' The borders are redrawn once, after every selected object has been handled.
            reDrawBorders()

        End If


    End Sub

    ''' <summary>
    ''' Height counterpart of the width handlers: leaving the box applies the typed height.
    ''' </summary>
    Private Sub txtHeigth_LostFocus(sender As Object, e As System.EventArgs)
        resizeHeigthOfSelectedControls()
    End Sub

    ''' <summary>
    ''' Enter also applies the height.
    ''' </summary>
    Private Sub txtHeigth_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            resizeHeigthOfSelectedControls()
        End If
    End Sub


End Class
