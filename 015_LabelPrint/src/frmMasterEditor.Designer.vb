<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMasterEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlPage = New System.Windows.Forms.Panel()
        Me.gbLabelType = New System.Windows.Forms.GroupBox()
        Me.rbCustom = New System.Windows.Forms.RadioButton()
        Me.rbExisting = New System.Windows.Forms.RadioButton()
        Me.gbExisting = New System.Windows.Forms.GroupBox()
        Me.lblLabel = New System.Windows.Forms.Label()
        Me.lblLabelCategory = New System.Windows.Forms.Label()
        Me.cboLabel = New System.Windows.Forms.ComboBox()
        Me.cboCategory = New System.Windows.Forms.ComboBox()
        Me.gbCustom = New System.Windows.Forms.GroupBox()
        Me.txtLabelHeigth = New System.Windows.Forms.TextBox()
        Me.txtLabelWidth = New System.Windows.Forms.TextBox()
        Me.lblLabelHeigth = New System.Windows.Forms.Label()
        Me.lblLabelWidth = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.grpLabelProperties = New System.Windows.Forms.GroupBox()
        Me.txtVerticalmargin = New System.Windows.Forms.TextBox()
        Me.txtHorizontalMargin = New System.Windows.Forms.TextBox()
        Me.lblVerticalMargin = New System.Windows.Forms.Label()
        Me.lblHorizontalMargin = New System.Windows.Forms.Label()
        Me.rdbSideways = New System.Windows.Forms.RadioButton()
        Me.rdbNormal = New System.Windows.Forms.RadioButton()
        Me.cboTotalLabels = New System.Windows.Forms.ComboBox()
        Me.lblTotalLabels = New System.Windows.Forms.Label()
        Me.grpPageProperties = New System.Windows.Forms.GroupBox()
        Me.gbMargins = New System.Windows.Forms.GroupBox()
        Me.txtBottomMargin = New System.Windows.Forms.TextBox()
        Me.lblBottomMargin = New System.Windows.Forms.Label()
        Me.txtTopMargin = New System.Windows.Forms.TextBox()
        Me.lblTopMargin = New System.Windows.Forms.Label()
        Me.txtRightMargin = New System.Windows.Forms.TextBox()
        Me.lblRightMargin = New System.Windows.Forms.Label()
        Me.txtLeftMargin = New System.Windows.Forms.TextBox()
        Me.lblLeftMargin = New System.Windows.Forms.Label()
        Me.lblOrientation = New System.Windows.Forms.Label()
        Me.rdbLandscape = New System.Windows.Forms.RadioButton()
        Me.rdbPortrait = New System.Windows.Forms.RadioButton()
        Me.lblMeasure2 = New System.Windows.Forms.Label()
        Me.lblMeasure1 = New System.Windows.Forms.Label()
        Me.lblPageHeight = New System.Windows.Forms.Label()
        Me.lblPageWidth = New System.Windows.Forms.Label()
        Me.txtPageHeight = New System.Windows.Forms.TextBox()
        Me.txtPageWidth = New System.Windows.Forms.TextBox()
        Me.cboPages = New System.Windows.Forms.ComboBox()
        Me.lblPage = New System.Windows.Forms.Label()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbLabelType.SuspendLayout()
        Me.gbExisting.SuspendLayout()
        Me.gbCustom.SuspendLayout()
        Me.grpLabelProperties.SuspendLayout()
        Me.grpPageProperties.SuspendLayout()
        Me.gbMargins.SuspendLayout()
        Me.pnlBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 34)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlPage)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbLabelType)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnSave)
        Me.SplitContainer1.Panel2.Controls.Add(Me.grpLabelProperties)
        Me.SplitContainer1.Panel2.Controls.Add(Me.grpPageProperties)
        Me.SplitContainer1.Size = New System.Drawing.Size(1156, 474)
        Me.SplitContainer1.SplitterDistance = 364
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlPage
        '
        Me.pnlPage.BackColor = System.Drawing.Color.White
        Me.pnlPage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPage.Location = New System.Drawing.Point(12, 14)
        Me.pnlPage.Name = "pnlPage"
        Me.pnlPage.Size = New System.Drawing.Size(338, 424)
        Me.pnlPage.TabIndex = 0
        '
        'gbLabelType
        '
        Me.gbLabelType.Controls.Add(Me.rbCustom)
        Me.gbLabelType.Controls.Add(Me.rbExisting)
        Me.gbLabelType.Controls.Add(Me.gbExisting)
        Me.gbLabelType.Controls.Add(Me.gbCustom)
        Me.gbLabelType.ForeColor = System.Drawing.Color.SteelBlue
        Me.gbLabelType.Location = New System.Drawing.Point(389, 14)
        Me.gbLabelType.Name = "gbLabelType"
        Me.gbLabelType.Size = New System.Drawing.Size(375, 276)
        Me.gbLabelType.TabIndex = 23
        Me.gbLabelType.TabStop = False
        Me.gbLabelType.Text = "Labeltype"
        '
        'rbCustom
        '
        Me.rbCustom.AutoSize = True
        Me.rbCustom.Location = New System.Drawing.Point(132, 28)
        Me.rbCustom.Name = "rbCustom"
        Me.rbCustom.Size = New System.Drawing.Size(107, 22)
        Me.rbCustom.TabIndex = 27
        Me.rbCustom.TabStop = True
        Me.rbCustom.Text = "Custom label"
        Me.rbCustom.UseVisualStyleBackColor = True
        '
        'rbExisting
        '
        Me.rbExisting.AutoSize = True
        Me.rbExisting.Location = New System.Drawing.Point(17, 27)
        Me.rbExisting.Name = "rbExisting"
        Me.rbExisting.Size = New System.Drawing.Size(107, 22)
        Me.rbExisting.TabIndex = 26
        Me.rbExisting.TabStop = True
        Me.rbExisting.Text = "Existing label"
        Me.rbExisting.UseVisualStyleBackColor = True
        '
        'gbExisting
        '
        Me.gbExisting.Controls.Add(Me.lblLabel)
        Me.gbExisting.Controls.Add(Me.lblLabelCategory)
        Me.gbExisting.Controls.Add(Me.cboLabel)
        Me.gbExisting.Controls.Add(Me.cboCategory)
        Me.gbExisting.ForeColor = System.Drawing.Color.SteelBlue
        Me.gbExisting.Location = New System.Drawing.Point(17, 156)
        Me.gbExisting.Name = "gbExisting"
        Me.gbExisting.Size = New System.Drawing.Size(342, 104)
        Me.gbExisting.TabIndex = 25
        Me.gbExisting.TabStop = False
        Me.gbExisting.Text = "Existing label"
        '
        'lblLabel
        '
        Me.lblLabel.AutoSize = True
        Me.lblLabel.ForeColor = System.Drawing.Color.White
        Me.lblLabel.Location = New System.Drawing.Point(8, 61)
        Me.lblLabel.Name = "lblLabel"
        Me.lblLabel.Size = New System.Drawing.Size(45, 18)
        Me.lblLabel.TabIndex = 23
        Me.lblLabel.Text = "Label:"
        '
        'lblLabelCategory
        '
        Me.lblLabelCategory.AutoSize = True
        Me.lblLabelCategory.ForeColor = System.Drawing.Color.White
        Me.lblLabelCategory.Location = New System.Drawing.Point(8, 29)
        Me.lblLabelCategory.Name = "lblLabelCategory"
        Me.lblLabelCategory.Size = New System.Drawing.Size(103, 18)
        Me.lblLabelCategory.TabIndex = 22
        Me.lblLabelCategory.Text = "Label Category:"
        '
        'cboLabel
        '
        Me.cboLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cboLabel.BackColor = System.Drawing.Color.SteelBlue
        Me.cboLabel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboLabel.ForeColor = System.Drawing.Color.White
        Me.cboLabel.FormattingEnabled = True
        Me.cboLabel.Location = New System.Drawing.Point(122, 58)
        Me.cboLabel.Name = "cboLabel"
        Me.cboLabel.Size = New System.Drawing.Size(213, 26)
        Me.cboLabel.TabIndex = 21
        '
        'cboCategory
        '
        Me.cboCategory.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cboCategory.BackColor = System.Drawing.Color.SteelBlue
        Me.cboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCategory.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboCategory.ForeColor = System.Drawing.Color.White
        Me.cboCategory.FormattingEnabled = True
        Me.cboCategory.Location = New System.Drawing.Point(122, 26)
        Me.cboCategory.Name = "cboCategory"
        Me.cboCategory.Size = New System.Drawing.Size(213, 26)
        Me.cboCategory.TabIndex = 20
        '
        'gbCustom
        '
        Me.gbCustom.Controls.Add(Me.txtLabelHeigth)
        Me.gbCustom.Controls.Add(Me.txtLabelWidth)
        Me.gbCustom.Controls.Add(Me.lblLabelHeigth)
        Me.gbCustom.Controls.Add(Me.lblLabelWidth)
        Me.gbCustom.ForeColor = System.Drawing.Color.SteelBlue
        Me.gbCustom.Location = New System.Drawing.Point(17, 56)
        Me.gbCustom.Name = "gbCustom"
        Me.gbCustom.Size = New System.Drawing.Size(342, 94)
        Me.gbCustom.TabIndex = 24
        Me.gbCustom.TabStop = False
        Me.gbCustom.Text = "Custom label"
        '
        'txtLabelHeigth
        '
        Me.txtLabelHeigth.BackColor = System.Drawing.Color.SteelBlue
        Me.txtLabelHeigth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLabelHeigth.ForeColor = System.Drawing.Color.White
        Me.txtLabelHeigth.Location = New System.Drawing.Point(114, 56)
        Me.txtLabelHeigth.Name = "txtLabelHeigth"
        Me.txtLabelHeigth.Size = New System.Drawing.Size(166, 26)
        Me.txtLabelHeigth.TabIndex = 21
        Me.txtLabelHeigth.Text = "100"
        '
        'txtLabelWidth
        '
        Me.txtLabelWidth.BackColor = System.Drawing.Color.SteelBlue
        Me.txtLabelWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLabelWidth.ForeColor = System.Drawing.Color.White
        Me.txtLabelWidth.Location = New System.Drawing.Point(114, 25)
        Me.txtLabelWidth.Name = "txtLabelWidth"
        Me.txtLabelWidth.Size = New System.Drawing.Size(166, 26)
        Me.txtLabelWidth.TabIndex = 20
        Me.txtLabelWidth.Text = "150"
        '
        'lblLabelHeigth
        '
        Me.lblLabelHeigth.AutoSize = True
        Me.lblLabelHeigth.ForeColor = System.Drawing.Color.White
        Me.lblLabelHeigth.Location = New System.Drawing.Point(19, 58)
        Me.lblLabelHeigth.Name = "lblLabelHeigth"
        Me.lblLabelHeigth.Size = New System.Drawing.Size(53, 18)
        Me.lblLabelHeigth.TabIndex = 8
        Me.lblLabelHeigth.Text = "Heigth:"
        '
        'lblLabelWidth
        '
        Me.lblLabelWidth.AutoSize = True
        Me.lblLabelWidth.ForeColor = System.Drawing.Color.White
        Me.lblLabelWidth.Location = New System.Drawing.Point(19, 27)
        Me.lblLabelWidth.Name = "lblLabelWidth"
        Me.lblLabelWidth.Size = New System.Drawing.Size(50, 18)
        Me.lblLabelWidth.TabIndex = 7
        Me.lblLabelWidth.Text = "Width:"
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.Transparent
        Me.btnSave.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnSave.Location = New System.Drawing.Point(182, 431)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(87, 30)
        Me.btnSave.TabIndex = 15
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'grpLabelProperties
        '
        Me.grpLabelProperties.Controls.Add(Me.txtVerticalmargin)
        Me.grpLabelProperties.Controls.Add(Me.txtHorizontalMargin)
        Me.grpLabelProperties.Controls.Add(Me.lblVerticalMargin)
        Me.grpLabelProperties.Controls.Add(Me.lblHorizontalMargin)
        Me.grpLabelProperties.Controls.Add(Me.rdbSideways)
        Me.grpLabelProperties.Controls.Add(Me.rdbNormal)
        Me.grpLabelProperties.Controls.Add(Me.cboTotalLabels)
        Me.grpLabelProperties.Controls.Add(Me.lblTotalLabels)
        Me.grpLabelProperties.ForeColor = System.Drawing.Color.SteelBlue
        Me.grpLabelProperties.Location = New System.Drawing.Point(14, 296)
        Me.grpLabelProperties.Name = "grpLabelProperties"
        Me.grpLabelProperties.Size = New System.Drawing.Size(750, 111)
        Me.grpLabelProperties.TabIndex = 14
        Me.grpLabelProperties.TabStop = False
        Me.grpLabelProperties.Text = "Label Properties"
        '
        'txtVerticalmargin
        '
        Me.txtVerticalmargin.BackColor = System.Drawing.Color.SteelBlue
        Me.txtVerticalmargin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVerticalmargin.ForeColor = System.Drawing.Color.White
        Me.txtVerticalmargin.Location = New System.Drawing.Point(279, 69)
        Me.txtVerticalmargin.Name = "txtVerticalmargin"
        Me.txtVerticalmargin.Size = New System.Drawing.Size(166, 26)
        Me.txtVerticalmargin.TabIndex = 25
        Me.txtVerticalmargin.Text = "0"
        '
        'txtHorizontalMargin
        '
        Me.txtHorizontalMargin.BackColor = System.Drawing.Color.SteelBlue
        Me.txtHorizontalMargin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtHorizontalMargin.ForeColor = System.Drawing.Color.White
        Me.txtHorizontalMargin.Location = New System.Drawing.Point(279, 38)
        Me.txtHorizontalMargin.Name = "txtHorizontalMargin"
        Me.txtHorizontalMargin.Size = New System.Drawing.Size(166, 26)
        Me.txtHorizontalMargin.TabIndex = 24
        Me.txtHorizontalMargin.Text = "0"
        '
        'lblVerticalMargin
        '
        Me.lblVerticalMargin.AutoSize = True
        Me.lblVerticalMargin.ForeColor = System.Drawing.Color.White
        Me.lblVerticalMargin.Location = New System.Drawing.Point(145, 71)
        Me.lblVerticalMargin.Name = "lblVerticalMargin"
        Me.lblVerticalMargin.Size = New System.Drawing.Size(104, 18)
        Me.lblVerticalMargin.TabIndex = 23
        Me.lblVerticalMargin.Text = "Vertical margin:"
        '
        'lblHorizontalMargin
        '
        Me.lblHorizontalMargin.AutoSize = True
        Me.lblHorizontalMargin.ForeColor = System.Drawing.Color.White
        Me.lblHorizontalMargin.Location = New System.Drawing.Point(145, 40)
        Me.lblHorizontalMargin.Name = "lblHorizontalMargin"
        Me.lblHorizontalMargin.Size = New System.Drawing.Size(122, 18)
        Me.lblHorizontalMargin.TabIndex = 22
        Me.lblHorizontalMargin.Text = "Horizontal margin:"
        '
        'rdbSideways
        '
        Me.rdbSideways.AutoSize = True
        Me.rdbSideways.BackColor = System.Drawing.Color.Transparent
        Me.rdbSideways.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rdbSideways.ForeColor = System.Drawing.Color.SteelBlue
        Me.rdbSideways.Location = New System.Drawing.Point(47, 69)
        Me.rdbSideways.Name = "rdbSideways"
        Me.rdbSideways.Size = New System.Drawing.Size(83, 22)
        Me.rdbSideways.TabIndex = 19
        Me.rdbSideways.TabStop = True
        Me.rdbSideways.Text = "Sideways"
        Me.rdbSideways.UseVisualStyleBackColor = False
        '
        'rdbNormal
        '
        Me.rdbNormal.AutoSize = True
        Me.rdbNormal.BackColor = System.Drawing.Color.Transparent
        Me.rdbNormal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rdbNormal.ForeColor = System.Drawing.Color.SteelBlue
        Me.rdbNormal.Location = New System.Drawing.Point(47, 38)
        Me.rdbNormal.Name = "rdbNormal"
        Me.rdbNormal.Size = New System.Drawing.Size(71, 22)
        Me.rdbNormal.TabIndex = 16
        Me.rdbNormal.TabStop = True
        Me.rdbNormal.Text = "Normal"
        Me.rdbNormal.UseVisualStyleBackColor = False
        '
        'cboTotalLabels
        '
        Me.cboTotalLabels.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cboTotalLabels.BackColor = System.Drawing.Color.SteelBlue
        Me.cboTotalLabels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTotalLabels.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboTotalLabels.ForeColor = System.Drawing.Color.White
        Me.cboTotalLabels.FormattingEnabled = True
        Me.cboTotalLabels.Location = New System.Drawing.Point(491, 69)
        Me.cboTotalLabels.Name = "cboTotalLabels"
        Me.cboTotalLabels.Size = New System.Drawing.Size(213, 26)
        Me.cboTotalLabels.TabIndex = 17
        '
        'lblTotalLabels
        '
        Me.lblTotalLabels.AutoSize = True
        Me.lblTotalLabels.ForeColor = System.Drawing.Color.White
        Me.lblTotalLabels.Location = New System.Drawing.Point(488, 40)
        Me.lblTotalLabels.Name = "lblTotalLabels"
        Me.lblTotalLabels.Size = New System.Drawing.Size(84, 18)
        Me.lblTotalLabels.TabIndex = 18
        Me.lblTotalLabels.Text = "Total Labels:"
        '
        'grpPageProperties
        '
        Me.grpPageProperties.Controls.Add(Me.gbMargins)
        Me.grpPageProperties.Controls.Add(Me.lblOrientation)
        Me.grpPageProperties.Controls.Add(Me.rdbLandscape)
        Me.grpPageProperties.Controls.Add(Me.rdbPortrait)
        Me.grpPageProperties.Controls.Add(Me.lblMeasure2)
        Me.grpPageProperties.Controls.Add(Me.lblMeasure1)
        Me.grpPageProperties.Controls.Add(Me.lblPageHeight)
        Me.grpPageProperties.Controls.Add(Me.lblPageWidth)
        Me.grpPageProperties.Controls.Add(Me.txtPageHeight)
        Me.grpPageProperties.Controls.Add(Me.txtPageWidth)
        Me.grpPageProperties.Controls.Add(Me.cboPages)
        Me.grpPageProperties.Controls.Add(Me.lblPage)
        Me.grpPageProperties.ForeColor = System.Drawing.Color.SteelBlue
        Me.grpPageProperties.Location = New System.Drawing.Point(14, 14)
        Me.grpPageProperties.Name = "grpPageProperties"
        Me.grpPageProperties.Size = New System.Drawing.Size(363, 276)
        Me.grpPageProperties.TabIndex = 7
        Me.grpPageProperties.TabStop = False
        Me.grpPageProperties.Text = "Page Properties"
        '
        'gbMargins
        '
        Me.gbMargins.Controls.Add(Me.txtBottomMargin)
        Me.gbMargins.Controls.Add(Me.lblBottomMargin)
        Me.gbMargins.Controls.Add(Me.txtTopMargin)
        Me.gbMargins.Controls.Add(Me.lblTopMargin)
        Me.gbMargins.Controls.Add(Me.txtRightMargin)
        Me.gbMargins.Controls.Add(Me.lblRightMargin)
        Me.gbMargins.Controls.Add(Me.txtLeftMargin)
        Me.gbMargins.Controls.Add(Me.lblLeftMargin)
        Me.gbMargins.ForeColor = System.Drawing.Color.SteelBlue
        Me.gbMargins.Location = New System.Drawing.Point(25, 145)
        Me.gbMargins.Name = "gbMargins"
        Me.gbMargins.Size = New System.Drawing.Size(329, 104)
        Me.gbMargins.TabIndex = 19
        Me.gbMargins.TabStop = False
        Me.gbMargins.Text = "Margins"
        '
        'txtBottomMargin
        '
        Me.txtBottomMargin.BackColor = System.Drawing.Color.SteelBlue
        Me.txtBottomMargin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBottomMargin.ForeColor = System.Drawing.Color.White
        Me.txtBottomMargin.Location = New System.Drawing.Point(251, 60)
        Me.txtBottomMargin.Name = "txtBottomMargin"
        Me.txtBottomMargin.Size = New System.Drawing.Size(57, 26)
        Me.txtBottomMargin.TabIndex = 13
        Me.txtBottomMargin.Text = "0"
        '
        'lblBottomMargin
        '
        Me.lblBottomMargin.AutoSize = True
        Me.lblBottomMargin.ForeColor = System.Drawing.Color.White
        Me.lblBottomMargin.Location = New System.Drawing.Point(187, 63)
        Me.lblBottomMargin.Name = "lblBottomMargin"
        Me.lblBottomMargin.Size = New System.Drawing.Size(58, 18)
        Me.lblBottomMargin.TabIndex = 14
        Me.lblBottomMargin.Text = "Bottom:"
        '
        'txtTopMargin
        '
        Me.txtTopMargin.BackColor = System.Drawing.Color.SteelBlue
        Me.txtTopMargin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTopMargin.ForeColor = System.Drawing.Color.White
        Me.txtTopMargin.Location = New System.Drawing.Point(88, 57)
        Me.txtTopMargin.Name = "txtTopMargin"
        Me.txtTopMargin.Size = New System.Drawing.Size(57, 26)
        Me.txtTopMargin.TabIndex = 11
        Me.txtTopMargin.Text = "0"
        '
        'lblTopMargin
        '
        Me.lblTopMargin.AutoSize = True
        Me.lblTopMargin.ForeColor = System.Drawing.Color.White
        Me.lblTopMargin.Location = New System.Drawing.Point(24, 60)
        Me.lblTopMargin.Name = "lblTopMargin"
        Me.lblTopMargin.Size = New System.Drawing.Size(34, 18)
        Me.lblTopMargin.TabIndex = 12
        Me.lblTopMargin.Text = "Top:"
        '
        'txtRightMargin
        '
        Me.txtRightMargin.BackColor = System.Drawing.Color.SteelBlue
        Me.txtRightMargin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRightMargin.ForeColor = System.Drawing.Color.White
        Me.txtRightMargin.Location = New System.Drawing.Point(251, 28)
        Me.txtRightMargin.Name = "txtRightMargin"
        Me.txtRightMargin.Size = New System.Drawing.Size(57, 26)
        Me.txtRightMargin.TabIndex = 9
        Me.txtRightMargin.Text = "0"
        '
        'lblRightMargin
        '
        Me.lblRightMargin.AutoSize = True
        Me.lblRightMargin.ForeColor = System.Drawing.Color.White
        Me.lblRightMargin.Location = New System.Drawing.Point(187, 31)
        Me.lblRightMargin.Name = "lblRightMargin"
        Me.lblRightMargin.Size = New System.Drawing.Size(44, 18)
        Me.lblRightMargin.TabIndex = 10
        Me.lblRightMargin.Text = "Right:"
        '
        'txtLeftMargin
        '
        Me.txtLeftMargin.BackColor = System.Drawing.Color.SteelBlue
        Me.txtLeftMargin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLeftMargin.ForeColor = System.Drawing.Color.White
        Me.txtLeftMargin.Location = New System.Drawing.Point(88, 25)
        Me.txtLeftMargin.Name = "txtLeftMargin"
        Me.txtLeftMargin.Size = New System.Drawing.Size(57, 26)
        Me.txtLeftMargin.TabIndex = 7
        Me.txtLeftMargin.Text = "0"
        '
        'lblLeftMargin
        '
        Me.lblLeftMargin.AutoSize = True
        Me.lblLeftMargin.ForeColor = System.Drawing.Color.White
        Me.lblLeftMargin.Location = New System.Drawing.Point(24, 28)
        Me.lblLeftMargin.Name = "lblLeftMargin"
        Me.lblLeftMargin.Size = New System.Drawing.Size(35, 18)
        Me.lblLeftMargin.TabIndex = 8
        Me.lblLeftMargin.Text = "Left:"
        '
        'lblOrientation
        '
        Me.lblOrientation.AutoSize = True
        Me.lblOrientation.ForeColor = System.Drawing.Color.White
        Me.lblOrientation.Location = New System.Drawing.Point(22, 119)
        Me.lblOrientation.Name = "lblOrientation"
        Me.lblOrientation.Size = New System.Drawing.Size(83, 18)
        Me.lblOrientation.TabIndex = 18
        Me.lblOrientation.Text = "Orientation:"
        '
        'rdbLandscape
        '
        Me.rdbLandscape.AutoSize = True
        Me.rdbLandscape.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rdbLandscape.Location = New System.Drawing.Point(250, 115)
        Me.rdbLandscape.Name = "rdbLandscape"
        Me.rdbLandscape.Size = New System.Drawing.Size(89, 22)
        Me.rdbLandscape.TabIndex = 17
        Me.rdbLandscape.TabStop = True
        Me.rdbLandscape.Text = "Landscape"
        Me.rdbLandscape.UseVisualStyleBackColor = True
        '
        'rdbPortrait
        '
        Me.rdbPortrait.AutoSize = True
        Me.rdbPortrait.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rdbPortrait.Location = New System.Drawing.Point(143, 117)
        Me.rdbPortrait.Name = "rdbPortrait"
        Me.rdbPortrait.Size = New System.Drawing.Size(72, 22)
        Me.rdbPortrait.TabIndex = 16
        Me.rdbPortrait.TabStop = True
        Me.rdbPortrait.Text = "Portrait"
        Me.rdbPortrait.UseVisualStyleBackColor = True
        '
        'lblMeasure2
        '
        Me.lblMeasure2.AutoSize = True
        Me.lblMeasure2.Location = New System.Drawing.Point(141, 83)
        Me.lblMeasure2.Name = "lblMeasure2"
        Me.lblMeasure2.Size = New System.Drawing.Size(32, 18)
        Me.lblMeasure2.TabIndex = 15
        Me.lblMeasure2.Text = "mm"
        '
        'lblMeasure1
        '
        Me.lblMeasure1.AutoSize = True
        Me.lblMeasure1.Location = New System.Drawing.Point(311, 83)
        Me.lblMeasure1.Name = "lblMeasure1"
        Me.lblMeasure1.Size = New System.Drawing.Size(32, 18)
        Me.lblMeasure1.TabIndex = 14
        Me.lblMeasure1.Text = "mm"
        '
        'lblPageHeight
        '
        Me.lblPageHeight.AutoSize = True
        Me.lblPageHeight.ForeColor = System.Drawing.Color.White
        Me.lblPageHeight.Location = New System.Drawing.Point(22, 83)
        Me.lblPageHeight.Name = "lblPageHeight"
        Me.lblPageHeight.Size = New System.Drawing.Size(53, 18)
        Me.lblPageHeight.TabIndex = 13
        Me.lblPageHeight.Text = "Height:"
        '
        'lblPageWidth
        '
        Me.lblPageWidth.AutoSize = True
        Me.lblPageWidth.ForeColor = System.Drawing.Color.White
        Me.lblPageWidth.Location = New System.Drawing.Point(192, 83)
        Me.lblPageWidth.Name = "lblPageWidth"
        Me.lblPageWidth.Size = New System.Drawing.Size(50, 18)
        Me.lblPageWidth.TabIndex = 12
        Me.lblPageWidth.Text = "Width:"
        '
        'txtPageHeight
        '
        Me.txtPageHeight.BackColor = System.Drawing.Color.SteelBlue
        Me.txtPageHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPageHeight.Enabled = False
        Me.txtPageHeight.ForeColor = System.Drawing.Color.White
        Me.txtPageHeight.Location = New System.Drawing.Point(87, 79)
        Me.txtPageHeight.Name = "txtPageHeight"
        Me.txtPageHeight.Size = New System.Drawing.Size(52, 26)
        Me.txtPageHeight.TabIndex = 10
        '
        'txtPageWidth
        '
        Me.txtPageWidth.BackColor = System.Drawing.Color.SteelBlue
        Me.txtPageWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPageWidth.Enabled = False
        Me.txtPageWidth.ForeColor = System.Drawing.Color.White
        Me.txtPageWidth.Location = New System.Drawing.Point(257, 80)
        Me.txtPageWidth.Name = "txtPageWidth"
        Me.txtPageWidth.Size = New System.Drawing.Size(52, 26)
        Me.txtPageWidth.TabIndex = 11
        '
        'cboPages
        '
        Me.cboPages.BackColor = System.Drawing.Color.SteelBlue
        Me.cboPages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPages.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboPages.ForeColor = System.Drawing.Color.White
        Me.cboPages.FormattingEnabled = True
        Me.cboPages.Location = New System.Drawing.Point(87, 47)
        Me.cboPages.Name = "cboPages"
        Me.cboPages.Size = New System.Drawing.Size(241, 26)
        Me.cboPages.TabIndex = 9
        '
        'lblPage
        '
        Me.lblPage.AutoSize = True
        Me.lblPage.ForeColor = System.Drawing.Color.White
        Me.lblPage.Location = New System.Drawing.Point(22, 50)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(42, 18)
        Me.lblPage.TabIndex = 8
        Me.lblPage.Text = "Page:"
        '
        'pnlBar
        '
        Me.pnlBar.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.pnlBar.Controls.Add(Me.lblTitle)
        Me.pnlBar.Controls.Add(Me.btnExit)
        Me.pnlBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBar.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlBar.ForeColor = System.Drawing.Color.White
        Me.pnlBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlBar.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlBar.Name = "pnlBar"
        Me.pnlBar.Size = New System.Drawing.Size(1156, 27)
        Me.pnlBar.TabIndex = 20
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1117, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Master Editor"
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
        Me.btnExit.Location = New System.Drawing.Point(1117, 0)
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
        'frmMasterEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(1156, 508)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMasterEditor"
        Me.Text = "Print Layout"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbLabelType.ResumeLayout(False)
        Me.gbLabelType.PerformLayout()
        Me.gbExisting.ResumeLayout(False)
        Me.gbExisting.PerformLayout()
        Me.gbCustom.ResumeLayout(False)
        Me.gbCustom.PerformLayout()
        Me.grpLabelProperties.ResumeLayout(False)
        Me.grpLabelProperties.PerformLayout()
        Me.grpPageProperties.ResumeLayout(False)
        Me.grpPageProperties.PerformLayout()
        Me.gbMargins.ResumeLayout(False)
        Me.gbMargins.PerformLayout()
        Me.pnlBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlPage As System.Windows.Forms.Panel
    Friend WithEvents grpPageProperties As System.Windows.Forms.GroupBox
    Friend WithEvents cboPages As System.Windows.Forms.ComboBox
    Friend WithEvents lblPage As System.Windows.Forms.Label
    Friend WithEvents lblPageWidth As System.Windows.Forms.Label
    Friend WithEvents txtPageHeight As System.Windows.Forms.TextBox
    Friend WithEvents txtPageWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblPageHeight As System.Windows.Forms.Label
    Friend WithEvents lblMeasure2 As System.Windows.Forms.Label
    Friend WithEvents lblMeasure1 As System.Windows.Forms.Label
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
    Friend WithEvents grpLabelProperties As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents rdbLandscape As System.Windows.Forms.RadioButton
    Friend WithEvents rdbPortrait As System.Windows.Forms.RadioButton
    Friend WithEvents lblOrientation As System.Windows.Forms.Label
    Friend WithEvents gbMargins As System.Windows.Forms.GroupBox
    Friend WithEvents txtBottomMargin As System.Windows.Forms.TextBox
    Friend WithEvents lblBottomMargin As System.Windows.Forms.Label
    Friend WithEvents txtTopMargin As System.Windows.Forms.TextBox
    Friend WithEvents lblTopMargin As System.Windows.Forms.Label
    Friend WithEvents txtRightMargin As System.Windows.Forms.TextBox
    Friend WithEvents lblRightMargin As System.Windows.Forms.Label
    Friend WithEvents txtLeftMargin As System.Windows.Forms.TextBox
    Friend WithEvents lblLeftMargin As System.Windows.Forms.Label
    Friend WithEvents gbLabelType As System.Windows.Forms.GroupBox
    Friend WithEvents gbExisting As System.Windows.Forms.GroupBox
    Friend WithEvents lblLabel As System.Windows.Forms.Label
    Friend WithEvents lblLabelCategory As System.Windows.Forms.Label
    Friend WithEvents cboLabel As System.Windows.Forms.ComboBox
    Friend WithEvents cboCategory As System.Windows.Forms.ComboBox
    Friend WithEvents gbCustom As System.Windows.Forms.GroupBox
    Friend WithEvents rbCustom As System.Windows.Forms.RadioButton
    Friend WithEvents rbExisting As System.Windows.Forms.RadioButton
    Friend WithEvents rdbSideways As System.Windows.Forms.RadioButton
    Friend WithEvents rdbNormal As System.Windows.Forms.RadioButton
    Friend WithEvents cboTotalLabels As System.Windows.Forms.ComboBox
    Friend WithEvents lblTotalLabels As System.Windows.Forms.Label
    Friend WithEvents txtLabelHeigth As System.Windows.Forms.TextBox
    Friend WithEvents txtLabelWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblLabelHeigth As System.Windows.Forms.Label
    Friend WithEvents lblLabelWidth As System.Windows.Forms.Label
    Friend WithEvents txtVerticalmargin As TextBox
    Friend WithEvents txtHorizontalMargin As TextBox
    Friend WithEvents lblVerticalMargin As Label
    Friend WithEvents lblHorizontalMargin As Label
End Class
