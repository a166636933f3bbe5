' Lets the user calibrate a label-printing offset. The arrow buttons step integer X and Y offsets
' by one, move the preview panel by one pixel and show the values. The offsets are read from
' Settings.xml on load and written back only when OK is pressed, so closing any other way discards
' changes. A test print draws a crosshair and grid at the page centre, shifted by the current
' offsets.
Imports System.Drawing.Printing
Imports System.Management
Imports Microsoft.Win32

Public Class frmAlignPrinter
    Private yAsDelta As Integer
    Private xAsDelta As Integer
    Dim util As New Utilities
    Private oloc As New Point(0, 0)
    Private ocur As New Point(Cursor.Position)
    Private nodes As List(Of Xml.XmlElement)
    Dim languagelist As Hashtable = util.ReadLanguagesWithNames("frmAlignPrinter")


    Dim WithEvents printDocument As New PrintDocument
    Dim oldPrinter As String
    Dim newPrinter As String


    ''' <summary>
    ''' Re-bases the drag by storing the current form and cursor positions, so the next timer tick
    ''' moves the form only by the cursor motion since this call.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    'START MOVABLE WITH MOUSE
    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        ' While the timer runs, each tick makes the form follow the cursor until MouseUp stops it.
        MoveTmr.Start()
        refpositions()
    End Sub
    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' The new location is the old location plus the cursor displacement; a form at (100,100)
        ' whose cursor went from (300,200) to (310,195) lands at (110,95).
        Me.Location = oloc - CType(ocur, Size) + CType(Cursor.Position, Size)
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub
    'END MOVABLE WITH MOUSE
    'START ALIGN PRINTER
    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        ' Y counts upwards, so raising the offset moves the panel up one pixel, the opposite of
        ' screen Y.
        yAsDelta += 1
        pnlPage.Location = New Point(pnlPage.Location.X, (pnlPage.Location.Y - 1))
        updateLabel()
    End Sub
    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        yAsDelta -= 1
        pnlPage.Location = New Point(pnlPage.Location.X, (pnlPage.Location.Y + 1))
        updateLabel()
    End Sub

    Private Sub btnLeft_Click(sender As Object, e As EventArgs) Handles btnLeft.Click
        xAsDelta -= 1
        pnlPage.Location = New Point((pnlPage.Location.X - 1), pnlPage.Location.Y)
        updateLabel()
    End Sub

    Private Sub btnRight_Click(sender As Object, e As EventArgs) Handles btnRight.Click
        xAsDelta += 1
        pnlPage.Location = New Point((pnlPage.Location.X + 1), pnlPage.Location.Y)
        updateLabel()
    End Sub
    Private Sub updateLabel()
        lblValues.Text = "X=" & xAsDelta & ", Y=" & yAsDelta
    End Sub


    Private Sub frmAlignPrinter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        xAsDelta = util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ALP\settings\Settings.xml", "//settings/xAsDelta")
        yAsDelta = util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ALP\settings\Settings.xml", "//settings/yAsDelta")
        ' Saved offsets are applied once to the designer position, so the preview starts already
        ' shifted. A positive yAsDelta is upwards, as the wizard prints it.
        pnlPage.Location = New Point((pnlPage.Location.X + xAsDelta), pnlPage.Location.Y)
        pnlPage.Location = New Point(pnlPage.Location.X, (pnlPage.Location.Y - yAsDelta))
        updateLabel()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' These are the only places the offsets are persisted, each stored as text under its
        ' element name.
        util.EditXml(xAsDelta.ToString, "xAsDelta")
        util.EditXml(yAsDelta.ToString, "yAsDelta")
        Me.Close()

    End Sub
    'END ALIGN PRINTER


    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        ' Closes without saving, so offsets changed since load are lost.
        Me.Close()
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Dim printDialog As New PrintDialog()
        printDialog.Document = printDocument
        Dim resultaat As DialogResult = printDialog.ShowDialog()
        ' Printing starts only if the dialog is confirmed; the PrintPage handler below draws the
        ' content.
        If (resultaat = DialogResult.OK) Then
            printDocument.DocumentName = "Ixmevik Labelprint"
            printDocument.Print()
        End If
    End Sub
    Private Sub pdoc_PrintPage(sender As Object, e As PrintPageEventArgs) Handles printDocument.PrintPage
        Dim scaler As New Scaler
        Dim font As New Font("Calibri", 10)
        Dim X As Integer = scaler.MilimetersToPixels(20, 100)
        Dim Y As Integer = scaler.MilimetersToPixels(20, 100)
        e.Graphics.DrawString(languagelist("testPage"), font, Brushes.Black, New Point(X, Y))
        ' Centre of a 210 by 297 millimetre page in the scaler's units; the offsets are applied
        ' afterwards, with Y subtracted because positive means up.
        X = scaler.MilimetersToPixels(210, 100) / 2
        Y = scaler.MilimetersToPixels(297, 100) / 2

        'vertical
        e.Graphics.DrawLine(Pens.Black, New Point(X + xAsDelta, Y - yAsDelta - 125), New Point(X + xAsDelta, Y - yAsDelta + 125))
        'horizontal
        e.Graphics.DrawLine(Pens.Black, New Point(X + xAsDelta - 125, Y - yAsDelta), New Point(X + xAsDelta + 125, Y - yAsDelta))


        ' The grid starts 50 left of and 50 above the shifted centre, and 20 cells of 5 span 100,
        ' so it is centred on the crosshair.
        X = X - 50 + xAsDelta
        Y = Y - 50 - yAsDelta

        For h = 0 To 19
            For w = 0 To 19
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(New Point(X, Y), New Size(5, 5)))
                X = X + 5
            Next
            ' After 20 steps of 5, X returns to the row start and Y moves down one row.
            X = X - 100
            Y = Y + 5

        Next
    End Sub
End Class
