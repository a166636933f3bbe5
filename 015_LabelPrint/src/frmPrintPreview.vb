' Shows a print preview in a window with its own title, close, minimize and maximize controls.
' Moving and resizing are done by timers that poll the cursor while a mouse button is held on the
' title label or the resize panel. Moving compares oloc and ocur, the last window and cursor
' positions. Resizing compares appSize and curPos, the size and cursor taken at mouse-down.
' showPpc attaches a document and shows the window modally.
Imports System.Drawing.Printing

Public Class frmPrintPreview

    Dim oloc As New Point(0, 0)
    Dim ocur As New Point(Cursor.Position)
    Dim curPos As New Point(0, 0)
    Dim appSize As New Point(0, 0)
    Dim restoreHeight As Integer = Me.Height
    Dim restoreWidth As Integer = Me.Width


    Private Sub frmPrintPreview_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Saves the loaded size as the size to go back to when the window is restored from the
        ' maximized state.
        restoreHeight = Me.Height
        restoreWidth = Me.Width
    End Sub

    Private Sub Sync()
        curPos = Cursor.Position
        appSize = Me.Size
    End Sub
    Private Sub refpositions()
        'Refresh ocur points & oloc points, since oloc & ocur are needed to determine the movement of the application
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' Adds only the cursor movement since the last tick; e.g. oloc (100,100), ocur (150,110)
        ' and cursor (160,115) give (110,105). refpositions then resets the baseline.
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub pnlResize_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlResize.MouseDown
        RszTmr.Start()
        Sync()
    End Sub

    Private Sub pnlResize_MouseUp(sender As Object, e As MouseEventArgs) Handles pnlResize.MouseUp
        RszTmr.Stop()
        Sync()
    End Sub

    Private Sub RszTmr_Tick(sender As Object, e As EventArgs) Handles RszTmr.Tick
        ' appSize and curPos change only in Sync, so the size follows the total movement since
        ' mouse-down; e.g. (400,300), down at (500,400), cursor (520,390) give (420,290).
        Me.Size = appSize - curPos + Cursor.Position
        refpositions()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnMinimize_Click(sender As Object, e As EventArgs) Handles btnMinimize.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub btnMaximize_Click(sender As Object, e As EventArgs) Handles btnMaximize.Click, lblTitle.MouseDoubleClick
        Dim scH = Screen.PrimaryScreen.WorkingArea.Height
        Dim scW = Screen.PrimaryScreen.WorkingArea.Width
        Dim loc = New Point(0, 0)
        Dim state As Boolean = False 'state true = maximized

        ' Any one match counts as maximized, so a window merely placed at (0,0) is restored, not
        ' maximized.
        If Me.Height = scH Or Me.Width = scW Or Me.Location = loc Then
            state = True
        Else
            state = False
        End If

        If state = True Then
            Me.Height = restoreHeight
            Me.Width = restoreWidth
            ' Restoring centers the window in the working area of the primary screen.
            Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
            Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
        ElseIf state = False Then
            ' Keeps the current size so the next toggle returns to it.
            restoreHeight = Me.Height
            restoreWidth = Me.Width
            Me.Location = New Point(0, 0)
            Me.Height = Screen.PrimaryScreen.WorkingArea.Height
            Me.Width = Screen.PrimaryScreen.WorkingArea.Width
        End If

    End Sub

    Public Function showPpc(printDocument As PrintDocument) As DialogResult

        'Mulailah sesi pratinjau cetak
        Me.ppcPrintPreview.Document = printDocument
        ' ShowDialog blocks until the form closes; any result except OK is returned as Cancel.
        Dim drResult = Me.ShowDialog()

        'Tunggu form ditutup. Jika pengguna maksudnya klik tombol 'Print', gunakan dokumen cetak yang sama dengan yang digunakan oleh pratinjau cetak
        If drResult = Windows.Forms.DialogResult.OK Then
            Return DialogResult.OK
        End If

        'Pengguna menutup formulir dan skrip tidak dapat melacak sesuatu yang kami masih bisa keluar sekarang
        Return DialogResult.Cancel
    End Function

    Private Sub frmPrintPreview_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Draws a solid black outline around the client area on every repaint.
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub
End Class
