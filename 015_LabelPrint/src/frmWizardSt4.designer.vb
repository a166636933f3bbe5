<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizardSt4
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizardSt4))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lblWherePrinted = New System.Windows.Forms.Label()
        Me.pnlPage = New System.Windows.Forms.Panel()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.nmrAmount = New System.Windows.Forms.NumericUpDown()
        Me.lblAmount = New System.Windows.Forms.Label()
        Me.lblPageNav = New System.Windows.Forms.Label()
        Me.btnPrevPage = New System.Windows.Forms.Button()
        Me.btnNextPage = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.pnlResize = New System.Windows.Forms.Panel()
        Me.lblPages = New System.Windows.Forms.Label()
        Me.nmrPages = New System.Windows.Forms.NumericUpDown()
        Me.nmrStart = New System.Windows.Forms.NumericUpDown()
        Me.FolderImages = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.RszTmr = New System.Windows.Forms.Timer(Me.components)
        Me.btnSave = New System.Windows.Forms.Button()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.nmrAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nmrPages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nmrStart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblWherePrinted)
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlPage)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnSave)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnBack)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblStart)
        Me.SplitContainer1.Panel2.Controls.Add(Me.nmrAmount)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblAmount)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblPageNav)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnPrevPage)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnNextPage)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnPrint)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlResize)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblPages)
        Me.SplitContainer1.Panel2.Controls.Add(Me.nmrPages)
        Me.SplitContainer1.Panel2.Controls.Add(Me.nmrStart)
        Me.SplitContainer1.Size = New System.Drawing.Size(1000, 600)
        Me.SplitContainer1.SplitterDistance = 509
        Me.SplitContainer1.SplitterWidth = 5
        Me.SplitContainer1.TabIndex = 0
        '
        'lblWherePrinted
        '
        Me.lblWherePrinted.AutoSize = True
        Me.lblWherePrinted.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblWherePrinted.Location = New System.Drawing.Point(16, 33)
        Me.lblWherePrinted.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWherePrinted.Name = "lblWherePrinted"
        Me.lblWherePrinted.Size = New System.Drawing.Size(296, 18)
        Me.lblWherePrinted.TabIndex = 1
        Me.lblWherePrinted.Text = "Where do you want your label to be printed?"
        '
        'pnlPage
        '
        Me.pnlPage.BackColor = System.Drawing.Color.White
        Me.pnlPage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPage.Location = New System.Drawing.Point(16, 56)
        Me.pnlPage.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlPage.Name = "pnlPage"
        Me.pnlPage.Size = New System.Drawing.Size(338, 424)
        Me.pnlPage.TabIndex = 0
        '
        'btnBack
        '
        Me.btnBack.BackColor = System.Drawing.Color.SteelBlue
        Me.btnBack.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBack.ForeColor = System.Drawing.Color.White
        Me.btnBack.Location = New System.Drawing.Point(56, 342)
        Me.btnBack.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(115, 32)
        Me.btnBack.TabIndex = 47
        Me.btnBack.Text = "Back"
        Me.btnBack.UseVisualStyleBackColor = False
        '
        'lblStart
        '
        Me.lblStart.AutoSize = True
        Me.lblStart.Location = New System.Drawing.Point(273, 200)
        Me.lblStart.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(59, 18)
        Me.lblStart.TabIndex = 44
        Me.lblStart.Text = "Start at:"
        '
        'nmrAmount
        '
        Me.nmrAmount.BackColor = System.Drawing.Color.SteelBlue
        Me.nmrAmount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nmrAmount.ForeColor = System.Drawing.Color.White
        Me.nmrAmount.Location = New System.Drawing.Point(342, 226)
        Me.nmrAmount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmrAmount.Name = "nmrAmount"
        Me.nmrAmount.Size = New System.Drawing.Size(75, 24)
        Me.nmrAmount.TabIndex = 42
        Me.nmrAmount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblAmount
        '
        Me.lblAmount.AutoSize = True
        Me.lblAmount.Location = New System.Drawing.Point(273, 228)
        Me.lblAmount.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAmount.Name = "lblAmount"
        Me.lblAmount.Size = New System.Drawing.Size(63, 18)
        Me.lblAmount.TabIndex = 41
        Me.lblAmount.Text = "Amount:"
        '
        'lblPageNav
        '
        Me.lblPageNav.AutoSize = True
        Me.lblPageNav.Location = New System.Drawing.Point(226, 312)
        Me.lblPageNav.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPageNav.Name = "lblPageNav"
        Me.lblPageNav.Size = New System.Drawing.Size(28, 18)
        Me.lblPageNav.TabIndex = 39
        Me.lblPageNav.Text = "1/1"
        '
        'btnPrevPage
        '
        Me.btnPrevPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrevPage.Location = New System.Drawing.Point(56, 308)
        Me.btnPrevPage.Name = "btnPrevPage"
        Me.btnPrevPage.Size = New System.Drawing.Size(75, 27)
        Me.btnPrevPage.TabIndex = 38
        Me.btnPrevPage.Text = "<"
        Me.btnPrevPage.UseVisualStyleBackColor = True
        '
        'btnNextPage
        '
        Me.btnNextPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNextPage.Location = New System.Drawing.Point(342, 308)
        Me.btnNextPage.Name = "btnNextPage"
        Me.btnNextPage.Size = New System.Drawing.Size(75, 27)
        Me.btnNextPage.TabIndex = 37
        Me.btnNextPage.Text = ">"
        Me.btnNextPage.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.BackColor = System.Drawing.Color.SteelBlue
        Me.btnPrint.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrint.ForeColor = System.Drawing.Color.White
        Me.btnPrint.Location = New System.Drawing.Point(302, 342)
        Me.btnPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(115, 32)
        Me.btnPrint.TabIndex = 22
        Me.btnPrint.Text = "Print"
        Me.btnPrint.UseVisualStyleBackColor = False
        '
        'pnlResize
        '
        Me.pnlResize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlResize.BackgroundImage = My.Resources.Resources.resize
        Me.pnlResize.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlResize.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.pnlResize.Location = New System.Drawing.Point(453, 586)
        Me.pnlResize.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlResize.Name = "pnlResize"
        Me.pnlResize.Size = New System.Drawing.Size(15, 14)
        Me.pnlResize.TabIndex = 21
        '
        'lblPages
        '
        Me.lblPages.AutoSize = True
        Me.lblPages.Location = New System.Drawing.Point(273, 196)
        Me.lblPages.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPages.Name = "lblPages"
        Me.lblPages.Size = New System.Drawing.Size(54, 18)
        Me.lblPages.TabIndex = 45
        Me.lblPages.Text = "Pages:"
        '
        'nmrPages
        '
        Me.nmrPages.BackColor = System.Drawing.Color.SteelBlue
        Me.nmrPages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nmrPages.ForeColor = System.Drawing.Color.White
        Me.nmrPages.Location = New System.Drawing.Point(342, 194)
        Me.nmrPages.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nmrPages.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmrPages.Name = "nmrPages"
        Me.nmrPages.Size = New System.Drawing.Size(75, 24)
        Me.nmrPages.TabIndex = 46
        Me.nmrPages.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmrPages.Visible = False
        '
        'nmrStart
        '
        Me.nmrStart.BackColor = System.Drawing.Color.SteelBlue
        Me.nmrStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nmrStart.ForeColor = System.Drawing.Color.White
        Me.nmrStart.Location = New System.Drawing.Point(342, 194)
        Me.nmrStart.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmrStart.Name = "nmrStart"
        Me.nmrStart.Size = New System.Drawing.Size(75, 24)
        Me.nmrStart.TabIndex = 43
        Me.nmrStart.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'FolderImages
        '
        Me.FolderImages.ImageStream = CType(resources.GetObject("FolderImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.FolderImages.TransparentColor = System.Drawing.Color.Transparent
        Me.FolderImages.Images.SetKeyName(0, "FolderClose.png")
        Me.FolderImages.Images.SetKeyName(1, "FolderOpen.png")
        Me.FolderImages.Images.SetKeyName(2, "file.png")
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
        Me.pnlBar.Size = New System.Drawing.Size(1000, 27)
        Me.pnlBar.TabIndex = 18
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(961, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Wizard: Step 4"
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
        Me.btnExit.Location = New System.Drawing.Point(961, 0)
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
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.SteelBlue
        Me.btnSave.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Location = New System.Drawing.Point(179, 342)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(115, 32)
        Me.btnSave.TabIndex = 48
        Me.btnSave.Text = "Save data"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'frmWizardSt4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(1000, 600)
        Me.Name = "frmWizardSt4"
        Me.Text = "Printing Label"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.nmrAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nmrPages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nmrStart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblWherePrinted As System.Windows.Forms.Label
    Friend WithEvents pnlPage As System.Windows.Forms.Panel
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
    Friend WithEvents pnlResize As System.Windows.Forms.Panel
    Friend WithEvents RszTmr As System.Windows.Forms.Timer
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents FolderImages As System.Windows.Forms.ImageList
    Friend WithEvents lblPageNav As System.Windows.Forms.Label
    Friend WithEvents btnPrevPage As System.Windows.Forms.Button
    Friend WithEvents lblAmount As System.Windows.Forms.Label
    Friend WithEvents nmrAmount As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnNextPage As System.Windows.Forms.Button
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents nmrStart As System.Windows.Forms.NumericUpDown
    Friend WithEvents nmrPages As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPages As System.Windows.Forms.Label
    Friend WithEvents btnBack As Button
    Friend WithEvents btnSave As Button
End Class
