Partial Class frmLabelEditor
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLabelEditor))
        Me.pnlWorkPanel = New System.Windows.Forms.Panel()
        Me.pnlMoveDataGrid = New LabelPrint.MovablePanel()
        Me.lstGroups = New System.Windows.Forms.ListBox()
        Me.pnlLabel = New System.Windows.Forms.PictureBox()
        Me.cmsLabel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiQuickLinkSelector = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotLinkedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiRotateLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRotateRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiPositionOnLabel = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTop = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiBottom = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiAlign = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAlignLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAlignCenter = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAlignRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblLabelName = New System.Windows.Forms.Label()
        Me.dlgFontChooser = New System.Windows.Forms.FontDialog()
        Me.dlgColor = New System.Windows.Forms.ColorDialog()
        Me.dtsData = New System.Data.DataSet()
        Me.ssStatus = New System.Windows.Forms.StatusStrip()
        Me.tslblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslblLink = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pnlToolbar = New System.Windows.Forms.Panel()
        Me.grpPositioning = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTop = New System.Windows.Forms.TextBox()
        Me.txtLeft = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtHeigth = New System.Windows.Forms.TextBox()
        Me.txtWidth = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me.btnBotomLabel = New System.Windows.Forms.Button()
        Me.btnTopLabel = New System.Windows.Forms.Button()
        Me.btnRightLabel = New System.Windows.Forms.Button()
        Me.btnLeftLabel = New System.Windows.Forms.Button()
        Me.btnAlignHorizontalCenter = New System.Windows.Forms.Button()
        Me.btnAlignRight = New System.Windows.Forms.Button()
        Me.btnAlignLeft = New System.Windows.Forms.Button()
        Me.btnToBottom = New System.Windows.Forms.Button()
        Me.btnToVerticalCenter = New System.Windows.Forms.Button()
        Me.btnToTop = New System.Windows.Forms.Button()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnRight = New System.Windows.Forms.Button()
        Me.btnLeft = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.ShapeContainer4 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.OvalShape1 = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.grpAddElements = New System.Windows.Forms.GroupBox()
        Me.btnAddImage = New System.Windows.Forms.Button()
        Me.btnAddLogo = New System.Windows.Forms.Button()
        Me.btnDrawLine = New System.Windows.Forms.Button()
        Me.btnAddBarcode = New System.Windows.Forms.Button()
        Me.btnText = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.grpEditing = New System.Windows.Forms.GroupBox()
        Me.btnTextCenter = New System.Windows.Forms.Button()
        Me.btnTextAlignRight = New System.Windows.Forms.Button()
        Me.btnTextAlignLeft = New System.Windows.Forms.Button()
        Me.btnForeColor = New System.Windows.Forms.Button()
        Me.btnBold = New System.Windows.Forms.Button()
        Me.btnItalic = New System.Windows.Forms.Button()
        Me.btnUnderline = New System.Windows.Forms.Button()
        Me.btnStrikeOut = New System.Windows.Forms.Button()
        Me.btnBackColor = New System.Windows.Forms.Button()
        Me.cboFontSize = New System.Windows.Forms.ComboBox()
        Me.lblFontSize = New System.Windows.Forms.Label()
        Me.cboFontFamily = New System.Windows.Forms.ComboBox()
        Me.lblFontFamily = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.lsHorEditing2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lsHorEditing1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.grpGeneral = New System.Windows.Forms.GroupBox()
        Me.btnUndo = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.btnShowGrid = New System.Windows.Forms.Button()
        Me.btnUngroup = New System.Windows.Forms.Button()
        Me.btnAdvancedLink = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.btnGroup = New System.Windows.Forms.Button()
        Me.btnToFront = New System.Windows.Forms.Button()
        Me.btnToBack = New System.Windows.Forms.Button()
        Me.btnHorizontalFoldLines = New System.Windows.Forms.Button()
        Me.btnVerticalFolding = New System.Windows.Forms.Button()
        Me.btnTurnLeft = New System.Windows.Forms.Button()
        Me.btnTurnRight = New System.Windows.Forms.Button()
        Me.lblTurnImage = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lsHorGeneral2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lsHorGeneral1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tmrDragging = New System.Windows.Forms.Timer(Me.components)
        Me.dlgForeColor = New System.Windows.Forms.ColorDialog()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.RszTmr = New System.Windows.Forms.Timer(Me.components)
        Me.tmrControlDragging = New System.Windows.Forms.Timer(Me.components)
        Me.pnlResize = New System.Windows.Forms.Panel()
        Me.pnlWorkPanel.SuspendLayout()
        CType(Me.pnlLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLabel.SuspendLayout()
        CType(Me.dtsData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ssStatus.SuspendLayout()
        Me.pnlToolbar.SuspendLayout()
        Me.grpPositioning.SuspendLayout()
        Me.grpAddElements.SuspendLayout()
        Me.grpEditing.SuspendLayout()
        Me.grpGeneral.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlWorkPanel
        '
        Me.pnlWorkPanel.AutoScroll = True
        Me.pnlWorkPanel.BackColor = System.Drawing.Color.Transparent
        Me.pnlWorkPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlWorkPanel.Controls.Add(Me.pnlMoveDataGrid)
        Me.pnlWorkPanel.Controls.Add(Me.lstGroups)
        Me.pnlWorkPanel.Controls.Add(Me.pnlLabel)
        Me.pnlWorkPanel.Location = New System.Drawing.Point(6, 27)
        Me.pnlWorkPanel.Name = "pnlWorkPanel"
        Me.pnlWorkPanel.Size = New System.Drawing.Size(1137, 435)
        Me.pnlWorkPanel.TabIndex = 2
        '
        'pnlMoveDataGrid
        '
        Me.pnlMoveDataGrid.BackColor = System.Drawing.Color.SteelBlue
        Me.pnlMoveDataGrid.dataSet = Nothing
        Me.pnlMoveDataGrid.Location = New System.Drawing.Point(21, 248)
        Me.pnlMoveDataGrid.Name = "pnlMoveDataGrid"
        Me.pnlMoveDataGrid.Size = New System.Drawing.Size(632, 145)
        Me.pnlMoveDataGrid.TabIndex = 13
        Me.pnlMoveDataGrid.Visible = False
        '
        'lstGroups
        '
        Me.lstGroups.BackColor = System.Drawing.Color.SteelBlue
        Me.lstGroups.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstGroups.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstGroups.ForeColor = System.Drawing.Color.White
        Me.lstGroups.FormattingEnabled = True
        Me.lstGroups.ItemHeight = 18
        Me.lstGroups.Location = New System.Drawing.Point(659, 248)
        Me.lstGroups.Name = "lstGroups"
        Me.lstGroups.Size = New System.Drawing.Size(134, 146)
        Me.lstGroups.TabIndex = 12
        Me.lstGroups.Visible = False
        '
        'pnlLabel
        '
        Me.pnlLabel.BackColor = System.Drawing.Color.White
        Me.pnlLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLabel.ContextMenuStrip = Me.cmsLabel
        Me.pnlLabel.Location = New System.Drawing.Point(21, 21)
        Me.pnlLabel.Name = "pnlLabel"
        Me.pnlLabel.Size = New System.Drawing.Size(772, 148)
        Me.pnlLabel.TabIndex = 3
        Me.pnlLabel.TabStop = False
        '
        'cmsLabel
        '
        Me.cmsLabel.BackColor = System.Drawing.Color.Gainsboro
        Me.cmsLabel.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmsLabel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCut, Me.tsmiCopy, Me.tsmiPaste, Me.tsmiDelete, Me.tsmiQuickLinkSelector, Me.tsSeparator, Me.tsmiRotateLeft, Me.tsmiRotateRight, Me.tsmiPositionOnLabel, Me.ToolStripSeparator1, Me.tsmiAlign})
        Me.cmsLabel.Name = "cmsLabel"
        Me.cmsLabel.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.cmsLabel.Size = New System.Drawing.Size(194, 214)
        '
        'tsmiCut
        '
        Me.tsmiCut.Name = "tsmiCut"
        Me.tsmiCut.Size = New System.Drawing.Size(193, 22)
        Me.tsmiCut.Text = "Cut"
        '
        'tsmiCopy
        '
        Me.tsmiCopy.Name = "tsmiCopy"
        Me.tsmiCopy.Size = New System.Drawing.Size(193, 22)
        Me.tsmiCopy.Text = "Copy"
        '
        'tsmiPaste
        '
        Me.tsmiPaste.Name = "tsmiPaste"
        Me.tsmiPaste.Size = New System.Drawing.Size(193, 22)
        Me.tsmiPaste.Text = "Paste"
        '
        'tsmiDelete
        '
        Me.tsmiDelete.Name = "tsmiDelete"
        Me.tsmiDelete.Size = New System.Drawing.Size(193, 22)
        Me.tsmiDelete.Text = "Delete"
        '
        'tsmiQuickLinkSelector
        '
        Me.tsmiQuickLinkSelector.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NotLinkedToolStripMenuItem})
        Me.tsmiQuickLinkSelector.Name = "tsmiQuickLinkSelector"
        Me.tsmiQuickLinkSelector.Size = New System.Drawing.Size(193, 22)
        Me.tsmiQuickLinkSelector.Text = "Quick Link Selector"
        '
        'NotLinkedToolStripMenuItem
        '
        Me.NotLinkedToolStripMenuItem.Name = "NotLinkedToolStripMenuItem"
        Me.NotLinkedToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.NotLinkedToolStripMenuItem.Text = "Not Linked"
        '
        'tsSeparator
        '
        Me.tsSeparator.Name = "tsSeparator"
        Me.tsSeparator.Size = New System.Drawing.Size(190, 6)
        '
        'tsmiRotateLeft
        '
        Me.tsmiRotateLeft.Name = "tsmiRotateLeft"
        Me.tsmiRotateLeft.Size = New System.Drawing.Size(193, 22)
        Me.tsmiRotateLeft.Text = "Rotate Left"
        '
        'tsmiRotateRight
        '
        Me.tsmiRotateRight.Name = "tsmiRotateRight"
        Me.tsmiRotateRight.Size = New System.Drawing.Size(193, 22)
        Me.tsmiRotateRight.Text = "Rotate Right"
        '
        'tsmiPositionOnLabel
        '
        Me.tsmiPositionOnLabel.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTop, Me.tsmiLeft, Me.tsmiRight, Me.tsmiBottom})
        Me.tsmiPositionOnLabel.Name = "tsmiPositionOnLabel"
        Me.tsmiPositionOnLabel.Size = New System.Drawing.Size(193, 22)
        Me.tsmiPositionOnLabel.Text = "Position On Label"
        '
        'tsmiTop
        '
        Me.tsmiTop.Name = "tsmiTop"
        Me.tsmiTop.Size = New System.Drawing.Size(122, 22)
        Me.tsmiTop.Text = "Top"
        '
        'tsmiLeft
        '
        Me.tsmiLeft.Name = "tsmiLeft"
        Me.tsmiLeft.Size = New System.Drawing.Size(122, 22)
        Me.tsmiLeft.Text = "Left"
        '
        'tsmiRight
        '
        Me.tsmiRight.Name = "tsmiRight"
        Me.tsmiRight.Size = New System.Drawing.Size(122, 22)
        Me.tsmiRight.Text = "Right"
        '
        'tsmiBottom
        '
        Me.tsmiBottom.Name = "tsmiBottom"
        Me.tsmiBottom.Size = New System.Drawing.Size(122, 22)
        Me.tsmiBottom.Text = "Bottom"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(190, 6)
        Me.ToolStripSeparator1.Visible = False
        '
        'tsmiAlign
        '
        Me.tsmiAlign.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAlignLeft, Me.tsmiAlignCenter, Me.tsmiAlignRight})
        Me.tsmiAlign.Name = "tsmiAlign"
        Me.tsmiAlign.Size = New System.Drawing.Size(193, 22)
        Me.tsmiAlign.Text = "Align"
        Me.tsmiAlign.Visible = False
        '
        'tsmiAlignLeft
        '
        Me.tsmiAlignLeft.Name = "tsmiAlignLeft"
        Me.tsmiAlignLeft.Size = New System.Drawing.Size(118, 22)
        Me.tsmiAlignLeft.Text = "Left"
        '
        'tsmiAlignCenter
        '
        Me.tsmiAlignCenter.Name = "tsmiAlignCenter"
        Me.tsmiAlignCenter.Size = New System.Drawing.Size(118, 22)
        Me.tsmiAlignCenter.Text = "Center"
        '
        'tsmiAlignRight
        '
        Me.tsmiAlignRight.Name = "tsmiAlignRight"
        Me.tsmiAlignRight.Size = New System.Drawing.Size(118, 22)
        Me.tsmiAlignRight.Text = "Right"
        '
        'lblLabelName
        '
        Me.lblLabelName.AutoSize = True
        Me.lblLabelName.Location = New System.Drawing.Point(12, 6)
        Me.lblLabelName.Name = "lblLabelName"
        Me.lblLabelName.Size = New System.Drawing.Size(0, 18)
        Me.lblLabelName.TabIndex = 5
        '
        'dlgFontChooser
        '
        Me.dlgFontChooser.AllowScriptChange = False
        Me.dlgFontChooser.Color = System.Drawing.SystemColors.ControlText
        '
        'dtsData
        '
        Me.dtsData.DataSetName = "NewDataSet"
        '
        'ssStatus
        '
        Me.ssStatus.BackColor = System.Drawing.Color.SteelBlue
        Me.ssStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslblStatus, Me.tslblLink})
        Me.ssStatus.Location = New System.Drawing.Point(0, 602)
        Me.ssStatus.Name = "ssStatus"
        Me.ssStatus.Size = New System.Drawing.Size(1155, 23)
        Me.ssStatus.SizingGrip = False
        Me.ssStatus.TabIndex = 0
        '
        'tslblStatus
        '
        Me.tslblStatus.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tslblStatus.ForeColor = System.Drawing.Color.White
        Me.tslblStatus.Name = "tslblStatus"
        Me.tslblStatus.Size = New System.Drawing.Size(46, 18)
        Me.tslblStatus.Text = "Ready"
        '
        'tslblLink
        '
        Me.tslblLink.Name = "tslblLink"
        Me.tslblLink.Size = New System.Drawing.Size(0, 18)
        '
        'pnlToolbar
        '
        Me.pnlToolbar.BackColor = System.Drawing.Color.SteelBlue
        Me.pnlToolbar.Controls.Add(Me.grpPositioning)
        Me.pnlToolbar.Controls.Add(Me.grpAddElements)
        Me.pnlToolbar.Controls.Add(Me.grpEditing)
        Me.pnlToolbar.Controls.Add(Me.grpGeneral)
        Me.pnlToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlToolbar.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlToolbar.ForeColor = System.Drawing.Color.White
        Me.pnlToolbar.Location = New System.Drawing.Point(0, 27)
        Me.pnlToolbar.Name = "pnlToolbar"
        Me.pnlToolbar.Size = New System.Drawing.Size(1155, 100)
        Me.pnlToolbar.TabIndex = 8
        '
        'grpPositioning
        '
        Me.grpPositioning.BackColor = System.Drawing.Color.SteelBlue
        Me.grpPositioning.Controls.Add(Me.Label6)
        Me.grpPositioning.Controls.Add(Me.Label7)
        Me.grpPositioning.Controls.Add(Me.Label5)
        Me.grpPositioning.Controls.Add(Me.Label4)
        Me.grpPositioning.Controls.Add(Me.txtTop)
        Me.grpPositioning.Controls.Add(Me.txtLeft)
        Me.grpPositioning.Controls.Add(Me.Label1)
        Me.grpPositioning.Controls.Add(Me.Label3)
        Me.grpPositioning.Controls.Add(Me.txtHeigth)
        Me.grpPositioning.Controls.Add(Me.txtWidth)
        Me.grpPositioning.Controls.Add(Me.Label2)
        Me.grpPositioning.Controls.Add(Me.lblWidth)
        Me.grpPositioning.Controls.Add(Me.btnBotomLabel)
        Me.grpPositioning.Controls.Add(Me.btnTopLabel)
        Me.grpPositioning.Controls.Add(Me.btnRightLabel)
        Me.grpPositioning.Controls.Add(Me.btnLeftLabel)
        Me.grpPositioning.Controls.Add(Me.btnAlignHorizontalCenter)
        Me.grpPositioning.Controls.Add(Me.btnAlignRight)
        Me.grpPositioning.Controls.Add(Me.btnAlignLeft)
        Me.grpPositioning.Controls.Add(Me.btnToBottom)
        Me.grpPositioning.Controls.Add(Me.btnToVerticalCenter)
        Me.grpPositioning.Controls.Add(Me.btnToTop)
        Me.grpPositioning.Controls.Add(Me.btnDown)
        Me.grpPositioning.Controls.Add(Me.btnRight)
        Me.grpPositioning.Controls.Add(Me.btnLeft)
        Me.grpPositioning.Controls.Add(Me.btnUp)
        Me.grpPositioning.Controls.Add(Me.ShapeContainer4)
        Me.grpPositioning.Dock = System.Windows.Forms.DockStyle.Left
        Me.grpPositioning.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpPositioning.ForeColor = System.Drawing.Color.White
        Me.grpPositioning.Location = New System.Drawing.Point(609, 0)
        Me.grpPositioning.Name = "grpPositioning"
        Me.grpPositioning.Size = New System.Drawing.Size(384, 100)
        Me.grpPositioning.TabIndex = 4
        Me.grpPositioning.TabStop = False
        Me.grpPositioning.Text = "Positioning"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(345, 43)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(28, 16)
        Me.Label6.TabIndex = 68
        Me.Label6.Text = "mm"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(345, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 16)
        Me.Label7.TabIndex = 67
        Me.Label7.Text = "mm"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(195, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(28, 16)
        Me.Label5.TabIndex = 66
        Me.Label5.Text = "mm"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(195, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(28, 16)
        Me.Label4.TabIndex = 65
        Me.Label4.Text = "mm"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtTop
        '
        Me.txtTop.Location = New System.Drawing.Point(278, 41)
        Me.txtTop.Name = "txtTop"
        Me.txtTop.Size = New System.Drawing.Size(61, 23)
        Me.txtTop.TabIndex = 64
        '
        'txtLeft
        '
        Me.txtLeft.Location = New System.Drawing.Point(278, 16)
        Me.txtLeft.Name = "txtLeft"
        Me.txtLeft.Size = New System.Drawing.Size(61, 23)
        Me.txtLeft.TabIndex = 63
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(234, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 16)
        Me.Label1.TabIndex = 62
        Me.Label1.Text = "Top:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(231, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 16)
        Me.Label3.TabIndex = 61
        Me.Label3.Text = "Left:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtHeigth
        '
        Me.txtHeigth.Location = New System.Drawing.Point(131, 41)
        Me.txtHeigth.Name = "txtHeigth"
        Me.txtHeigth.Size = New System.Drawing.Size(61, 23)
        Me.txtHeigth.TabIndex = 60
        '
        'txtWidth
        '
        Me.txtWidth.Location = New System.Drawing.Point(131, 16)
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.Size = New System.Drawing.Size(61, 23)
        Me.txtWidth.TabIndex = 59
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(84, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 16)
        Me.Label2.TabIndex = 58
        Me.Label2.Text = "Heigth:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWidth
        '
        Me.lblWidth.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWidth.ForeColor = System.Drawing.Color.White
        Me.lblWidth.Location = New System.Drawing.Point(84, 19)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(49, 16)
        Me.lblWidth.TabIndex = 57
        Me.lblWidth.Text = "Width:"
        Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnBotomLabel
        '
        Me.btnBotomLabel.AccessibleDescription = "Move to the closest label on the left"
        Me.btnBotomLabel.BackgroundImage = CType(resources.GetObject("btnBotomLabel.BackgroundImage"), System.Drawing.Image)
        Me.btnBotomLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBotomLabel.FlatAppearance.BorderSize = 0
        Me.btnBotomLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBotomLabel.Location = New System.Drawing.Point(322, 70)
        Me.btnBotomLabel.Name = "btnBotomLabel"
        Me.btnBotomLabel.Size = New System.Drawing.Size(16, 16)
        Me.btnBotomLabel.TabIndex = 56
        Me.btnBotomLabel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBotomLabel.UseVisualStyleBackColor = True
        '
        'btnTopLabel
        '
        Me.btnTopLabel.AccessibleDescription = "Move to the closest label on the left"
        Me.btnTopLabel.BackgroundImage = CType(resources.GetObject("btnTopLabel.BackgroundImage"), System.Drawing.Image)
        Me.btnTopLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTopLabel.FlatAppearance.BorderSize = 0
        Me.btnTopLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTopLabel.Location = New System.Drawing.Point(300, 70)
        Me.btnTopLabel.Name = "btnTopLabel"
        Me.btnTopLabel.Size = New System.Drawing.Size(16, 16)
        Me.btnTopLabel.TabIndex = 55
        Me.btnTopLabel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTopLabel.UseVisualStyleBackColor = True
        '
        'btnRightLabel
        '
        Me.btnRightLabel.AccessibleDescription = "Move to closest label on the right"
        Me.btnRightLabel.BackgroundImage = CType(resources.GetObject("btnRightLabel.BackgroundImage"), System.Drawing.Image)
        Me.btnRightLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnRightLabel.FlatAppearance.BorderSize = 0
        Me.btnRightLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRightLabel.Location = New System.Drawing.Point(344, 70)
        Me.btnRightLabel.Name = "btnRightLabel"
        Me.btnRightLabel.Size = New System.Drawing.Size(16, 16)
        Me.btnRightLabel.TabIndex = 53
        Me.btnRightLabel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRightLabel.UseVisualStyleBackColor = True
        '
        'btnLeftLabel
        '
        Me.btnLeftLabel.AccessibleDescription = "Move to the closest label on the left"
        Me.btnLeftLabel.BackgroundImage = CType(resources.GetObject("btnLeftLabel.BackgroundImage"), System.Drawing.Image)
        Me.btnLeftLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnLeftLabel.FlatAppearance.BorderSize = 0
        Me.btnLeftLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLeftLabel.Location = New System.Drawing.Point(278, 70)
        Me.btnLeftLabel.Name = "btnLeftLabel"
        Me.btnLeftLabel.Size = New System.Drawing.Size(16, 16)
        Me.btnLeftLabel.TabIndex = 54
        Me.btnLeftLabel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnLeftLabel.UseVisualStyleBackColor = True
        '
        'btnAlignHorizontalCenter
        '
        Me.btnAlignHorizontalCenter.BackgroundImage = CType(resources.GetObject("btnAlignHorizontalCenter.BackgroundImage"), System.Drawing.Image)
        Me.btnAlignHorizontalCenter.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnAlignHorizontalCenter.FlatAppearance.BorderSize = 0
        Me.btnAlignHorizontalCenter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAlignHorizontalCenter.Location = New System.Drawing.Point(207, 69)
        Me.btnAlignHorizontalCenter.Name = "btnAlignHorizontalCenter"
        Me.btnAlignHorizontalCenter.Size = New System.Drawing.Size(16, 16)
        Me.btnAlignHorizontalCenter.TabIndex = 46
        Me.btnAlignHorizontalCenter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAlignHorizontalCenter.UseVisualStyleBackColor = True
        '
        'btnAlignRight
        '
        Me.btnAlignRight.BackgroundImage = CType(resources.GetObject("btnAlignRight.BackgroundImage"), System.Drawing.Image)
        Me.btnAlignRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnAlignRight.FlatAppearance.BorderSize = 0
        Me.btnAlignRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAlignRight.Location = New System.Drawing.Point(229, 69)
        Me.btnAlignRight.Name = "btnAlignRight"
        Me.btnAlignRight.Size = New System.Drawing.Size(16, 16)
        Me.btnAlignRight.TabIndex = 45
        Me.btnAlignRight.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAlignRight.UseVisualStyleBackColor = True
        '
        'btnAlignLeft
        '
        Me.btnAlignLeft.BackgroundImage = CType(resources.GetObject("btnAlignLeft.BackgroundImage"), System.Drawing.Image)
        Me.btnAlignLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnAlignLeft.FlatAppearance.BorderSize = 0
        Me.btnAlignLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAlignLeft.Location = New System.Drawing.Point(185, 69)
        Me.btnAlignLeft.Name = "btnAlignLeft"
        Me.btnAlignLeft.Size = New System.Drawing.Size(16, 16)
        Me.btnAlignLeft.TabIndex = 47
        Me.btnAlignLeft.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAlignLeft.UseVisualStyleBackColor = True
        '
        'btnToBottom
        '
        Me.btnToBottom.BackgroundImage = CType(resources.GetObject("btnToBottom.BackgroundImage"), System.Drawing.Image)
        Me.btnToBottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnToBottom.FlatAppearance.BorderSize = 0
        Me.btnToBottom.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToBottom.Location = New System.Drawing.Point(131, 69)
        Me.btnToBottom.Name = "btnToBottom"
        Me.btnToBottom.Size = New System.Drawing.Size(16, 16)
        Me.btnToBottom.TabIndex = 50
        Me.btnToBottom.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnToBottom.UseVisualStyleBackColor = True
        '
        'btnToVerticalCenter
        '
        Me.btnToVerticalCenter.BackgroundImage = CType(resources.GetObject("btnToVerticalCenter.BackgroundImage"), System.Drawing.Image)
        Me.btnToVerticalCenter.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnToVerticalCenter.FlatAppearance.BorderSize = 0
        Me.btnToVerticalCenter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToVerticalCenter.Location = New System.Drawing.Point(109, 69)
        Me.btnToVerticalCenter.Name = "btnToVerticalCenter"
        Me.btnToVerticalCenter.Size = New System.Drawing.Size(16, 16)
        Me.btnToVerticalCenter.TabIndex = 51
        Me.btnToVerticalCenter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnToVerticalCenter.UseVisualStyleBackColor = True
        '
        'btnToTop
        '
        Me.btnToTop.BackgroundImage = CType(resources.GetObject("btnToTop.BackgroundImage"), System.Drawing.Image)
        Me.btnToTop.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnToTop.FlatAppearance.BorderSize = 0
        Me.btnToTop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToTop.Location = New System.Drawing.Point(87, 69)
        Me.btnToTop.Name = "btnToTop"
        Me.btnToTop.Size = New System.Drawing.Size(16, 16)
        Me.btnToTop.TabIndex = 52
        Me.btnToTop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnToTop.UseVisualStyleBackColor = True
        '
        'btnDown
        '
        Me.btnDown.BackgroundImage = CType(resources.GetObject("btnDown.BackgroundImage"), System.Drawing.Image)
        Me.btnDown.FlatAppearance.BorderSize = 0
        Me.btnDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDown.Location = New System.Drawing.Point(30, 65)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(16, 16)
        Me.btnDown.TabIndex = 33
        Me.btnDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDown.UseVisualStyleBackColor = True
        '
        'btnRight
        '
        Me.btnRight.BackgroundImage = CType(resources.GetObject("btnRight.BackgroundImage"), System.Drawing.Image)
        Me.btnRight.FlatAppearance.BorderSize = 0
        Me.btnRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRight.Location = New System.Drawing.Point(49, 46)
        Me.btnRight.Name = "btnRight"
        Me.btnRight.Size = New System.Drawing.Size(16, 16)
        Me.btnRight.TabIndex = 33
        Me.btnRight.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRight.UseVisualStyleBackColor = True
        '
        'btnLeft
        '
        Me.btnLeft.BackgroundImage = CType(resources.GetObject("btnLeft.BackgroundImage"), System.Drawing.Image)
        Me.btnLeft.FlatAppearance.BorderSize = 0
        Me.btnLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLeft.Location = New System.Drawing.Point(10, 46)
        Me.btnLeft.Name = "btnLeft"
        Me.btnLeft.Size = New System.Drawing.Size(16, 16)
        Me.btnLeft.TabIndex = 32
        Me.btnLeft.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnLeft.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        Me.btnUp.BackgroundImage = CType(resources.GetObject("btnUp.BackgroundImage"), System.Drawing.Image)
        Me.btnUp.FlatAppearance.BorderSize = 0
        Me.btnUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUp.Location = New System.Drawing.Point(30, 26)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(16, 16)
        Me.btnUp.TabIndex = 4
        Me.btnUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'ShapeContainer4
        '
        Me.ShapeContainer4.Location = New System.Drawing.Point(3, 19)
        Me.ShapeContainer4.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer4.Name = "ShapeContainer4"
        Me.ShapeContainer4.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.OvalShape1})
        Me.ShapeContainer4.Size = New System.Drawing.Size(378, 78)
        Me.ShapeContainer4.TabIndex = 29
        Me.ShapeContainer4.TabStop = False
        '
        'OvalShape1
        '
        Me.OvalShape1.BorderColor = System.Drawing.Color.Black
        Me.OvalShape1.FillColor = System.Drawing.Color.Black
        Me.OvalShape1.FillGradientColor = System.Drawing.Color.Black
        Me.OvalShape1.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.OvalShape1.Location = New System.Drawing.Point(30, 30)
        Me.OvalShape1.Name = "OvalShape1"
        Me.OvalShape1.Size = New System.Drawing.Size(9, 8)
        '
        'grpAddElements
        '
        Me.grpAddElements.BackColor = System.Drawing.Color.SteelBlue
        Me.grpAddElements.Controls.Add(Me.btnAddImage)
        Me.grpAddElements.Controls.Add(Me.btnAddLogo)
        Me.grpAddElements.Controls.Add(Me.btnDrawLine)
        Me.grpAddElements.Controls.Add(Me.btnAddBarcode)
        Me.grpAddElements.Controls.Add(Me.btnText)
        Me.grpAddElements.Controls.Add(Me.btnDelete)
        Me.grpAddElements.Dock = System.Windows.Forms.DockStyle.Left
        Me.grpAddElements.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAddElements.ForeColor = System.Drawing.Color.White
        Me.grpAddElements.Location = New System.Drawing.Point(438, 0)
        Me.grpAddElements.Name = "grpAddElements"
        Me.grpAddElements.Size = New System.Drawing.Size(171, 100)
        Me.grpAddElements.TabIndex = 3
        Me.grpAddElements.TabStop = False
        Me.grpAddElements.Text = "Add Elements"
        '
        'btnAddImage
        '
        Me.btnAddImage.BackgroundImage = CType(resources.GetObject("btnAddImage.BackgroundImage"), System.Drawing.Image)
        Me.btnAddImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnAddImage.FlatAppearance.BorderSize = 0
        Me.btnAddImage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddImage.Location = New System.Drawing.Point(9, 21)
        Me.btnAddImage.Name = "btnAddImage"
        Me.btnAddImage.Size = New System.Drawing.Size(16, 16)
        Me.btnAddImage.TabIndex = 41
        Me.btnAddImage.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAddImage.UseVisualStyleBackColor = True
        '
        'btnAddLogo
        '
        Me.btnAddLogo.BackgroundImage = CType(resources.GetObject("btnAddLogo.BackgroundImage"), System.Drawing.Image)
        Me.btnAddLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnAddLogo.FlatAppearance.BorderSize = 0
        Me.btnAddLogo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddLogo.Location = New System.Drawing.Point(31, 21)
        Me.btnAddLogo.Name = "btnAddLogo"
        Me.btnAddLogo.Size = New System.Drawing.Size(16, 16)
        Me.btnAddLogo.TabIndex = 40
        Me.btnAddLogo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAddLogo.UseVisualStyleBackColor = True
        '
        'btnDrawLine
        '
        Me.btnDrawLine.BackgroundImage = CType(resources.GetObject("btnDrawLine.BackgroundImage"), System.Drawing.Image)
        Me.btnDrawLine.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnDrawLine.FlatAppearance.BorderSize = 0
        Me.btnDrawLine.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDrawLine.Location = New System.Drawing.Point(75, 21)
        Me.btnDrawLine.Name = "btnDrawLine"
        Me.btnDrawLine.Size = New System.Drawing.Size(16, 16)
        Me.btnDrawLine.TabIndex = 39
        Me.btnDrawLine.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDrawLine.UseVisualStyleBackColor = True
        '
        'btnAddBarcode
        '
        Me.btnAddBarcode.BackgroundImage = CType(resources.GetObject("btnAddBarcode.BackgroundImage"), System.Drawing.Image)
        Me.btnAddBarcode.FlatAppearance.BorderSize = 0
        Me.btnAddBarcode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddBarcode.Location = New System.Drawing.Point(97, 21)
        Me.btnAddBarcode.Name = "btnAddBarcode"
        Me.btnAddBarcode.Size = New System.Drawing.Size(16, 16)
        Me.btnAddBarcode.TabIndex = 38
        Me.btnAddBarcode.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAddBarcode.UseVisualStyleBackColor = True
        '
        'btnText
        '
        Me.btnText.BackgroundImage = CType(resources.GetObject("btnText.BackgroundImage"), System.Drawing.Image)
        Me.btnText.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnText.FlatAppearance.BorderSize = 0
        Me.btnText.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnText.Location = New System.Drawing.Point(53, 21)
        Me.btnText.Name = "btnText"
        Me.btnText.Size = New System.Drawing.Size(16, 16)
        Me.btnText.TabIndex = 37
        Me.btnText.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnText.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnDelete.FlatAppearance.BorderSize = 0
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete.Image = My.Resources.Resources.delete
        Me.btnDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelete.Location = New System.Drawing.Point(9, 69)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(71, 24)
        Me.btnDelete.TabIndex = 33
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'grpEditing
        '
        Me.grpEditing.BackColor = System.Drawing.Color.SteelBlue
        Me.grpEditing.Controls.Add(Me.btnTextCenter)
        Me.grpEditing.Controls.Add(Me.btnTextAlignRight)
        Me.grpEditing.Controls.Add(Me.btnTextAlignLeft)
        Me.grpEditing.Controls.Add(Me.btnForeColor)
        Me.grpEditing.Controls.Add(Me.btnBold)
        Me.grpEditing.Controls.Add(Me.btnItalic)
        Me.grpEditing.Controls.Add(Me.btnUnderline)
        Me.grpEditing.Controls.Add(Me.btnStrikeOut)
        Me.grpEditing.Controls.Add(Me.btnBackColor)
        Me.grpEditing.Controls.Add(Me.cboFontSize)
        Me.grpEditing.Controls.Add(Me.lblFontSize)
        Me.grpEditing.Controls.Add(Me.cboFontFamily)
        Me.grpEditing.Controls.Add(Me.lblFontFamily)
        Me.grpEditing.Controls.Add(Me.ShapeContainer2)
        Me.grpEditing.Dock = System.Windows.Forms.DockStyle.Left
        Me.grpEditing.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpEditing.ForeColor = System.Drawing.Color.White
        Me.grpEditing.Location = New System.Drawing.Point(238, 0)
        Me.grpEditing.Name = "grpEditing"
        Me.grpEditing.Size = New System.Drawing.Size(200, 100)
        Me.grpEditing.TabIndex = 2
        Me.grpEditing.TabStop = False
        Me.grpEditing.Text = "Editing"
        '
        'btnTextCenter
        '
        Me.btnTextCenter.BackgroundImage = CType(resources.GetObject("btnTextCenter.BackgroundImage"), System.Drawing.Image)
        Me.btnTextCenter.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTextCenter.FlatAppearance.BorderSize = 0
        Me.btnTextCenter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTextCenter.Location = New System.Drawing.Point(127, 76)
        Me.btnTextCenter.Name = "btnTextCenter"
        Me.btnTextCenter.Size = New System.Drawing.Size(16, 16)
        Me.btnTextCenter.TabIndex = 49
        Me.btnTextCenter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTextCenter.UseVisualStyleBackColor = True
        Me.btnTextCenter.Visible = False
        '
        'btnTextAlignRight
        '
        Me.btnTextAlignRight.BackgroundImage = CType(resources.GetObject("btnTextAlignRight.BackgroundImage"), System.Drawing.Image)
        Me.btnTextAlignRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTextAlignRight.FlatAppearance.BorderSize = 0
        Me.btnTextAlignRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTextAlignRight.Location = New System.Drawing.Point(149, 76)
        Me.btnTextAlignRight.Name = "btnTextAlignRight"
        Me.btnTextAlignRight.Size = New System.Drawing.Size(16, 16)
        Me.btnTextAlignRight.TabIndex = 48
        Me.btnTextAlignRight.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTextAlignRight.UseVisualStyleBackColor = True
        Me.btnTextAlignRight.Visible = False
        '
        'btnTextAlignLeft
        '
        Me.btnTextAlignLeft.BackgroundImage = CType(resources.GetObject("btnTextAlignLeft.BackgroundImage"), System.Drawing.Image)
        Me.btnTextAlignLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTextAlignLeft.FlatAppearance.BorderSize = 0
        Me.btnTextAlignLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTextAlignLeft.Location = New System.Drawing.Point(105, 76)
        Me.btnTextAlignLeft.Name = "btnTextAlignLeft"
        Me.btnTextAlignLeft.Size = New System.Drawing.Size(16, 16)
        Me.btnTextAlignLeft.TabIndex = 50
        Me.btnTextAlignLeft.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTextAlignLeft.UseVisualStyleBackColor = True
        Me.btnTextAlignLeft.Visible = False
        '
        'btnForeColor
        '
        Me.btnForeColor.AccessibleDescription = "Change ForeColor"
        Me.btnForeColor.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnForeColor.BackColor = System.Drawing.Color.SteelBlue
        Me.btnForeColor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnForeColor.FlatAppearance.BorderSize = 0
        Me.btnForeColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnForeColor.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnForeColor.Image = CType(resources.GetObject("btnForeColor.Image"), System.Drawing.Image)
        Me.btnForeColor.Location = New System.Drawing.Point(138, 47)
        Me.btnForeColor.Name = "btnForeColor"
        Me.btnForeColor.Size = New System.Drawing.Size(16, 16)
        Me.btnForeColor.TabIndex = 43
        Me.btnForeColor.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnForeColor.UseVisualStyleBackColor = False
        '
        'btnBold
        '
        Me.btnBold.BackgroundImage = CType(resources.GetObject("btnBold.BackgroundImage"), System.Drawing.Image)
        Me.btnBold.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBold.FlatAppearance.BorderSize = 0
        Me.btnBold.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBold.Location = New System.Drawing.Point(9, 76)
        Me.btnBold.Name = "btnBold"
        Me.btnBold.Size = New System.Drawing.Size(16, 16)
        Me.btnBold.TabIndex = 42
        Me.btnBold.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBold.UseVisualStyleBackColor = True
        '
        'btnItalic
        '
        Me.btnItalic.BackgroundImage = CType(resources.GetObject("btnItalic.BackgroundImage"), System.Drawing.Image)
        Me.btnItalic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnItalic.FlatAppearance.BorderSize = 0
        Me.btnItalic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnItalic.Location = New System.Drawing.Point(31, 76)
        Me.btnItalic.Name = "btnItalic"
        Me.btnItalic.Size = New System.Drawing.Size(16, 16)
        Me.btnItalic.TabIndex = 41
        Me.btnItalic.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnItalic.UseVisualStyleBackColor = True
        '
        'btnUnderline
        '
        Me.btnUnderline.BackgroundImage = CType(resources.GetObject("btnUnderline.BackgroundImage"), System.Drawing.Image)
        Me.btnUnderline.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnUnderline.FlatAppearance.BorderSize = 0
        Me.btnUnderline.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUnderline.Location = New System.Drawing.Point(53, 76)
        Me.btnUnderline.Name = "btnUnderline"
        Me.btnUnderline.Size = New System.Drawing.Size(16, 16)
        Me.btnUnderline.TabIndex = 40
        Me.btnUnderline.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUnderline.UseVisualStyleBackColor = True
        '
        'btnStrikeOut
        '
        Me.btnStrikeOut.BackgroundImage = CType(resources.GetObject("btnStrikeOut.BackgroundImage"), System.Drawing.Image)
        Me.btnStrikeOut.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnStrikeOut.FlatAppearance.BorderSize = 0
        Me.btnStrikeOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStrikeOut.Location = New System.Drawing.Point(75, 76)
        Me.btnStrikeOut.Name = "btnStrikeOut"
        Me.btnStrikeOut.Size = New System.Drawing.Size(16, 16)
        Me.btnStrikeOut.TabIndex = 39
        Me.btnStrikeOut.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnStrikeOut.UseVisualStyleBackColor = True
        '
        'btnBackColor
        '
        Me.btnBackColor.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnBackColor.BackgroundImage = CType(resources.GetObject("btnBackColor.BackgroundImage"), System.Drawing.Image)
        Me.btnBackColor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBackColor.FlatAppearance.BorderSize = 0
        Me.btnBackColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBackColor.Location = New System.Drawing.Point(177, 76)
        Me.btnBackColor.Name = "btnBackColor"
        Me.btnBackColor.Size = New System.Drawing.Size(16, 16)
        Me.btnBackColor.TabIndex = 38
        Me.btnBackColor.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBackColor.UseVisualStyleBackColor = True
        '
        'cboFontSize
        '
        Me.cboFontSize.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cboFontSize.BackColor = System.Drawing.Color.SteelBlue
        Me.cboFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFontSize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboFontSize.ForeColor = System.Drawing.Color.White
        Me.cboFontSize.FormattingEnabled = True
        Me.cboFontSize.Location = New System.Drawing.Point(71, 44)
        Me.cboFontSize.Name = "cboFontSize"
        Me.cboFontSize.Size = New System.Drawing.Size(61, 23)
        Me.cboFontSize.TabIndex = 8
        '
        'lblFontSize
        '
        Me.lblFontSize.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFontSize.ForeColor = System.Drawing.Color.White
        Me.lblFontSize.Location = New System.Drawing.Point(6, 46)
        Me.lblFontSize.Name = "lblFontSize"
        Me.lblFontSize.Size = New System.Drawing.Size(59, 16)
        Me.lblFontSize.TabIndex = 7
        Me.lblFontSize.Text = "Font Size:"
        Me.lblFontSize.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboFontFamily
        '
        Me.cboFontFamily.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cboFontFamily.BackColor = System.Drawing.Color.SteelBlue
        Me.cboFontFamily.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFontFamily.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboFontFamily.ForeColor = System.Drawing.Color.White
        Me.cboFontFamily.FormattingEnabled = True
        Me.cboFontFamily.Location = New System.Drawing.Point(47, 14)
        Me.cboFontFamily.Name = "cboFontFamily"
        Me.cboFontFamily.Size = New System.Drawing.Size(147, 23)
        Me.cboFontFamily.TabIndex = 6
        '
        'lblFontFamily
        '
        Me.lblFontFamily.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblFontFamily.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFontFamily.ForeColor = System.Drawing.Color.White
        Me.lblFontFamily.Location = New System.Drawing.Point(6, 16)
        Me.lblFontFamily.Name = "lblFontFamily"
        Me.lblFontFamily.Size = New System.Drawing.Size(35, 16)
        Me.lblFontFamily.TabIndex = 5
        Me.lblFontFamily.Text = "Font:"
        Me.lblFontFamily.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(3, 19)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.lsHorEditing2, Me.lsHorEditing1})
        Me.ShapeContainer2.Size = New System.Drawing.Size(194, 78)
        Me.ShapeContainer2.TabIndex = 25
        Me.ShapeContainer2.TabStop = False
        '
        'lsHorEditing2
        '
        Me.lsHorEditing2.BorderColor = System.Drawing.Color.White
        Me.lsHorEditing2.Name = "lsHorEditing2"
        Me.lsHorEditing2.X1 = -3
        Me.lsHorEditing2.X2 = 193
        Me.lsHorEditing2.Y1 = 52
        Me.lsHorEditing2.Y2 = 52
        '
        'lsHorEditing1
        '
        Me.lsHorEditing1.BorderColor = System.Drawing.Color.White
        Me.lsHorEditing1.Name = "lsHorEditing1"
        Me.lsHorEditing1.X1 = -1
        Me.lsHorEditing1.X2 = 195
        Me.lsHorEditing1.Y1 = 21
        Me.lsHorEditing1.Y2 = 21
        '
        'grpGeneral
        '
        Me.grpGeneral.BackColor = System.Drawing.Color.SteelBlue
        Me.grpGeneral.Controls.Add(Me.btnUndo)
        Me.grpGeneral.Controls.Add(Me.btnPrint)
        Me.grpGeneral.Controls.Add(Me.btnNew)
        Me.grpGeneral.Controls.Add(Me.lblDatabase)
        Me.grpGeneral.Controls.Add(Me.btnShowGrid)
        Me.grpGeneral.Controls.Add(Me.btnUngroup)
        Me.grpGeneral.Controls.Add(Me.btnAdvancedLink)
        Me.grpGeneral.Controls.Add(Me.btnSave)
        Me.grpGeneral.Controls.Add(Me.btnLoad)
        Me.grpGeneral.Controls.Add(Me.btnImport)
        Me.grpGeneral.Controls.Add(Me.btnSelectAll)
        Me.grpGeneral.Controls.Add(Me.btnGroup)
        Me.grpGeneral.Controls.Add(Me.btnToFront)
        Me.grpGeneral.Controls.Add(Me.btnToBack)
        Me.grpGeneral.Controls.Add(Me.btnHorizontalFoldLines)
        Me.grpGeneral.Controls.Add(Me.btnVerticalFolding)
        Me.grpGeneral.Controls.Add(Me.btnTurnLeft)
        Me.grpGeneral.Controls.Add(Me.btnTurnRight)
        Me.grpGeneral.Controls.Add(Me.lblTurnImage)
        Me.grpGeneral.Controls.Add(Me.ShapeContainer1)
        Me.grpGeneral.Dock = System.Windows.Forms.DockStyle.Left
        Me.grpGeneral.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpGeneral.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpGeneral.ForeColor = System.Drawing.Color.White
        Me.grpGeneral.Location = New System.Drawing.Point(0, 0)
        Me.grpGeneral.Name = "grpGeneral"
        Me.grpGeneral.Padding = New System.Windows.Forms.Padding(0)
        Me.grpGeneral.Size = New System.Drawing.Size(238, 100)
        Me.grpGeneral.TabIndex = 1
        Me.grpGeneral.TabStop = False
        Me.grpGeneral.Text = "General"
        '
        'btnUndo
        '
        Me.btnUndo.AccessibleDescription = "Undo Action"
        Me.btnUndo.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnUndo.BackgroundImage = My.Resources.Resources.undo1
        Me.btnUndo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnUndo.FlatAppearance.BorderSize = 0
        Me.btnUndo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUndo.Location = New System.Drawing.Point(216, 43)
        Me.btnUndo.Margin = New System.Windows.Forms.Padding(0)
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Size = New System.Drawing.Size(16, 16)
        Me.btnUndo.TabIndex = 63
        Me.btnUndo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUndo.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.BackgroundImage = My.Resources.Resources.print
        Me.btnPrint.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnPrint.FlatAppearance.BorderSize = 0
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrint.Location = New System.Drawing.Point(72, 17)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(16, 16)
        Me.btnPrint.TabIndex = 62
        Me.btnPrint.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.AccessibleDescription = "Create a new label"
        Me.btnNew.BackgroundImage = My.Resources.Resources.new_file
        Me.btnNew.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnNew.FlatAppearance.BorderSize = 0
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNew.Location = New System.Drawing.Point(6, 17)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(16, 16)
        Me.btnNew.TabIndex = 61
        Me.btnNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(104, 18)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(62, 15)
        Me.lblDatabase.TabIndex = 60
        Me.lblDatabase.Text = "Database:"
        '
        'btnShowGrid
        '
        Me.btnShowGrid.BackgroundImage = My.Resources.Resources.datagrid
        Me.btnShowGrid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnShowGrid.FlatAppearance.BorderSize = 0
        Me.btnShowGrid.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShowGrid.Location = New System.Drawing.Point(216, 17)
        Me.btnShowGrid.Name = "btnShowGrid"
        Me.btnShowGrid.Size = New System.Drawing.Size(16, 16)
        Me.btnShowGrid.TabIndex = 1
        Me.btnShowGrid.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnShowGrid.UseVisualStyleBackColor = True
        '
        'btnUngroup
        '
        Me.btnUngroup.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnUngroup.FlatAppearance.BorderSize = 0
        Me.btnUngroup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUngroup.Location = New System.Drawing.Point(174, 69)
        Me.btnUngroup.Margin = New System.Windows.Forms.Padding(0)
        Me.btnUngroup.Name = "btnUngroup"
        Me.btnUngroup.Size = New System.Drawing.Size(62, 22)
        Me.btnUngroup.TabIndex = 59
        Me.btnUngroup.Text = "Ungroup"
        Me.btnUngroup.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.btnUngroup.UseVisualStyleBackColor = True
        '
        'btnAdvancedLink
        '
        Me.btnAdvancedLink.BackgroundImage = CType(resources.GetObject("btnAdvancedLink.BackgroundImage"), System.Drawing.Image)
        Me.btnAdvancedLink.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnAdvancedLink.FlatAppearance.BorderSize = 0
        Me.btnAdvancedLink.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAdvancedLink.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdvancedLink.Location = New System.Drawing.Point(194, 17)
        Me.btnAdvancedLink.Name = "btnAdvancedLink"
        Me.btnAdvancedLink.Size = New System.Drawing.Size(16, 16)
        Me.btnAdvancedLink.TabIndex = 0
        Me.btnAdvancedLink.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAdvancedLink.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAdvancedLink.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.BackgroundImage = CType(resources.GetObject("btnSave.BackgroundImage"), System.Drawing.Image)
        Me.btnSave.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSave.FlatAppearance.BorderSize = 0
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Location = New System.Drawing.Point(50, 17)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(16, 16)
        Me.btnSave.TabIndex = 58
        Me.btnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnLoad
        '
        Me.btnLoad.BackgroundImage = CType(resources.GetObject("btnLoad.BackgroundImage"), System.Drawing.Image)
        Me.btnLoad.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnLoad.FlatAppearance.BorderSize = 0
        Me.btnLoad.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoad.Location = New System.Drawing.Point(28, 17)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(16, 16)
        Me.btnLoad.TabIndex = 57
        Me.btnLoad.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.btnImport.BackgroundImage = CType(resources.GetObject("btnImport.BackgroundImage"), System.Drawing.Image)
        Me.btnImport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnImport.FlatAppearance.BorderSize = 0
        Me.btnImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnImport.Location = New System.Drawing.Point(172, 17)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(16, 16)
        Me.btnImport.TabIndex = 56
        Me.btnImport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnSelectAll
        '
        Me.btnSelectAll.FlatAppearance.BorderSize = 0
        Me.btnSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectAll.Location = New System.Drawing.Point(58, 69)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(65, 22)
        Me.btnSelectAll.TabIndex = 55
        Me.btnSelectAll.Text = "Select All"
        Me.btnSelectAll.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'btnGroup
        '
        Me.btnGroup.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnGroup.FlatAppearance.BorderSize = 0
        Me.btnGroup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGroup.Location = New System.Drawing.Point(125, 69)
        Me.btnGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.btnGroup.Name = "btnGroup"
        Me.btnGroup.Size = New System.Drawing.Size(49, 22)
        Me.btnGroup.TabIndex = 43
        Me.btnGroup.Text = "Group"
        Me.btnGroup.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.btnGroup.UseVisualStyleBackColor = True
        '
        'btnToFront
        '
        Me.btnToFront.BackgroundImage = CType(resources.GetObject("btnToFront.BackgroundImage"), System.Drawing.Image)
        Me.btnToFront.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnToFront.FlatAppearance.BorderSize = 0
        Me.btnToFront.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToFront.Location = New System.Drawing.Point(6, 43)
        Me.btnToFront.Name = "btnToFront"
        Me.btnToFront.Size = New System.Drawing.Size(16, 16)
        Me.btnToFront.TabIndex = 54
        Me.btnToFront.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnToFront.UseVisualStyleBackColor = True
        '
        'btnToBack
        '
        Me.btnToBack.BackgroundImage = CType(resources.GetObject("btnToBack.BackgroundImage"), System.Drawing.Image)
        Me.btnToBack.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnToBack.FlatAppearance.BorderSize = 0
        Me.btnToBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToBack.Location = New System.Drawing.Point(28, 43)
        Me.btnToBack.Name = "btnToBack"
        Me.btnToBack.Size = New System.Drawing.Size(16, 16)
        Me.btnToBack.TabIndex = 53
        Me.btnToBack.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnToBack.UseVisualStyleBackColor = True
        '
        'btnHorizontalFoldLines
        '
        Me.btnHorizontalFoldLines.BackgroundImage = CType(resources.GetObject("btnHorizontalFoldLines.BackgroundImage"), System.Drawing.Image)
        Me.btnHorizontalFoldLines.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnHorizontalFoldLines.FlatAppearance.BorderSize = 0
        Me.btnHorizontalFoldLines.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHorizontalFoldLines.Location = New System.Drawing.Point(6, 72)
        Me.btnHorizontalFoldLines.Name = "btnHorizontalFoldLines"
        Me.btnHorizontalFoldLines.Size = New System.Drawing.Size(16, 16)
        Me.btnHorizontalFoldLines.TabIndex = 49
        Me.btnHorizontalFoldLines.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnHorizontalFoldLines.UseVisualStyleBackColor = True
        '
        'btnVerticalFolding
        '
        Me.btnVerticalFolding.BackgroundImage = CType(resources.GetObject("btnVerticalFolding.BackgroundImage"), System.Drawing.Image)
        Me.btnVerticalFolding.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVerticalFolding.FlatAppearance.BorderSize = 0
        Me.btnVerticalFolding.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVerticalFolding.Location = New System.Drawing.Point(28, 72)
        Me.btnVerticalFolding.Name = "btnVerticalFolding"
        Me.btnVerticalFolding.Size = New System.Drawing.Size(16, 16)
        Me.btnVerticalFolding.TabIndex = 48
        Me.btnVerticalFolding.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnVerticalFolding.UseVisualStyleBackColor = True
        '
        'btnTurnLeft
        '
        Me.btnTurnLeft.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnTurnLeft.BackgroundImage = CType(resources.GetObject("btnTurnLeft.BackgroundImage"), System.Drawing.Image)
        Me.btnTurnLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTurnLeft.FlatAppearance.BorderSize = 0
        Me.btnTurnLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTurnLeft.Location = New System.Drawing.Point(130, 43)
        Me.btnTurnLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.btnTurnLeft.Name = "btnTurnLeft"
        Me.btnTurnLeft.Size = New System.Drawing.Size(16, 16)
        Me.btnTurnLeft.TabIndex = 44
        Me.btnTurnLeft.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTurnLeft.UseVisualStyleBackColor = True
        '
        'btnTurnRight
        '
        Me.btnTurnRight.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnTurnRight.BackgroundImage = CType(resources.GetObject("btnTurnRight.BackgroundImage"), System.Drawing.Image)
        Me.btnTurnRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTurnRight.FlatAppearance.BorderSize = 0
        Me.btnTurnRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTurnRight.Location = New System.Drawing.Point(152, 43)
        Me.btnTurnRight.Margin = New System.Windows.Forms.Padding(0)
        Me.btnTurnRight.Name = "btnTurnRight"
        Me.btnTurnRight.Size = New System.Drawing.Size(16, 16)
        Me.btnTurnRight.TabIndex = 43
        Me.btnTurnRight.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTurnRight.UseVisualStyleBackColor = True
        '
        'lblTurnImage
        '
        Me.lblTurnImage.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTurnImage.ForeColor = System.Drawing.Color.White
        Me.lblTurnImage.Location = New System.Drawing.Point(55, 43)
        Me.lblTurnImage.Name = "lblTurnImage"
        Me.lblTurnImage.Size = New System.Drawing.Size(70, 16)
        Me.lblTurnImage.TabIndex = 17
        Me.lblTurnImage.Text = "Turn image:"
        Me.lblTurnImage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 16)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LineShape7, Me.LineShape5, Me.lsHorGeneral2, Me.lsHorGeneral1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(238, 84)
        Me.ShapeContainer1.TabIndex = 6
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.BorderColor = System.Drawing.Color.White
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 95
        Me.LineShape1.X2 = 95
        Me.LineShape1.Y1 = -4
        Me.LineShape1.Y2 = 17
        '
        'LineShape7
        '
        Me.LineShape7.BorderColor = System.Drawing.Color.White
        Me.LineShape7.Name = "LineShape7"
        Me.LineShape7.X1 = 51
        Me.LineShape7.X2 = 51
        Me.LineShape7.Y1 = 51
        Me.LineShape7.Y2 = 72
        '
        'LineShape5
        '
        Me.LineShape5.BorderColor = System.Drawing.Color.White
        Me.LineShape5.Name = "LineShape5"
        Me.LineShape5.X1 = 51
        Me.LineShape5.X2 = 51
        Me.LineShape5.Y1 = 23
        Me.LineShape5.Y2 = 44
        '
        'lsHorGeneral2
        '
        Me.lsHorGeneral2.BorderColor = System.Drawing.Color.White
        Me.lsHorGeneral2.Name = "lsHorGeneral2"
        Me.lsHorGeneral2.X1 = 2
        Me.lsHorGeneral2.X2 = 235
        Me.lsHorGeneral2.Y1 = 47
        Me.lsHorGeneral2.Y2 = 47
        '
        'lsHorGeneral1
        '
        Me.lsHorGeneral1.BorderColor = System.Drawing.Color.White
        Me.lsHorGeneral1.Name = "lsHorGeneral1"
        Me.lsHorGeneral1.X1 = 2
        Me.lsHorGeneral1.X2 = 237
        Me.lsHorGeneral1.Y1 = 20
        Me.lsHorGeneral1.Y2 = 20
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblLabelName)
        Me.Panel1.Controls.Add(Me.pnlWorkPanel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 127)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1155, 475)
        Me.Panel1.TabIndex = 9
        '
        'pnlBar
        '
        Me.pnlBar.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.pnlBar.Controls.Add(Me.lblTitle)
        Me.pnlBar.Controls.Add(Me.btnExit)
        Me.pnlBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBar.ForeColor = System.Drawing.Color.White
        Me.pnlBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlBar.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlBar.Name = "pnlBar"
        Me.pnlBar.Size = New System.Drawing.Size(1155, 27)
        Me.pnlBar.TabIndex = 19
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1116, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Label Editor"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.Firebrick
        Me.btnExit.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnExit.FlatAppearance.BorderSize = 0
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.ForeColor = System.Drawing.Color.White
        Me.btnExit.Image = My.Resources.Resources.close_icon_white
        Me.btnExit.Location = New System.Drawing.Point(1116, 0)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(39, 27)
        Me.btnExit.TabIndex = 0
        Me.btnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'MoveTmr
        '
        Me.MoveTmr.Interval = 1
        '
        'RszTmr
        '
        Me.RszTmr.Interval = 1
        '
        'pnlResize
        '
        Me.pnlResize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlResize.BackColor = System.Drawing.Color.SteelBlue
        Me.pnlResize.BackgroundImage = My.Resources.Resources.resize
        Me.pnlResize.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlResize.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.pnlResize.Location = New System.Drawing.Point(1140, 611)
        Me.pnlResize.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlResize.Name = "pnlResize"
        Me.pnlResize.Size = New System.Drawing.Size(15, 14)
        Me.pnlResize.TabIndex = 21
        '
        'frmLabelEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(1155, 625)
        Me.Controls.Add(Me.pnlResize)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlToolbar)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.ssStatus)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(875, 400)
        Me.Name = "frmLabelEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "Editor"
        Me.Text = "Label Editor"
        Me.pnlWorkPanel.ResumeLayout(False)
        CType(Me.pnlLabel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLabel.ResumeLayout(False)
        CType(Me.dtsData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ssStatus.ResumeLayout(False)
        Me.ssStatus.PerformLayout()
        Me.pnlToolbar.ResumeLayout(False)
        Me.grpPositioning.ResumeLayout(False)
        Me.grpPositioning.PerformLayout()
        Me.grpAddElements.ResumeLayout(False)
        Me.grpEditing.ResumeLayout(False)
        Me.grpGeneral.ResumeLayout(False)
        Me.grpGeneral.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlBar.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
