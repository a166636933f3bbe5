''' <summary>
''' Shows a borderless custom message dialog that imitates the standard MessageBox. Each
''' showMessagebox overload sets the title, the text and an optional icon, stores the chosen button
''' set in the buttons field, maps up to three buttons to captions, and then blocks in ShowDialog.
''' The click handlers read that same field to turn a button press into a DialogResult, which closes
''' the modal form and becomes the overload's return value. Dragging the title label moves the
''' window: mouse down starts MoveTmr, each tick shifts the form by how far the cursor has moved,
''' and mouse up stops the timer. Button captions come from a language table that the constructor
''' loads once.
''' </summary>
Public Class frmMessagebox

    ''' <summary>
    ''' To use this Class you have to call it this way:
    ''' frmMessagebox.showMessagebox(Text, Title, Buttons, Type)
    ''' </summary>

    Dim util As New Utilities
    ''' <summary>
    ''' oloc and ocur are the form location and cursor position from the last drag step, and the
    ''' next tick measures movement against them.
    ''' </summary>
    Private oloc As New Point(0, 0)
    Private ocur As New Point(Cursor.Position)
    ''' <summary>
    ''' Every overload sets this before ShowDialog, and the click handlers depend on it to choose
    ''' the DialogResult for each button.
    ''' </summary>
    Private buttons As MessageBoxButtons
    'language Bartuff
    Dim strOk As String = "OK"
    ''' <summary>
    ''' These four captions start as English defaults and are replaced in New from the language
    ''' table.
    ''' </summary>
    Dim strCancel As String = "Cancel"
    Dim strYes As String = "Yes"
    Dim strNo As String = "No"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' A Hashtable returns Nothing for a key it does not hold, so a missing entry leaves that
        ' caption Nothing rather than keeping its English default.
        Dim langs As Hashtable = util.ReadLanguagesWithNames("frmAbout")
        strOk = langs("strOk")
        strCancel = langs("strCancel")
        strYes = langs("strYes")
        strNo = langs("strNo")
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Takes a fresh snapshot so that the next tick moves the form only by the cursor travel since
    ''' this one.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        ' The snapshot is taken at press time, so the first tick measures from where the drag
        ' began.
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' The form moves by the cursor's change. Example: form at (100,100), cursor previously at
        ' (150,110) and now at (160,115), gives (100,100) - (150,110) + (160,115) = (110,105).
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        ' Stopping the timer ends the drag. The form stays wherever the last tick put it.
        MoveTmr.Stop()
        refpositions()
    End Sub

    ''' <summary>
    ''' The one-argument form clears the title and the icon and always shows a single OK button.
    ''' </summary>
    Public Function showMessagebox(ByVal text As String) As DialogResult
        Me.Text = ""
        lblTitle.Text = ""
        lblText.Text = text
        pbIcon.Image = Nothing
        buttons = MessageBoxButtons.OK
        ' btnButton2 is the OK position in every layout that has OK, and AcceptButton lets Enter
        ' press it.
        Me.AcceptButton = btnButton2
        btnButton2.Text = strOk
        btnButton1.Visible = False
        btnButton2.Visible = True
        btnButton3.Visible = False
        ' ShowDialog returns when a click handler sets DialogResult or the form is closed. Its
        ' result passes straight to the caller.
        Return Me.ShowDialog
    End Function

    ''' <summary>
    ''' Same as the one-argument form, except the title is shown in both the window caption and the
    ''' title label.
    ''' </summary>
    Public Function showMessagebox(ByVal text As String, ByVal title As String) As DialogResult
            Me.Text = title
            lblTitle.Text = title
            lblText.Text = text
            pbIcon.Image = Nothing
            buttons = MessageBoxButtons.OK
            AcceptButton = btnButton2
            btnButton2.Text = strOk
            btnButton1.Visible = False
            btnButton2.Visible = True
            btnButton3.Visible = False
            Return Me.ShowDialog
    End Function

    ''' <summary>
    ''' Layouts: OK and OKCancel put OK on btnButton2 and Cancel on btnButton3. YesNoCancel uses
    ''' btnButton1, btnButton2 and btnButton3 for Yes, No and Cancel. YesNo puts Yes on btnButton2
    ''' and No on btnButton3.
    ''' </summary>
    Public Function showMessagebox(ByVal text As String, ByVal title As String, ByVal buttons As MessageBoxButtons) As DialogResult
            Me.Text = title
            lblTitle.Text = title
            lblText.Text = text
            pbIcon.Image = Nothing
            Me.buttons = buttons
            ' Enum values that match no case, such as AbortRetryIgnore, change no captions or
            ' visibility, so the buttons keep whatever an earlier call left.
            Select Case buttons
                Case MessageBoxButtons.OK
                    AcceptButton = btnButton2
                    btnButton2.Text = strOk
                    btnButton1.Visible = False
                    btnButton2.Visible = True
                    btnButton3.Visible = False
                Case MessageBoxButtons.OKCancel
                    AcceptButton = btnButton2
                    CancelButton = btnButton3
                    btnButton2.Text = strOk
                    btnButton3.Text = strCancel
                    btnButton1.Visible = False
                    btnButton2.Visible = True
                    btnButton3.Visible = True

                Case MessageBoxButtons.YesNoCancel
                    AcceptButton = btnButton1
                    CancelButton = btnButton3
                    btnButton1.Text = strYes
                    btnButton2.Text = strNo
                    btnButton3.Text = strCancel
                    btnButton1.Visible = True
                    btnButton2.Visible = True
                    btnButton3.Visible = True

                Case MessageBoxButtons.YesNo
                    AcceptButton = btnButton2
                    CancelButton = btnButton3
                    btnButton1.Text = ""
                    btnButton2.Text = strYes
                    btnButton3.Text = strNo
                    btnButton1.Visible = False
                    btnButton2.Visible = True
                    btnButton3.Visible = True
                Case MessageBoxButtons.OK
                AcceptButton = btnButton1
                btnButton2.Text = "OK"
                btnButton1.Visible = False
                btnButton2.Visible = True
                btnButton3.Visible = False
            End Select
            Return Me.ShowDialog

    End Function

    ''' <summary>
    ''' Adds an icon to the three-argument behaviour. The button handling below is the same case for
    ''' case.
    ''' </summary>
    Public Function showMessagebox(ByVal text As String, _
                         ByVal title As String, _
                         ByVal buttons As MessageBoxButtons, _
                         ByVal type As MessageBoxIcon) As DialogResult
            Me.Text = title
            lblTitle.Text = title
            lblText.Text = text
            ' Asterisk, Exclamation, Hand and Stop share their numeric values with Information,
            ' Warning and Error, so they also land in those cases.
            Select Case type
                Case MessageBoxIcon.Error
                    ' ResourceManager.GetObject returns Nothing when no resource has that name,
                    ' and the picture box is then left empty.
                    pbIcon.Image = My.Resources.ResourceManager.GetObject("_error")
                Case MessageBoxIcon.Information
                    pbIcon.Image = My.Resources.ResourceManager.GetObject("info")
                Case MessageBoxIcon.Question
                    pbIcon.Image = My.Resources.ResourceManager.GetObject("question")
                Case MessageBoxIcon.Warning
                    pbIcon.Image = My.Resources.ResourceManager.GetObject("warning")
                Case MessageBoxIcon.None
                    pbIcon.Image = Nothing
                Case MessageBoxIcon.None
                    pbIcon.Image = Nothing
            End Select
            Me.buttons = buttons
            Select Case buttons
                Case MessageBoxButtons.OK
                    AcceptButton = btnButton2
                    btnButton2.Text = strOk
                    btnButton1.Visible = False
                    btnButton2.Visible = True
                    btnButton3.Visible = False
                Case MessageBoxButtons.OKCancel
                    AcceptButton = btnButton2
                    CancelButton = btnButton3
                    btnButton2.Text = strOk
                    btnButton3.Text = strCancel
                    btnButton1.Visible = False
                    btnButton2.Visible = True
                    btnButton3.Visible = True

                Case MessageBoxButtons.YesNoCancel
                    AcceptButton = btnButton1
                    CancelButton = btnButton3
                    btnButton1.Text = strYes
                    btnButton2.Text = strNo
                    btnButton3.Text = strCancel
                    btnButton1.Visible = True
                    btnButton2.Visible = True
                    btnButton3.Visible = True

                Case MessageBoxButtons.YesNo
                    AcceptButton = btnButton2
                    CancelButton = btnButton3
                    btnButton1.Text = ""
                    btnButton2.Text = strYes
                    btnButton3.Text = strNo
                    btnButton1.Visible = False
                    btnButton2.Visible = True
                    btnButton3.Visible = True

                Case MessageBoxButtons.OK
                    AcceptButton = btnButton1
                    btnButton2.Text = "OK"
                    btnButton1.Visible = False
                    btnButton2.Visible = True
                    btnButton3.Visible = False
            End Select
            Return Me.ShowDialog
            End Function

    ''' <summary>
    ''' Only the YesNoCancel layout shows this button, and there it answers Yes. The other cases
    ''' leave DialogResult untouched, so the form stays open.
    ''' </summary>
    Private Sub btnButton1_Click(sender As Object, e As EventArgs) Handles btnButton1.Click
        Select Case buttons
            Case MessageBoxButtons.OK
            Case MessageBoxButtons.OKCancel
            Case MessageBoxButtons.YesNoCancel
                Me.DialogResult = Windows.Forms.DialogResult.Yes
            Case MessageBoxButtons.YesNo
        End Select
    End Sub

    ''' <summary>
    ''' Assigning DialogResult on a form shown with ShowDialog closes it and hands that value back
    ''' to showMessagebox.
    ''' </summary>
    Private Sub btnButton2_Click(sender As Object, e As EventArgs) Handles btnButton2.Click
        Select Case buttons
            Case MessageBoxButtons.OK
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Case MessageBoxButtons.OKCancel
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Case MessageBoxButtons.YesNoCancel
                Me.DialogResult = Windows.Forms.DialogResult.No
            Case MessageBoxButtons.YesNo
                Me.DialogResult = Windows.Forms.DialogResult.Yes
        End Select
    End Sub

    ''' <summary>
    ''' The exit button answers Cancel whatever the button set is, even for OK or YesNo layouts.
    ''' </summary>
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnButton3_Click(sender As Object, e As EventArgs) Handles btnButton3.Click
        ' btnButton3 is the dismiss position. It is Cancel in the two layouts that have Cancel and
        ' No in YesNo. For OK it is hidden and does nothing.
        If buttons = MessageBoxButtons.YesNoCancel Or buttons = MessageBoxButtons.OKCancel Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ElseIf buttons = MessageBoxButtons.YesNo Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If

    End Sub

    Private Sub frmMessagebox_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' The form has no standard frame, so a solid black line is drawn around the client area on
        ' every repaint.
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub
End Class
