Partial Class frmLabelEditor
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblFontFamily As System.Windows.Forms.Label
    Friend WithEvents grpGeneral As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnGroup As System.Windows.Forms.Button
    Friend WithEvents btnToFront As System.Windows.Forms.Button
    Friend WithEvents btnToBack As System.Windows.Forms.Button
    Friend WithEvents btnToTop As System.Windows.Forms.Button
    Friend WithEvents btnToVerticalCenter As System.Windows.Forms.Button
    Friend WithEvents btnToBottom As System.Windows.Forms.Button
    Friend WithEvents btnHorizontalFoldLines As System.Windows.Forms.Button
    Friend WithEvents btnVerticalFolding As System.Windows.Forms.Button
    Friend WithEvents btnAlignLeft As System.Windows.Forms.Button
    Friend WithEvents btnAlignHorizontalCenter As System.Windows.Forms.Button
    Friend WithEvents btnAlignRight As System.Windows.Forms.Button
    Friend WithEvents btnTurnLeft As System.Windows.Forms.Button
    Friend WithEvents btnTurnRight As System.Windows.Forms.Button
    Friend WithEvents lblTurnImage As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tmrDragging As System.Windows.Forms.Timer
    Friend WithEvents btnUngroup As System.Windows.Forms.Button
    Friend WithEvents btnForeColor As System.Windows.Forms.Button
    Friend WithEvents dlgForeColor As System.Windows.Forms.ColorDialog
    Friend WithEvents lstGroups As System.Windows.Forms.ListBox
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents pnlResize As System.Windows.Forms.Panel
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
    Friend WithEvents RszTmr As System.Windows.Forms.Timer
    Friend WithEvents btnAdvancedLink As System.Windows.Forms.Button
    Friend WithEvents btnShowGrid As System.Windows.Forms.Button
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents tmrControlDragging As System.Windows.Forms.Timer
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnUndo As System.Windows.Forms.Button
End Class
