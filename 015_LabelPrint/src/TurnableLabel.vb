' A Label that paints its text rotated by rotationAngle degrees and wraps it to fit. The text is
' kept in its own field instead of the base Label text. Setting Text or resizing runs fitText,
' which rebuilds the text with line breaks, and the nonFitterTextChange flag stops fitText's own
' Text assignments from fitting again. OnPaint translates and rotates the Graphics so the rotated
' string lands inside the client area. DrawAsImage repeats the same placement at 6.25 times the
' size onto a 600 dpi bitmap.
Imports System.Windows.Forms.Label
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class TurnableLabel
    Inherits System.Windows.Forms.Label

    Private RAngle As Decimal
    Private value As String
    Private widthValue As Integer
    Private tOrientation As Orientation
    Private tDirection As Direction
    Private nonFitterTextChange As Boolean = True
    Private dpiValue As Integer = 0

    ''' <summary>
    ''' This is a plain Sub, not a constructor, so it runs only when called. tOrientation already
    ''' starts as Rotate, the enum's zero value.
    ''' </summary>
    Public Sub OrientedTextLabel()
        RAngle = 0
        AccessibleDescription = 0
        TextOrientation = Orientation.Rotate
    End Sub

    Public Sub handleResize(sender As Object, e As EventArgs) Handles Me.Resize

        fitText()

    End Sub

    ''' <summary>
    ''' Width is used at exactly 0 or 180 degrees; any other angle, such as 90 or 45, uses Height.
    ''' Existing newlines are stripped first, so refitting does not pile up breaks. The limit is
    ''' tested before the current character's width is added. With a limit of 100, a running width
    ''' of 98 takes one more character to 108, and the next character is still appended before the
    ''' line is emitted. The character that triggers a break is never measured.
    ''' </summary>
    Public Sub fitText()
        Dim width As Integer

        If Me.rotationAngle = 0 Or Me.rotationAngle = 180 Then
            width = Me.Width
        Else
            width = Me.Height
        End If
        If Not IsNothing(Me.Text) Then

            ' While this flag is cleared, the Text assignments in the loop only store the text and
            ' repaint; they do not call fitText again.
            nonFitterTextChange = False

            Dim i As Integer = 0
            Dim oldText As String = Me.Text
            oldText = oldText.Replace(Environment.NewLine, String.Empty)
            Me.Text = String.Empty
            Dim lineWidth As Single = 0
            Dim newLine As String = String.Empty


            Do Until i >= oldText.Length
                newLine += oldText(i)
                If lineWidth < width Then
                    Dim Scaler As New Scaler
                    ' With DPI set, each character's width is measured at 96 and converted through
                    ' millimeters to whole pixels at DPI: a 10 pixel character at DPI 300 gives
                    ' 2.6458 mm, then 31 pixels. Without DPI, the screen width is scaled by 0.65.
                    If Me.DPI > 0 Then
                        Using g As Graphics = Me.CreateGraphics
                            Dim milimeters As Double = Scaler.PixelsToMilimeters(g.MeasureString(oldText(i), Me.Font).Width, 96)
                            lineWidth += Scaler.MilimetersToPixels(milimeters, Me.DPI)
                        End Using
                    Else
                        Using g As Graphics = Me.CreateGraphics
                            lineWidth += g.MeasureString(oldText(i), Me.Font).Width * 0.65
                        End Using
                    End If
                Else
                    Me.Text = Me.Text + newLine + Environment.NewLine
                    newLine = String.Empty
                    lineWidth = 0

                End If
                i += 1
            Loop
            ' Characters left over after the last break form the final line, with no trailing
            ' newline.
            If newLine.Length <> 0 Then
                Me.Text = Me.Text + newLine
            End If
            nonFitterTextChange = True
        End If

    End Sub

    Enum Orientation
        [Rotate]

    End Enum

    Enum Direction

        [Clockwise]
        [AntiClockwise]

    End Enum

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)

        Using textBrush As System.Drawing.Brush = New SolidBrush(Me.ForeColor)
        Dim width As Single = e.Graphics.MeasureString(value, Font).Width
        Dim height As Single = e.Graphics.MeasureString(value, Font).Height

        Select Case tOrientation
            Case Orientation.Rotate

                ' The angle is taken mod 360 for the trigonometry, but the branch is chosen from
                ' the raw angle. Negative angles join the matching positive quadrant: -90 falls in
                ' the last branch with 270.
                Dim calculatedAngle As Double = (CDec(RAngle Mod 360) / 180) * Math.PI
                If (RAngle >= 0 And RAngle < 90) Or (RAngle < -270 And RAngle >= -360) Then
                    e.Graphics.TranslateTransform(CInt(Math.Sin(calculatedAngle) * height), 0)
                ElseIf (RAngle >= 90 And RAngle < 180) Or (RAngle < -180 And RAngle >= -270) Then
                    ' At 90 degrees, the sine is 1, so the origin moves to (client width, 0). The
                    ' rotated text then runs down the right edge, and its height extends left into
                    ' the control.
                    e.Graphics.TranslateTransform(Me.ClientRectangle.Width, CInt(height - Math.Sin(calculatedAngle) * height))
                ElseIf (RAngle >= 180 And RAngle < 270) Or (RAngle < -90 And RAngle >= -180) Then
                    e.Graphics.TranslateTransform(Me.ClientRectangle.Width + CInt(Math.Sin(calculatedAngle) * height), Me.ClientRectangle.Height)
                Else
                    e.Graphics.TranslateTransform(0, Me.ClientRectangle.Height - CInt(Math.Cos(calculatedAngle) * height))
                End If
                e.Graphics.RotateTransform(System.Convert.ToSingle(RAngle))

                e.Graphics.DrawString(value, Me.Font, textBrush, 0, 0)
                ' Resetting keeps later drawing on this Graphics unrotated.
                e.Graphics.ResetTransform()
        End Select
        End Using

    End Sub
    ''' <summary>
    ''' The text is stored in value, not in the base Label, so only this OnPaint draws it. Every set
    ''' refits unless fitText is the caller, then repaints.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Return value

        End Get
        Set(value As String)
            Me.value = value

            If nonFitterTextChange Then

                fitText()

            End If

            Me.Invalidate()

        End Set
    End Property
    ''' <summary>
    ''' The default of 0 makes fitText use the scaled screen measurement instead of converting per
    ''' DPI.
    ''' </summary>
    Public Property DPI As Integer
        Get
            Return dpiValue
        End Get
        Set(value As Integer)
            dpiValue = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the angle only repaints and does not refit, so the line breaks follow the old width
    ''' or height until the next Text set or resize.
    ''' </summary>
    Public Property rotationAngle As Decimal
        Get
            Return RAngle
        End Get
        Set(value As Decimal)
            RAngle = value
            Me.Invalidate()
        End Set
    End Property
    Public Property TextDirection As Direction
        Get
            Return tDirection
        End Get
        Set(value As Direction)
            tDirection = value
            Me.Invalidate()
        End Set
    End Property
    Public Property TextOrientation As Orientation
        Get
            Return tOrientation
        End Get
        Set(value As Orientation)
            tOrientation = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Scales the control size, the font size and the translations by 6.25: a 100 by 40 control
    ''' gives a 625 by 250 pixel image. Unlike OnPaint, the radians come from the raw angle without
    ''' mod, and the measured size is reduced by 15 before placement.
    ''' </summary>
    Public Function DrawAsImage() As Bitmap
        Dim img As New Bitmap(CInt(Me.Width * 6.25), CInt(Me.Height * 6.25))
        img.SetResolution(600, 600)

        Using grafx As Graphics = Graphics.FromImage(img)
        Using scaledFont As New Font(Me.Font.FontFamily.Name, CSng(Me.Font.Size * 6.25), Me.Font.Style)
        Dim width As Single = grafx.MeasureString(value, scaledFont).Width - 15
        Dim height As Single = grafx.MeasureString(value, scaledFont).Height - 15
        Using textBrush As System.Drawing.Brush = New SolidBrush(Me.ForeColor)
        Dim calculatedAngle As Double = (RAngle / 180) * Math.PI
        If (RAngle >= 0 And RAngle < 90) Or (RAngle < -270 And RAngle >= -360) Then
            grafx.TranslateTransform(CInt(Math.Sin(calculatedAngle) * height), 0)
        ElseIf (RAngle >= 90 And RAngle < 180) Or (RAngle < -180 And RAngle >= -270) Then
            grafx.TranslateTransform(CSng(Me.ClientRectangle.Width * 6.25), CInt(height - Math.Sin(calculatedAngle) * height))
        ElseIf (RAngle >= 180 And RAngle < 270) Or (RAngle < -90 And RAngle >= -180) Then
            grafx.TranslateTransform(CSng(Me.ClientRectangle.Width * 6.25) + CInt(Math.Sin(calculatedAngle) * height), CSng(Me.ClientRectangle.Height * 6.25))
        Else
            grafx.TranslateTransform(0, CSng(Me.ClientRectangle.Height * 6.25) - CInt(Math.Cos(calculatedAngle) * height))
        End If
        grafx.RotateTransform(System.Convert.ToSingle(RAngle))
        grafx.DrawString(value, scaledFont, textBrush, 0, 0)
        grafx.ResetTransform()
        End Using
        End Using
        End Using


        Return img
    End Function


End Class
