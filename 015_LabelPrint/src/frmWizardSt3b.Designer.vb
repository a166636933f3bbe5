<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizardSt3b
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
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlStrip = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblPrevious = New System.Windows.Forms.Label()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.osPrevious = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.pnlWizard = New System.Windows.Forms.Panel()
        Me.lblNext = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.osNext = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.lblEnterData = New System.Windows.Forms.Label()
        Me.lblStep3 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.lsTitle = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.dtsDataForGenerator = New System.Data.DataSet()
        Me.dgvData = New System.Windows.Forms.DataGridView()
        Me.dgvDataToSelectFrom = New System.Windows.Forms.DataGridView()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.dtsSelectableData = New System.Data.DataSet()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.pnlStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlWizard.SuspendLayout()
        Me.pnlBar.SuspendLayout()
        CType(Me.dtsDataForGenerator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvDataToSelectFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtsSelectableData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStrip
        '
        Me.pnlStrip.BackColor = System.Drawing.Color.LightSteelBlue
        Me.pnlStrip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlStrip.Controls.Add(Me.Panel1)
        Me.pnlStrip.Controls.Add(Me.pnlWizard)
        Me.pnlStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStrip.Location = New System.Drawing.Point(0, 410)
        Me.pnlStrip.Name = "pnlStrip"
        Me.pnlStrip.Size = New System.Drawing.Size(834, 75)
        Me.pnlStrip.TabIndex = 25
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
        Me.lblPrevious.Location = New System.Drawing.Point(6, 27)
        Me.lblPrevious.Name = "lblPrevious"
        Me.lblPrevious.Size = New System.Drawing.Size(64, 19)
        Me.lblPrevious.TabIndex = 1
        Me.lblPrevious.Text = "Previous"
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
        Me.pnlWizard.Location = New System.Drawing.Point(756, 0)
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
        'lblEnterData
        '
        Me.lblEnterData.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblEnterData.Location = New System.Drawing.Point(0, 62)
        Me.lblEnterData.Name = "lblEnterData"
        Me.lblEnterData.Size = New System.Drawing.Size(834, 25)
        Me.lblEnterData.TabIndex = 29
        Me.lblEnterData.Text = "Select your personal data:"
        Me.lblEnterData.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStep3
        '
        Me.lblStep3.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStep3.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep3.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblStep3.Location = New System.Drawing.Point(0, 27)
        Me.lblStep3.Name = "lblStep3"
        Me.lblStep3.Size = New System.Drawing.Size(834, 35)
        Me.lblStep3.TabIndex = 28
        Me.lblStep3.Text = "Step 3: Select Data"
        Me.lblStep3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.lsTitle})
        Me.ShapeContainer1.Size = New System.Drawing.Size(834, 485)
        Me.ShapeContainer1.TabIndex = 30
        Me.ShapeContainer1.TabStop = False
        '
        'lsTitle
        '
        Me.lsTitle.BorderColor = System.Drawing.Color.SteelBlue
        Me.lsTitle.Name = "lsTitle"
        Me.lsTitle.X1 = 0
        Me.lsTitle.X2 = 597
        Me.lsTitle.Y1 = 62
        Me.lsTitle.Y2 = 62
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
        Me.pnlBar.Size = New System.Drawing.Size(834, 27)
        Me.pnlBar.TabIndex = 32
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(795, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Wizard: Step 3"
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
        Me.btnExit.Location = New System.Drawing.Point(795, 0)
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
        'dtsDataForGenerator
        '
        Me.dtsDataForGenerator.DataSetName = "NewDataSet"
        '
        'dgvData
        '
        Me.dgvData.AllowUserToAddRows = False
        Me.dgvData.AllowUserToDeleteRows = False
        Me.dgvData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvData.Location = New System.Drawing.Point(461, 128)
        Me.dgvData.Name = "dgvData"
        Me.dgvData.ReadOnly = True
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.Black
        Me.dgvData.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvData.Size = New System.Drawing.Size(361, 254)
        Me.dgvData.TabIndex = 33
        '
        'dgvDataToSelectFrom
        '
        Me.dgvDataToSelectFrom.AllowUserToAddRows = False
        Me.dgvDataToSelectFrom.AllowUserToDeleteRows = False
        Me.dgvDataToSelectFrom.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDataToSelectFrom.Location = New System.Drawing.Point(12, 127)
        Me.dgvDataToSelectFrom.Name = "dgvDataToSelectFrom"
        Me.dgvDataToSelectFrom.ReadOnly = True
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.Black
        Me.dgvDataToSelectFrom.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.dgvDataToSelectFrom.Size = New System.Drawing.Size(361, 255)
        Me.dgvDataToSelectFrom.TabIndex = 34
        '
        'btnAdd
        '
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAdd.Location = New System.Drawing.Point(380, 214)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 27)
        Me.btnAdd.TabIndex = 35
        Me.btnAdd.Text = ">"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemove.Location = New System.Drawing.Point(380, 247)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(75, 27)
        Me.btnRemove.TabIndex = 36
        Me.btnRemove.Text = "<"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'dtsSelectableData
        '
        Me.dtsSelectableData.DataSetName = "NewDataSet"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 95)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(314, 26)
        Me.TextBox1.TabIndex = 37
        '
        'Button1
        '
        Me.Button1.Image = My.Resources.Resources.filter
        Me.Button1.Location = New System.Drawing.Point(332, 98)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(41, 23)
        Me.Button1.TabIndex = 38
        Me.Button1.UseVisualStyleBackColor = True
        '
        'frmWizardSt3b
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(834, 485)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.dgvDataToSelectFrom)
        Me.Controls.Add(Me.dgvData)
        Me.Controls.Add(Me.lblEnterData)
        Me.Controls.Add(Me.lblStep3)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.pnlStrip)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmWizardSt3b"
        Me.Text = "Step 3"
        Me.pnlStrip.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlWizard.ResumeLayout(False)
        Me.pnlWizard.PerformLayout()
        Me.pnlBar.ResumeLayout(False)
        CType(Me.dtsDataForGenerator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvDataToSelectFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtsSelectableData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlStrip As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblPrevious As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents osPrevious As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents pnlWizard As System.Windows.Forms.Panel
    Friend WithEvents lblNext As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents osNext As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents lblEnterData As System.Windows.Forms.Label
    Friend WithEvents lblStep3 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents lsTitle As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
    Friend WithEvents dtsDataForGenerator As System.Data.DataSet
    Friend WithEvents dgvData As System.Windows.Forms.DataGridView
    Friend WithEvents dgvDataToSelectFrom As System.Windows.Forms.DataGridView
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents dtsSelectableData As System.Data.DataSet
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
