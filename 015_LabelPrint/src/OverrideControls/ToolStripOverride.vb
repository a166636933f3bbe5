' Lets the professional renderer draw its normal tool strip border first, then draws a solid white
' border over the affected bounds, so the white line is drawn last.
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace OverrideControls
Public Class ToolStripOverride
    Inherits ToolStripProfessionalRenderer
    Protected Overrides Sub OnRenderToolStripBorder(e As ToolStripRenderEventArgs)
        MyBase.OnRenderToolStripBorder(e)  ' Call remaining code
        Dim My_Border_Color As New System.Drawing.Color 'Add new Color
        My_Border_Color = Color.White
        ControlPaint.DrawBorder(e.Graphics, e.AffectedBounds, My_Border_Color, ButtonBorderStyle.Solid)
    End Sub
End Class
End Namespace
