' Shows a registration form whose captions come from a language table, checks the name, email and
' company name fields, and sends the details in one of two ways: as a printed page after a preview
' and a print dialog, or as a mailto message opened by the default mail program. The shared
' dataValid flag is set to True by validateControls before ValidateChildren runs the Validating
' handlers, and each handler can only set it to False. The email button reads that flag right
' after it runs validation. Dragging the title label moves the window through a timer that keeps
' the cursor offset stored in oloc and ocur.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms.PrintPreviewDialog
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class frmRegister
    ''' <summary>
    ''' Used here both to load the captions for this form and to read the language setting from the
    ''' settings XML.
    ''' </summary>
    Dim util As New Utilities
    ''' <summary>
    ''' oloc and ocur hold the form location and the cursor position at the last refresh. Their
    ''' difference is the offset that stays fixed while the window is dragged.
    ''' </summary>
    Dim oloc As New Point(0, 0)
    Dim ocur As New Point(Cursor.Position)
    ''' <summary>
    ''' Only validateControls sets this back to True. The Validating handlers can only clear it.
    ''' </summary>
    Dim dataValid As Boolean = True
    ''' <summary>
    ''' Holds the translated heading for the address block on the printed page.
    ''' </summary>
    Dim strAdres As String

    Private Sub frmRegister_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtName.Focus()
        Dim dict As Hashtable = util.ReadLanguagesWithNames("frmRegister")

        'Settings file path
        Dim iPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml"
        ' The language code chosen in the settings. Only the value "2" changes the layout below.
        Dim taalCode As String = util.getXmlElement(iPath, "//settings/language").InnerText
        Me.Text = dict("title")
        lblTitle.Text = dict("title")
        lbltittle.Text = dict("welcome")
        lblWelcome.Text = dict("lblWelcome")

        lblName.Text = dict("lblName")
        lblEmail.Text = dict("lblEmail")

        grpOptional.Text = dict("grpOptional")
        lblCompanyName.Text = dict("lblCompanyName")
        lblStreet.Text = dict("lblStreet")
        lblNumber.Text = dict("lblNumber")
        lblCity.Text = dict("lblCity")
        lblStateProvince.Text = dict("lblStateProvince")
        lblZip.Text = dict("lblZip")
        lblCountryRegion.Text = dict("lblCountryRegion")
        lblTelephone.Text = dict("lblTelephone")
        lblFax.Text = dict("lblFax")
        lblMobile.Text = dict("lblMobile")
        btnPrint.Text = dict("btnPrint")
        btnEmail.Text = dict("btnEmail")
        btnExit.Text = dict("btnExit")
        strAdres = dict("strAdres")

        'get the name of the computer
        lblcomputername.Text = Environment.MachineName

        ' For language code "2", the country label moves to x = 670 and keeps its current row.
        If taalCode = "2" Then
            lblCountryRegion.Location = New Point(670, lblCountryRegion.Location.Y)
        End If
        ' Running validation on load marks the empty required fields with error icons right away.
        validateControls()
    End Sub

    Private Sub printDoc_PrintPage(sender As Object, e As PrintPageEventArgs) Handles printDoc.PrintPage

        'Initialize variables
        Dim left As Single = e.MarginBounds.Left
        Dim top As Single = e.MarginBounds.Top
        ' Gives the number of lines that fit between the margins. For example, a margin height of
        ' 900 and a font height of 18 give 50.
        Dim UnprintedText As Single = 0

        'a font variable is needed to get the height of the currently used font
        Dim font As Font = New Font("Times New Roman", 16, FontStyle.Regular, GraphicsUnit.Pixel)

        'The MarginBounds rectangle property is used to find out how many lines can fit on a single page
        UnprintedText = e.MarginBounds.Height / font.GetHeight(e.Graphics)

        'PRINT COMMANDS

        e.Graphics.DrawString("ALP 3.0 Registration Details", font, Brushes.Black, left, top + 0 * font.GetHeight(e.Graphics), New StringFormat)
        ' Each row is drawn at top plus the row index times the font height. Rows 2, 7, 13, 17 and
        ' 18 are never drawn, so they act as blank spacing.
        e.Graphics.DrawString("----------------------------------------------", font, Brushes.Black, left, top + 1 * font.GetHeight(e.Graphics), New StringFormat)
        ' The printed labels reuse the translated captions, so the body follows the UI language
        ' while the header and footer lines stay in fixed English.
        e.Graphics.DrawString(lblName.Text + ": " + txtName.Text, font, Brushes.Black, left, top + 3 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(lblCompanyName.Text + ": " + txtCompanyName.Text, font, Brushes.Black, left, top + 4 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(lblEmail.Text + ": " + txtEmail.Text, font, Brushes.Black, left, top + 5 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString("PC: " + lblcomputername.Text, font, Brushes.Black, left, top + 6 * font.GetHeight(e.Graphics), New StringFormat)

        e.Graphics.DrawString(strAdres + ":", font, Brushes.Black, left, top + 8 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(txtStreet.Text + " " + txtNumber.Text, font, Brushes.Black, left, top + 9 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(txtZipCode.Text + " " + txtCity.Text, font, Brushes.Black, left, top + 10 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(txtStateProvince.Text, font, Brushes.Black, left, top + 11 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(txtCountryRegion.Text, font, Brushes.Black, left, top + 12 * font.GetHeight(e.Graphics), New StringFormat)

        e.Graphics.DrawString(lblFax.Text + ": " + txtFax.Text, font, Brushes.Black, left, top + 14 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(lblMobile.Text + ": " + txtMobile.Text, font, Brushes.Black, left, top + 15 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString(lblTelephone.Text + ": " + txtTelephone.Text, font, Brushes.Black, left, top + 16 * font.GetHeight(e.Graphics), New StringFormat)

        e.Graphics.DrawString("----------------------------------------------", font, Brushes.Black, left, top + 19 * font.GetHeight(e.Graphics), New StringFormat)
        e.Graphics.DrawString("Please fax to: +00 (0)0/555 01 23", font, Brushes.Black, left, top + 20 * font.GetHeight(e.Graphics), New StringFormat)

    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click

        printDoc.DocumentName = "Registration"
        dlgPrint.Document = printDoc
        dlgPrint.AllowSelection = True
        dlgPrint.AllowSomePages = True
        ' The print dialog opens only if the preview returns OK, and printing starts only if that
        ' dialog also returns OK.
        If frmPrintPreview.showPpc(printDoc) = DialogResult.OK Then
            If dlgPrint.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                printDoc.Print()
            End If
        End If
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Capturing the location and cursor again after every move means each tick applies only the
    ''' cursor movement since the previous tick.
    ''' </summary>
    Private Sub refpositions()
        oloc = Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        ' The timer runs only between mouse down and mouse up on the title label.
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' For example, if the form is at (100,100) and the cursor was at (150,110), moving the
        ' cursor to (170,130) gives (100,100) - (150,110) + (170,130) = (120,120).
        Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        ' Stopping the timer ends the drag, and the refresh records the final position.
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnMinimize_Click(sender As Object, e As EventArgs) Handles btnMinimize.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

#Region "Validation"

    Private Sub txtname_validating(sender As Object, e As CancelEventArgs) Handles txtName.Validating
        ' A name must start with exactly one uppercase letter, then at least one lowercase letter,
        ' then at least one letter or space. "John Smith" passes, "J Smith" fails, and "Abc" is
        ' the shortest kind of match.
        If txtName.Text = "" Then
            dataValid = False
            epErrorProvider.SetError(txtName, "field cannot be empty.")
        Else
            If Not Regex.IsMatch(txtName.Text, "^[A-Z]{1}[a-z]+[A-Za-z ]+$") Then
                epErrorProvider.SetError(txtName, "Data invalid. ex: 'John Smith'")
                dataValid = False
            Else
                ' Passing an empty string removes the error icon. dataValid is left as it is.
                epErrorProvider.SetError(txtName, "")
            End If
        End If
    End Sub

    Private Sub txtemail_validating(sender As Object, e As CancelEventArgs) Handles txtEmail.Validating
        If txtEmail.Text = "" Then
            dataValid = False
            epErrorProvider.SetError(txtEmail, "field cannot be empty")
        Else
            ' The pattern accepts a quoted local part, or an unquoted one with no double dots that
            ' ends in a letter or digit. After the @ it accepts a bracketed dotted-number address
            ' or dot-separated labels ending in two to six letters.
            If Not (Regex.IsMatch(txtEmail.Text, "^(?(" + Chr(34) + ")(" + Chr(34) + ".+?" + Chr(34) + "@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,6}))$")) Then
                dataValid = False
                epErrorProvider.SetError(txtEmail, "invalid email")
            Else
                epErrorProvider.SetError(txtEmail, "")
            End If
        End If
    End Sub

    Private Sub txtCompanyName_Validating(sender As Object, e As EventArgs) Handles txtCompanyName.Validating
        If txtCompanyName.Text = "" Then
            dataValid = False
            epErrorProvider.SetError(txtCompanyName, "field cannot be empty.")
        Else
            ' A company name must start with one uppercase letter followed by at least one letter
            ' or space. "Contoso" passes, while "contoso" or any name with digits fails.
            If Not Regex.IsMatch(txtCompanyName.Text, "^[A-Z]{1}[a-zA-Z ]+$") Then
                epErrorProvider.SetError(txtCompanyName, "Data invalid. ex: 'Contoso'")
                dataValid = False
            Else
                epErrorProvider.SetError(txtCompanyName, "")
            End If
        End If
    End Sub

    'Perform the validation
    Private Sub validateControls()
        ' ValidateChildren raises Validating on the child controls, so the flag ends False if any
        ' of the three checked fields fails.
        dataValid = True
        ValidateChildren()
    End Sub

    'Trigger control validation
    Private Sub validationTrigger(sender As Object, e As EventArgs) Handles txtEmail.TextChanged, txtName.TextChanged, txtCompanyName.TextChanged
        ' Each edit to any of the three checked fields revalidates all of them, so the error icons
        ' update while the user types.
        validateControls()
    End Sub

#End Region

    Private Sub btnEmail_Click(sender As Object, e As EventArgs) Handles btnEmail.Click
        ' Revalidating first makes dataValid match the current text before the message is sent.
        validateControls()
        Dim messageBody As String

        ' %0d%0a is the URL-encoded carriage return and line feed, which gives line breaks in the
        ' mailto body. The country is upper-cased, and the optional fields are added even when
        ' empty.
        messageBody = "Dear Sirs, %0d%0aPlease send me an activation file using the following data: " _
            + "%0d%0a%0d%0aCompany Name: " + txtCompanyName.Text _
            + "%0d%0aAdress:%0d%0a" + txtStreet.Text + " " + txtNumber.Text + ", " _
            + txtZipCode.Text + " " + txtCity.Text _
            + "%0d%0a" + txtStateProvince.Text + ", " + txtCountryRegion.Text.ToUpper _
            + "%0d%0aName: " + txtName.Text _
            + "%0d%0aMail: " + txtEmail.Text _
            + "%0d%0aTelehpne: " + txtTelephone.Text _
            + "%0d%0aFax: " + txtFax.Text _
            + "%0d%0aMobile: " + txtMobile.Text _
            + "%0d%0aComputername: " + lblcomputername.Text _
            + "%0d%0a%0d%0aSincerly yours, %0d%0a" + txtName.Text
        ' The mail client opens only when all three checked fields pass. Process.Start hands the
        ' mailto URI to the system's default handler.
        If dataValid Then
            Process.Start("mailto:support@vendor.example?subject=ALPv3 license activation for " + txtName.Text + ", " + txtCompanyName.Text + "&body=" + messageBody)
        End If

    End Sub

    Private Sub btnActivate_Click(sender As Object, e As EventArgs) Handles btnActivate.Click
        ' ShowDialog keeps this form blocked until the activation form closes.
        Dim frmActiv As New frmActivate
        frmActiv.ShowDialog()
    End Sub

    Private Sub frmRegister_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Draws a solid black outline along the client rectangle on every repaint.
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub
End Class
