<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizardSt2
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
        Me.lblSelectMode = New System.Windows.Forms.Label()
        Me.lblStep2 = New System.Windows.Forms.Label()
        Me.lsTitleLine = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.lsLine = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.rdbNewData = New System.Windows.Forms.RadioButton()
        Me.rdbSelectData = New System.Windows.Forms.RadioButton()
        Me.lblNewData = New System.Windows.Forms.Label()
        Me.lblSelectData = New System.Windows.Forms.Label()
        Me.lblNoDataFound = New System.Windows.Forms.Label()
        Me.pnlStrip = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblPrevious = New System.Windows.Forms.Label()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.osPrevious = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.pnlWizard = New System.Windows.Forms.Panel()
        Me.lblNext = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.osNext = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.pnlStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlWizard.SuspendLayout()
        Me.pnlBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSelectMode
        '
        Me.lblSelectMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSelectMode.Location = New System.Drawing.Point(0, 62)
        Me.lblSelectMode.Name = "lblSelectMode"
        Me.lblSelectMode.Size = New System.Drawing.Size(355, 25)
        Me.lblSelectMode.TabIndex = 17
        Me.lblSelectMode.Text = "Select mode:"
        Me.lblSelectMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStep2
        '
        Me.lblStep2.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStep2.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep2.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblStep2.Location = New System.Drawing.Point(0, 27)
        Me.lblStep2.Name = "lblStep2"
        Me.lblStep2.Size = New System.Drawing.Size(355, 35)
        Me.lblStep2.TabIndex = 16
        Me.lblStep2.Text = "Step 2: Data Mode"
        Me.lblStep2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lsTitleLine
        '
        Me.lsTitleLine.BorderColor = System.Drawing.Color.SteelBlue
        Me.lsTitleLine.Name = "lsTitleLine"
        Me.lsTitleLine.X1 = 0
        Me.lsTitleLine.X2 = 717
        Me.lsTitleLine.Y1 = 62
        Me.lsTitleLine.Y2 = 62
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.lsLine, Me.lsTitleLine})
        Me.ShapeContainer1.Size = New System.Drawing.Size(355, 339)
        Me.ShapeContainer1.TabIndex = 18
        Me.ShapeContainer1.TabStop = False
        '
        'lsLine
        '
        Me.lsLine.BorderColor = System.Drawing.Color.SteelBlue
        Me.lsLine.Name = "lsLine"
        Me.lsLine.X1 = 39
        Me.lsLine.X2 = 39
        Me.lsLine.Y1 = 105
        Me.lsLine.Y2 = 204
        '
        'rdbNewData
        '
        Me.rdbNewData.AutoSize = True
        Me.rdbNewData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rdbNewData.ForeColor = System.Drawing.Color.SteelBlue
        Me.rdbNewData.Location = New System.Drawing.Point(59, 102)
        Me.rdbNewData.Name = "rdbNewData"
        Me.rdbNewData.Size = New System.Drawing.Size(85, 22)
        Me.rdbNewData.TabIndex = 19
        Me.rdbNewData.TabStop = True
        Me.rdbNewData.Text = "New Data"
        Me.rdbNewData.UseVisualStyleBackColor = True
        '
        'rdbSelectData
        '
        Me.rdbSelectData.AutoSize = True
        Me.rdbSelectData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rdbSelectData.ForeColor = System.Drawing.Color.SteelBlue
        Me.rdbSelectData.Location = New System.Drawing.Point(59, 161)
        Me.rdbSelectData.Name = "rdbSelectData"
        Me.rdbSelectData.Size = New System.Drawing.Size(94, 22)
        Me.rdbSelectData.TabIndex = 20
        Me.rdbSelectData.TabStop = True
        Me.rdbSelectData.Text = "Select Data"
        Me.rdbSelectData.UseVisualStyleBackColor = True
        '
        'lblNewData
        '
        Me.lblNewData.AutoSize = True
        Me.lblNewData.Location = New System.Drawing.Point(77, 127)
        Me.lblNewData.Name = "lblNewData"
        Me.lblNewData.Size = New System.Drawing.Size(166, 18)
        Me.lblNewData.TabIndex = 21
        Me.lblNewData.Text = "Insert new data in a form."
        '
        'lblSelectData
        '
        Me.lblSelectData.AutoSize = True
        Me.lblSelectData.Location = New System.Drawing.Point(77, 186)
        Me.lblSelectData.Name = "lblSelectData"
        Me.lblSelectData.Size = New System.Drawing.Size(152, 18)
        Me.lblSelectData.TabIndex = 22
        Me.lblSelectData.Text = "Select from saved data."
        '
        'lblNoDataFound
        '
        Me.lblNoDataFound.AutoSize = True
        Me.lblNoDataFound.ForeColor = System.Drawing.Color.DimGray
        Me.lblNoDataFound.Location = New System.Drawing.Point(36, 216)
        Me.lblNoDataFound.Name = "lblNoDataFound"
        Me.lblNoDataFound.Size = New System.Drawing.Size(237, 36)
        Me.lblNoDataFound.TabIndex = 23
        Me.lblNoDataFound.Text = "!  Only new data is available because " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "no saved data was found."
        Me.lblNoDataFound.Visible = False
        '
        'pnlStrip
        '
        Me.pnlStrip.BackColor = System.Drawing.Color.LightSteelBlue
        Me.pnlStrip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlStrip.Controls.Add(Me.Panel1)
        Me.pnlStrip.Controls.Add(Me.pnlWizard)
        Me.pnlStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStrip.Location = New System.Drawing.Point(0, 264)
        Me.pnlStrip.Name = "pnlStrip"
        Me.pnlStrip.Size = New System.Drawing.Size(355, 75)
        Me.pnlStrip.TabIndex = 24
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblPrevious)
        Me.Panel1.Controls.Add(Me.ShapeContainer3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(76, 73)
        Me.Panel1.TabIndex = 15
        '
        'lblPrevious
        '
        Me.lblPrevious.AutoSize = True
        Me.lblPrevious.BackColor = System.Drawing.Color.Transparent
        Me.lblPrevious.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrevious.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblPrevious.Location = New System.Drawing.Point(12, 27)
        Me.lblPrevious.Name = "lblPrevious"
        Me.lblPrevious.Size = New System.Drawing.Size(53, 19)
        Me.lblPrevious.TabIndex = 1
        Me.lblPrevious.Text = "Cancel"
        Me.lblPrevious.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ShapeContainer3
        '
        Me.ShapeContainer3.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.osPrevious})
        Me.ShapeContainer3.Size = New System.Drawing.Size(76, 73)
        Me.ShapeContainer3.TabIndex = 2
        Me.ShapeContainer3.TabStop = False
        '
        'osPrevious
        '
        Me.osPrevious.BackColor = System.Drawing.Color.Transparent
        Me.osPrevious.BorderColor = System.Drawing.Color.SteelBlue
        Me.osPrevious.BorderWidth = 2
        Me.osPrevious.FillColor = System.Drawing.Color.Transparent
        Me.osPrevious.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.osPrevious.Location = New System.Drawing.Point(2, 4)
        Me.osPrevious.Name = "osPrevious"
        Me.osPrevious.SelectionColor = System.Drawing.Color.Silver
        Me.osPrevious.Size = New System.Drawing.Size(71, 66)
        '
        'pnlWizard
        '
        Me.pnlWizard.Controls.Add(Me.lblNext)
        Me.pnlWizard.Controls.Add(Me.ShapeContainer2)
        Me.pnlWizard.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlWizard.Location = New System.Drawing.Point(277, 0)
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
        Me.osNext.BackColor = System.Drawing.Color.Transparent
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
        Me.pnlBar.Size = New System.Drawing.Size(355, 27)
        Me.pnlBar.TabIndex = 25
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(316, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Wizard: Step 2"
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
        Me.btnExit.Location = New System.Drawing.Point(316, 0)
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
        'frmWizardSt2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(355, 339)
        Me.Controls.Add(Me.pnlStrip)
        Me.Controls.Add(Me.lblNoDataFound)
        Me.Controls.Add(Me.lblSelectData)
        Me.Controls.Add(Me.lblNewData)
        Me.Controls.Add(Me.rdbSelectData)
        Me.Controls.Add(Me.rdbNewData)
        Me.Controls.Add(Me.lblSelectMode)
        Me.Controls.Add(Me.lblStep2)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmWizardSt2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Step 2"
        Me.pnlStrip.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlWizard.ResumeLayout(False)
        Me.pnlWizard.PerformLayout()
        Me.pnlBar.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSelectMode As System.Windows.Forms.Label
    Friend WithEvents lblStep2 As System.Windows.Forms.Label
    Friend WithEvents lsTitleLine As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents lsLine As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents rdbNewData As System.Windows.Forms.RadioButton
    Friend WithEvents rdbSelectData As System.Windows.Forms.RadioButton
    Friend WithEvents lblNewData As System.Windows.Forms.Label
    Friend WithEvents lblSelectData As System.Windows.Forms.Label
    Friend WithEvents lblNoDataFound As System.Windows.Forms.Label
    Friend WithEvents pnlStrip As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblPrevious As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents osPrevious As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents pnlWizard As System.Windows.Forms.Panel
    Friend WithEvents lblNext As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents osNext As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
End Class
