''' <summary>
''' Second wizard step, where the user chooses whether to enter new data or select existing data
''' before moving on. The window is dragged by its title label, takes its captions from a language
''' table, and nudges its buttons according to the language code in the settings XML. The label path
''' given to the constructor is passed unchanged to whichever third-step form Next opens. Previous
''' reopens the first step. Each text label is paired with a shape, and both are recoloured together
''' so they behave as one button.
''' </summary>
Public Class frmWizardSt2
    Private util As New Utilities
    ''' <summary>
    ''' oloc and ocur hold the form location and cursor position from the last sample; their
    ''' difference is the fixed offset that keeps the grab point under the cursor while dragging.
    ''' </summary>
    Private oloc As New System.Drawing.Point(0, 0)
    Private ocur As New System.Drawing.Point(Cursor.Position())
    Dim labelPath As String

    ''' <summary>
    ''' Re-sampling after every move makes each timer tick measure only the cursor movement since
    ''' the previous tick.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Dragging is polled by MoveTmr instead of MouseMove, and the positions are sampled here so
    ''' the first tick starts from the grab point.
    ''' </summary>
    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' Example: form at (100,100) and cursor at (150,110), then the cursor moves to (160,115),
        ' giving 100-150+160 and 100-110+115, so the form lands at (110,105).
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Public Sub New(labelPath As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.labelPath = labelPath
    End Sub

    Private Sub frmWizardSt2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The base width is 361, and language code "2" widens it to 410 below.
        Me.Size = New System.Drawing.Size(361, 363)
        'Language
        Dim langlist As Hashtable = util.ReadLanguagesWithNames("frmWizardSt2")
        Dim settingsPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Dim path As String = settingsPath & "\ALP\" & "settings\" & "Settings.xml"
        Dim LanguageNodeText As String

        ' The code is read from Settings.xml under the ALP\settings folder in the user's Documents
        ' folder and only selects the layout nudges below.
        LanguageNodeText = util.getXmlElement(path, "//settings/language").InnerText
        Me.Text = langlist.Item("title")
        lblTitle.Text = langlist.Item("title")
        lblStep2.Text = langlist.Item("lblStep2")
        lblSelectMode.Text = langlist.Item("lblSelectMode")
        rdbNewData.Text = langlist.Item("rdbNewData")
        lblNewData.Text = langlist.Item("lblNewData")
        rdbSelectData.Text = langlist.Item("rdbSelectData")
        lblSelectData.Text = langlist.Item("lblSelectData")

        lblNoDataFound.Text = langlist.Item("lblNoDataFound")
        lblPrevious.Text = langlist.Item("lblPrevious")
        lblNext.Text = langlist.Item("lblNext")

        ' Each known code moves Next a few pixels left and pins Previous to a fixed X; any other
        ' value keeps the designer layout.
        If LanguageNodeText = "1" Then
            lblNext.Location = New Point((lblNext.Location.X - 5), lblNext.Location.Y)
            lblPrevious.Location = New Point(13, lblPrevious.Location.Y)
        ElseIf LanguageNodeText = "2" Then
            lblNext.Location = New Point((lblNext.Location.X - 7), lblNext.Location.Y)
            lblPrevious.Location = New Point(16, lblPrevious.Location.Y)
            Me.Size = New System.Drawing.Size(410, 363)
        ElseIf LanguageNodeText = "3" Then
            lblNext.Location = New Point((lblNext.Location.X - 5), lblNext.Location.Y)
            lblPrevious.Location = New Point(7, lblPrevious.Location.Y)
        ElseIf LanguageNodeText = "4" Then
            lblNext.Location = New Point((lblNext.Location.X - 6), lblNext.Location.Y)
            lblPrevious.Location = New Point(13, lblPrevious.Location.Y)
        End If
    End Sub

    Private Sub lblPrevious_Click(sender As Object, e As EventArgs) Handles lblPrevious.Click, osPrevious.Click
        util.SwitchForms(New frmWizard, Me)
    End Sub

    ''' <summary>
    ''' Any state other than rdbNewData checked, including neither option checked, leads to
    ''' frmWizardSt3b.
    ''' </summary>
    Private Sub lblNext_Click(sender As Object, e As EventArgs) Handles lblNext.Click, osNext.Click
        If rdbNewData.Checked Then
            util.SwitchForms(New frmWizardSt3(labelPath), Me)
        Else
            util.SwitchForms(New frmWizardSt3b(labelPath), Me)
        End If
    End Sub

    ''' <summary>
    ''' Press and leave restore Gainsboro while enter sets Silver, so after a press the button stays
    ''' Gainsboro even while the cursor is still over it.
    ''' </summary>
    Private Sub lblPrevious_MouseDown(sender As Object, e As MouseEventArgs) Handles lblPrevious.MouseDown, osPrevious.MouseDown
        lblPrevious.BackColor = Color.Gainsboro
        osPrevious.FillColor = Color.Gainsboro
    End Sub
    Private Sub lblPrevious_MouseEnter(sender As Object, e As EventArgs) Handles lblPrevious.MouseEnter, osPrevious.MouseEnter
        lblPrevious.BackColor = Color.Silver
        osPrevious.FillColor = Color.Silver
    End Sub
    Private Sub lblPrevious_MouseLeave(sender As Object, e As EventArgs) Handles lblPrevious.MouseLeave, osPrevious.MouseLeave
        lblPrevious.BackColor = Color.Gainsboro
        osPrevious.FillColor = Color.Gainsboro
    End Sub
    Private Sub lblNext_MouseDown(sender As Object, e As MouseEventArgs) Handles lblNext.MouseDown, osNext.MouseDown
        lblNext.BackColor = Color.Gainsboro
        osNext.FillColor = Color.Gainsboro
    End Sub
    Private Sub lblNext_MouseEnter(sender As Object, e As EventArgs) Handles lblNext.MouseEnter, osNext.MouseEnter
        lblNext.BackColor = Color.Silver
        osNext.FillColor = Color.Silver
    End Sub
    Private Sub lblNext_MouseLeave(sender As Object, e As EventArgs) Handles lblNext.MouseLeave, osNext.MouseLeave
        lblNext.BackColor = Color.Gainsboro
        osNext.FillColor = Color.Gainsboro
    End Sub

    Private Sub frmWizardSt2_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' The one-pixel black frame is redrawn around the client area on every paint.
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub

End Class
