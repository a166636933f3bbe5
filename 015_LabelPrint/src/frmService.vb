Public Class frmService

    Private oloc As New Point(0, 0)
    Private ocur As New Point(Cursor.Position)
    Private util As New Utilities

    '--- Stores form's original location and mouse cursor position.
    Private Sub refpositions()
        oloc = Location
        ocur = Cursor.Position
        Refresh()
    End Sub
    '--- On MouseDown on the title label enables the move timer and calls refpositions.
    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub
    '--- On every tick the timer moves the form by the amount the user has moved the mouse.
    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' The form moves by the cursor's travel since the last baseline. For example, a form at
        ' (100,100) with the cursor going from (500,300) to (510,305) moves to (110,105).
        Me.Location = oloc - ocur + Cursor.Position
        ' Re-baselines every tick, so each tick applies only the new movement, not the whole drag
        ' again.
        refpositions()
    End Sub
    '--- Disables the move timer.
    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub
    '--- Exits the form.
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub frmService_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Const_Form As String = "frmService"
        Dim LangValues As Hashtable
        LangValues = util.ReadLanguagesWithNames(Const_Form)

        ' A key missing from the table yields Nothing, which leaves that caption empty.
        Text = LangValues.Item("title")
        lblTitle.Text = LangValues.Item("title")
        grpServiceCodes.Text = LangValues.Item("ServiceCodes")
        lblContractCode.Text = LangValues.Item("ContractCode")
        lblResetCode.Text = LangValues.Item("ResetCode")

        btnOk.Text = LangValues.Item("btnOk")
        btnCancel.Text = LangValues.Item("btnCancel")
    End Sub

    Private Sub frmService_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub
End Class
