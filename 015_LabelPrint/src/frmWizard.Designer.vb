<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizard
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizard))
		Me.pnlStrip = New System.Windows.Forms.Panel()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.lblCancel = New System.Windows.Forms.Label()
		Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
		Me.osCancel = New Microsoft.VisualBasic.PowerPacks.OvalShape()
		Me.pnlWizard = New System.Windows.Forms.Panel()
		Me.lblNext = New System.Windows.Forms.Label()
		Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
		Me.osNext = New Microsoft.VisualBasic.PowerPacks.OvalShape()
		Me.lblChoose = New System.Windows.Forms.Label()
		Me.lblChooseLabels = New System.Windows.Forms.Label()
		Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
		Me.lsTitleLine = New Microsoft.VisualBasic.PowerPacks.LineShape()
		Me.pnlBar = New System.Windows.Forms.Panel()
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.btnExit = New System.Windows.Forms.Button()
		Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
		Me.tvManager = New System.Windows.Forms.TreeView()
		Me.FolderImages = New System.Windows.Forms.ImageList(Me.components)
		Me.pnlStrip.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.pnlWizard.SuspendLayout()
		Me.pnlBar.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlStrip
		'
		Me.pnlStrip.BackColor = System.Drawing.Color.LightSteelBlue
		Me.pnlStrip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlStrip.Controls.Add(Me.Panel1)
		Me.pnlStrip.Controls.Add(Me.pnlWizard)
		Me.pnlStrip.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pnlStrip.Location = New System.Drawing.Point(0, 539)
		Me.pnlStrip.Name = "pnlStrip"
		Me.pnlStrip.Size = New System.Drawing.Size(718, 75)
		Me.pnlStrip.TabIndex = 13
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.lblCancel)
		Me.Panel1.Controls.Add(Me.ShapeContainer3)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
		Me.Panel1.Location = New System.Drawing.Point(0, 0)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(76, 73)
		Me.Panel1.TabIndex = 15
		'
		'lblCancel
		'
		Me.lblCancel.AutoSize = True
		Me.lblCancel.BackColor = System.Drawing.Color.Transparent
		Me.lblCancel.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCancel.ForeColor = System.Drawing.Color.SteelBlue
		Me.lblCancel.Location = New System.Drawing.Point(12, 27)
		Me.lblCancel.Name = "lblCancel"
		Me.lblCancel.Size = New System.Drawing.Size(53, 19)
		Me.lblCancel.TabIndex = 1
		Me.lblCancel.Text = "Cancel"
		Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'ShapeContainer3
		'
		Me.ShapeContainer3.Location = New System.Drawing.Point(0, 0)
		Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
		Me.ShapeContainer3.Name = "ShapeContainer3"
		Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.osCancel})
		Me.ShapeContainer3.Size = New System.Drawing.Size(76, 73)
		Me.ShapeContainer3.TabIndex = 2
		Me.ShapeContainer3.TabStop = False
		'
		'osCancel
		'
		Me.osCancel.BackColor = System.Drawing.Color.Transparent
		Me.osCancel.BorderColor = System.Drawing.Color.SteelBlue
		Me.osCancel.BorderWidth = 2
		Me.osCancel.FillColor = System.Drawing.Color.Transparent
		Me.osCancel.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
		Me.osCancel.Location = New System.Drawing.Point(2, 4)
		Me.osCancel.Name = "osCancel"
		Me.osCancel.SelectionColor = System.Drawing.Color.Silver
		Me.osCancel.Size = New System.Drawing.Size(71, 66)
		'
		'pnlWizard
		'
		Me.pnlWizard.Controls.Add(Me.lblNext)
		Me.pnlWizard.Controls.Add(Me.ShapeContainer2)
		Me.pnlWizard.Dock = System.Windows.Forms.DockStyle.Right
		Me.pnlWizard.Location = New System.Drawing.Point(640, 0)
		Me.pnlWizard.Name = "pnlWizard"
		Me.pnlWizard.Size = New System.Drawing.Size(76, 73)
		Me.pnlWizard.TabIndex = 14
		'
		'lblNext
		'
		Me.lblNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblNext.AutoSize = True
		Me.lblNext.BackColor = System.Drawing.Color.Transparent
		Me.lblNext.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNext.ForeColor = System.Drawing.Color.SteelBlue
		Me.lblNext.Location = New System.Drawing.Point(18, 28)
		Me.lblNext.Name = "lblNext"
		Me.lblNext.Size = New System.Drawing.Size(39, 19)
		Me.lblNext.TabIndex = 1
		Me.lblNext.Text = "Next"
		Me.lblNext.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'ShapeContainer2
		'
		Me.ShapeContainer2.Location = New System.Drawing.Point(0, 0)
		Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
		Me.ShapeContainer2.Name = "ShapeContainer2"
		Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.osNext})
		Me.ShapeContainer2.Size = New System.Drawing.Size(76, 73)
		Me.ShapeContainer2.TabIndex = 2
		Me.ShapeContainer2.TabStop = False
		'
		'osNext
		'
		Me.osNext.BorderColor = System.Drawing.Color.SteelBlue
		Me.osNext.BorderWidth = 2
		Me.osNext.FillColor = System.Drawing.Color.Transparent
		Me.osNext.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
		Me.osNext.Location = New System.Drawing.Point(2, 4)
		Me.osNext.Name = "osNext"
		Me.osNext.SelectionColor = System.Drawing.Color.Silver
		Me.osNext.Size = New System.Drawing.Size(71, 66)
		Me.osNext.Tag = ""
		'
		'lblChoose
		'
		Me.lblChoose.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblChoose.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblChoose.ForeColor = System.Drawing.Color.SteelBlue
		Me.lblChoose.Location = New System.Drawing.Point(0, 27)
		Me.lblChoose.Name = "lblChoose"
		Me.lblChoose.Size = New System.Drawing.Size(718, 35)
		Me.lblChoose.TabIndex = 14
		Me.lblChoose.Text = "Step 1: Choose"
		Me.lblChoose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblChooseLabels
		'
		Me.lblChooseLabels.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblChooseLabels.Location = New System.Drawing.Point(0, 62)
		Me.lblChooseLabels.Name = "lblChooseLabels"
		Me.lblChooseLabels.Size = New System.Drawing.Size(718, 25)
		Me.lblChooseLabels.TabIndex = 15
		Me.lblChooseLabels.Text = "Choose your labels:"
		Me.lblChooseLabels.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'ShapeContainer1
		'
		Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
		Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
		Me.ShapeContainer1.Name = "ShapeContainer1"
		Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.lsTitleLine})
		Me.ShapeContainer1.Size = New System.Drawing.Size(718, 614)
		Me.ShapeContainer1.TabIndex = 16
		Me.ShapeContainer1.TabStop = False
		'
		'lsTitleLine
		'
		Me.lsTitleLine.BorderColor = System.Drawing.Color.SteelBlue
		Me.lsTitleLine.Name = "lsTitleLine"
		Me.lsTitleLine.X1 = -1
		Me.lsTitleLine.X2 = 717
		Me.lsTitleLine.Y1 = 92
		Me.lsTitleLine.Y2 = 92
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
		Me.pnlBar.Size = New System.Drawing.Size(718, 27)
		Me.pnlBar.TabIndex = 20
		'
		'lblTitle
		'
		Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
		Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblTitle.Location = New System.Drawing.Point(0, 0)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Size = New System.Drawing.Size(679, 27)
		Me.lblTitle.TabIndex = 3
		Me.lblTitle.Text = "Wizard: Step 1"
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
		Me.btnExit.Location = New System.Drawing.Point(679, 0)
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
		'tvManager
		'
		Me.tvManager.BackColor = System.Drawing.Color.SteelBlue
		Me.tvManager.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tvManager.ForeColor = System.Drawing.Color.White
		Me.tvManager.ImageIndex = 0
		Me.tvManager.ImageList = Me.FolderImages
		Me.tvManager.LineColor = System.Drawing.Color.White
		Me.tvManager.Location = New System.Drawing.Point(199, 102)
		Me.tvManager.Margin = New System.Windows.Forms.Padding(3, 3, 32, 3)
		Me.tvManager.MaximumSize = New System.Drawing.Size(309, 355)
		Me.tvManager.MinimumSize = New System.Drawing.Size(309, 355)
		Me.tvManager.Name = "tvManager"
		Me.tvManager.SelectedImageIndex = 0
		Me.tvManager.Size = New System.Drawing.Size(309, 355)
		Me.tvManager.TabIndex = 22
		'
		'FolderImages
		'
		Me.FolderImages.ImageStream = CType(resources.GetObject("FolderImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.FolderImages.TransparentColor = System.Drawing.Color.Transparent
		Me.FolderImages.Images.SetKeyName(0, "FolderClose.png")
		Me.FolderImages.Images.SetKeyName(1, "FolderOpen.png")
		Me.FolderImages.Images.SetKeyName(2, "file.png")
		'
		'frmWizard
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.Silver
		Me.ClientSize = New System.Drawing.Size(718, 614)
		Me.Controls.Add(Me.tvManager)
		Me.Controls.Add(Me.lblChooseLabels)
		Me.Controls.Add(Me.lblChoose)
		Me.Controls.Add(Me.pnlBar)
		Me.Controls.Add(Me.pnlStrip)
		Me.Controls.Add(Me.ShapeContainer1)
		Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ForeColor = System.Drawing.Color.White
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Margin = New System.Windows.Forms.Padding(4)
		Me.Name = "frmWizard"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Tag = "Wizard"
		Me.Text = "Step 1"
		Me.pnlStrip.ResumeLayout(False)
		Me.Panel1.ResumeLayout(False)
		Me.Panel1.PerformLayout()
		Me.pnlWizard.ResumeLayout(False)
		Me.pnlWizard.PerformLayout()
		Me.pnlBar.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents pnlStrip As System.Windows.Forms.Panel
	Friend WithEvents osNext As Microsoft.VisualBasic.PowerPacks.OvalShape
	Friend WithEvents pnlWizard As System.Windows.Forms.Panel
	Friend WithEvents lblNext As System.Windows.Forms.Label
	Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
	Friend WithEvents lblChoose As System.Windows.Forms.Label
	Friend WithEvents lblChooseLabels As System.Windows.Forms.Label
	Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents lblCancel As System.Windows.Forms.Label
	Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
	Friend WithEvents osCancel As Microsoft.VisualBasic.PowerPacks.OvalShape
	Friend WithEvents lsTitleLine As Microsoft.VisualBasic.PowerPacks.LineShape
	Friend WithEvents pnlBar As System.Windows.Forms.Panel
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents btnExit As System.Windows.Forms.Button
	Friend WithEvents MoveTmr As System.Windows.Forms.Timer
	Friend WithEvents tvManager As System.Windows.Forms.TreeView
	Friend WithEvents FolderImages As System.Windows.Forms.ImageList
End Class
