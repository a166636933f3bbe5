' Applies the height, left and top values typed in millimetres to the selected items of the label
' editor. Each entry point parses its text box, converts millimetres to whole pixels at the form's
' dpi, clears the drag handles and selection borders, adjusts each selected item, and then redraws
' the borders. Ordinary controls get a new Height or Location. Shape containers instead have each
' line inside them moved or stretched. An undo entry is recorded just before each real change, and
' drag handles are re-added only for items that changed.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Drawing.Text
Imports System.Drawing

Partial Public Class frmLabelEditor
    Inherits System.Windows.Forms.Form

    Public Sub resizeHeigthOfSelectedControls()
        ' Empty text and text that is not a number are skipped.
        Dim heightMm As Double
        If Me.txtHeigth.Text.Length > 0 AndAlso Double.TryParse(Me.txtHeigth.Text, heightMm) Then
            ' Handles and borders are cleared before any geometry changes so they can be rebuilt
            ' at the new positions, with reDrawBorders restoring the borders after the loop.
            RemoveDraggingPanels()
            Me.removeAllSelectBorders()

            Dim height As Integer = scaler.MilimetersToPixels(heightMm, Me.dpi)
            For Each selectedControl In Me.selectedObjects
                If TypeOf selectedControl Is ShapeContainer Then


                    ' For a line, height means the vertical span between its points; the start
                    ' point stays fixed and only the end point moves.
                    For Each line As LineShape In selectedControl.Shapes
                        ' diff is start.Y minus end.Y, so it is positive when the end lies above
                        ' the start. For example, start.Y 100 and end.Y 40 give diff 60, and a
                        ' height of 80 moves end.Y to 20, so the line still points upward.
                        Dim diff As Integer = calculateDifference(line.StartPoint.Y, line.EndPoint.Y)
                        If height <> Math.Abs(diff) Then
                            Dim diffx As Integer = calculateDifference(line.StartPoint.X, line.EndPoint.X)
                            undoController.AddItem(selectedControl, "lineChanged")

                            If diff > 0 Then
                                line.EndPoint = New Point(line.EndPoint.X, line.StartPoint.Y - (height))
                            Else
                                line.EndPoint = New Point(line.EndPoint.X, line.StartPoint.Y + (height))
                            End If

                            ' The left handle sits 5 pixels left of the start point and the right
                            ' handle sits at the end point, both raised 2 pixels.
                            AddShapeDraggingPanel("LineLeft", line, New Point(line.StartPoint.X - 5, line.StartPoint.Y - 2))
                            AddShapeDraggingPanel("LineRight", line, New Point(line.EndPoint.X, line.EndPoint.Y - 2))

                        End If
                    Next
                Else
                    If height <> selectedControl.Height Then
                        undoController.AddItem(selectedControl, "resized")


                        selectedControl.Height = height
                        ' The image is rescaled to the control's unchanged width and its new
                        ' height.
                        resizeImage(selectedControl, selectedControl.Width, height)

                        AddDraggingPanels(selectedControl)

                    End If
                End If

            Next

            reDrawBorders()
        End If
    End Sub

    ''' <summary>
    ''' Leaving the box applies the left value, as does pressing Return in the handler below.
    ''' </summary>
    Private Sub txtLeft_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        relocateSelectedControlsToLeft()
    End Sub

    Private Sub txtLeft_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Return Then
            relocateSelectedControlsToLeft()
        End If
    End Sub

    Public Sub relocateSelectedControlsToLeft()
        Dim xMm As Double
        If Me.txtLeft.Text.Length > 0 AndAlso Double.TryParse(Me.txtLeft.Text, xMm) Then
            RemoveDraggingPanels()
            Me.removeAllSelectBorders()

            Dim x As Integer = scaler.MilimetersToPixels(xMm, Me.dpi)
            For Each selectedControl In Me.selectedObjects
                If TypeOf selectedControl Is ShapeContainer Then


                    For Each line As LineShape In selectedControl.Shapes
                        If x <> line.StartPoint.X Then

                            ' The line is shifted so that its start sits at x while its horizontal
                            ' extent is kept. For example, start.X 10 and end.X 60 give diff -50,
                            ' so with x 30 the end becomes 30 - (-50) = 80.
                            Dim diff As Integer = calculateDifference(line.StartPoint.X, line.EndPoint.X)
                            undoController.AddItem(selectedControl, "lineChanged")
                            line.StartPoint = New Point(x, line.StartPoint.Y)
                            line.EndPoint = New Point(x - (diff), line.EndPoint.Y)

                            AddShapeDraggingPanel("LineLeft", line, New Point(line.StartPoint.X - 5, line.StartPoint.Y - 2))
                            AddShapeDraggingPanel("LineRight", line, New Point(line.EndPoint.X, line.EndPoint.Y - 2))

                        End If
                    Next
                Else
                    ' Controls move only along X; their Y is kept.
                    If x <> selectedControl.Location.X Then
                        undoController.AddItem(selectedControl, "moved")
                        selectedControl.Location = New Point(x, selectedControl.Location.Y)
                        AddDraggingPanels(selectedControl)

                    End If
                End If

            Next
            reDrawBorders()
        End If
    End Sub

    Private Sub txtTop_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Return Then
            relocateSelectedControlsToTop()
        End If
    End Sub

    Private Sub txtTop_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        relocateSelectedControlsToTop()
    End Sub

    Public Sub relocateSelectedControlsToTop()
        Dim yMm As Double
        If Me.txtTop.Text.Length > 0 AndAlso Double.TryParse(Me.txtTop.Text, yMm) Then
            RemoveDraggingPanels()
            Me.removeAllSelectBorders()

            Dim y As Integer = scaler.MilimetersToPixels(yMm, Me.dpi)
            For Each selectedControl In Me.selectedObjects
                If TypeOf selectedControl Is ShapeContainer Then


                    For Each line As LineShape In selectedControl.Shapes
                        ' This works like the left case but along Y, so the vertical offset
                        ' between start and end is preserved.
                        If y <> line.StartPoint.Y Then

                            Dim diff As Integer = calculateDifference(line.StartPoint.Y, line.EndPoint.Y)
                            undoController.AddItem(selectedControl, "lineChanged")
                            line.StartPoint = New Point(line.StartPoint.X, y)
                            line.EndPoint = New Point(line.EndPoint.X, y - (diff))

                            AddShapeDraggingPanel("LineLeft", line, New Point(line.StartPoint.X - 5, line.StartPoint.Y - 2))
                            AddShapeDraggingPanel("LineRight", line, New Point(line.EndPoint.X, line.EndPoint.Y - 2))

                        End If
                    Next
                Else
                    If y <> selectedControl.Location.Y Then
                        undoController.AddItem(selectedControl, "moved")
                        selectedControl.Location = New Point(selectedControl.Location.X, y)
                        AddDraggingPanels(selectedControl)

                    End If
                End If

            Next
            reDrawBorders()
        End If
    End Sub

    ''' <summary>
    ''' Returns the first value minus the second, so callers passing start then end get a positive
    ''' result when the start coordinate is the larger one.
    ''' </summary>
    Private Function calculateDifference(ByVal x As Integer, ByVal y As Integer) As Integer
        Return x - y
    End Function


End Class
