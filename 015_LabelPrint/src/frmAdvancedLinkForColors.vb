''' <summary>
''' A dialog that pairs a chosen column with a color set and hands the result back as a Colorlink
''' through getLink. The constructor fills the column list and creates the link. OK either loads a
''' named color set or, for "Custom", keeps colors already set from the editor. The Edit button
''' works only for the seventh color-set entry. Dragging the title label moves the window through a
''' timer that tracks the cursor.
''' </summary>
Public Class frmAdvancedLinkForColors
    Dim link As Colorlink
    Dim util As Utilities
    ''' <summary>
    ''' Window location and cursor position saved at the last drag step; each tick moves the window
    ''' by how far the cursor has moved since then.
    ''' </summary>
    Private oloc As Point = New Point(0, 0)
    Private ocur As Point = New Point(Cursor.Position())
    Private Sub refpositions()
        oloc = Me.Location()
        ocur = Cursor.Position()
        Me.Refresh()
    End Sub
    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub
    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' With the window at (100,100) and the cursor moving from (150,110) to (160,115), the new
        ' location is (110,105); refpositions then resets both points so the next tick counts only
        ' new movement.
        Me.Location() = oloc - ocur + Cursor.Position()
        refpositions()
    End Sub
    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' For "Custom" nothing is loaded, so any colors stored by btnEdit_Click stay in the link.
        If Not cboColorSet.SelectedItem.Equals("Custom") Then
            link.setColorset(util.loadColors(cboColorSet.SelectedItem))
        End If
        link.columnName = cboColumn.SelectedItem
        link.colorSetName = cboColorSet.SelectedItem
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        Dim editform = New frmEditColorSets
        Dim res As DialogResult
        res = editform.ShowDialog()
        If res = DialogResult.OK Then
            ' A cancelled edit leaves the link's current colors as they were.
            link.setColorset(editform.getColors())
        End If
        editform.Dispose()
    End Sub

    Sub New(ByVal list As ArrayList)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        util = New Utilities
        btnEdit.Enabled = False
        cboColorSet.SelectedIndex = 0

        For Each element As String In list
            cboColumn.Items.Add(element)
        Next
        ' The list must hold at least one entry, or selecting index 0 fails.
        cboColumn.SelectedIndex = 0

        link = New Colorlink()
    End Sub

    Private Sub cboColorSet_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboColorSet.SelectedIndexChanged
        ' Only the seventh entry, index 6, unlocks editing.
        If cboColorSet.SelectedIndex = 6 Then
            btnEdit.Enabled = True
        Else
            btnEdit.Enabled = False
        End If
    End Sub
    Public Function getLink() As Colorlink
        Return link
    End Function

    Private Sub frmAdvancedLinkForColors_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim langs As Hashtable = util.ReadLanguagesWithNames("frmAdvancedLinkForColors")

        Me.Text = langs("title")
        lblTitle.Text = langs("title")
        lblTextfield.Text = langs("lblTextField")
        lblColorset.Text = langs("lblColorset")
        btnEdit.Text = langs("btnEdit")
        OK_Button.Text = langs("OK_Button")
        Cancel_Button.Text = langs("Cancel_Button")
    End Sub

    Private Sub frmAdvancedLinkForColors_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
