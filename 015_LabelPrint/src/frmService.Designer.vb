<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmService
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
        Me.grpServiceCodes = New System.Windows.Forms.GroupBox()
        Me.txtResetCode = New System.Windows.Forms.TextBox()
        Me.lblResetCode = New System.Windows.Forms.Label()
        Me.txtContractCode = New System.Windows.Forms.TextBox()
        Me.lblContractCode = New System.Windows.Forms.Label()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpServiceCodes.SuspendLayout()
        Me.pnlBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpServiceCodes
        '
        Me.grpServiceCodes.Controls.Add(Me.txtResetCode)
        Me.grpServiceCodes.Controls.Add(Me.lblResetCode)
        Me.grpServiceCodes.Controls.Add(Me.txtContractCode)
        Me.grpServiceCodes.Controls.Add(Me.lblContractCode)
        Me.grpServiceCodes.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpServiceCodes.ForeColor = System.Drawing.Color.SteelBlue
        Me.grpServiceCodes.Location = New System.Drawing.Point(14, 51)
        Me.grpServiceCodes.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.grpServiceCodes.Name = "grpServiceCodes"
        Me.grpServiceCodes.Padding = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.grpServiceCodes.Size = New System.Drawing.Size(376, 117)
        Me.grpServiceCodes.TabIndex = 15
        Me.grpServiceCodes.TabStop = False
        Me.grpServiceCodes.Text = "Service Codes"
        '
        'txtResetCode
        '
        Me.txtResetCode.BackColor = System.Drawing.Color.SteelBlue
        Me.txtResetCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtResetCode.ForeColor = System.Drawing.Color.White
        Me.txtResetCode.Location = New System.Drawing.Point(164, 69)
        Me.txtResetCode.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.txtResetCode.Name = "txtResetCode"
        Me.txtResetCode.Size = New System.Drawing.Size(189, 26)
        Me.txtResetCode.TabIndex = 14
        '
        'lblResetCode
        '
        Me.lblResetCode.AutoSize = True
        Me.lblResetCode.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResetCode.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblResetCode.Location = New System.Drawing.Point(12, 71)
        Me.lblResetCode.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblResetCode.Name = "lblResetCode"
        Me.lblResetCode.Size = New System.Drawing.Size(138, 18)
        Me.lblResetCode.TabIndex = 6
        Me.lblResetCode.Text = "Technical Reset Code"
        '
        'txtContractCode
        '
        Me.txtContractCode.BackColor = System.Drawing.Color.SteelBlue
        Me.txtContractCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtContractCode.ForeColor = System.Drawing.Color.White
        Me.txtContractCode.Location = New System.Drawing.Point(164, 31)
        Me.txtContractCode.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.txtContractCode.Name = "txtContractCode"
        Me.txtContractCode.Size = New System.Drawing.Size(189, 26)
        Me.txtContractCode.TabIndex = 13
        '
        'lblContractCode
        '
        Me.lblContractCode.AutoSize = True
        Me.lblContractCode.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblContractCode.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblContractCode.Location = New System.Drawing.Point(11, 33)
        Me.lblContractCode.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblContractCode.Name = "lblContractCode"
        Me.lblContractCode.Size = New System.Drawing.Size(143, 18)
        Me.lblContractCode.TabIndex = 4
        Me.lblContractCode.Text = "Service Contract Code"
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
        Me.pnlBar.Size = New System.Drawing.Size(413, 27)
        Me.pnlBar.TabIndex = 17
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(374, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Service"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.Firebrick
        Me.btnExit.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnExit.FlatAppearance.BorderSize = 0
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.ForeColor = System.Drawing.Color.White
        Me.btnExit.Image = Global.LabelPrint.My.Resources.Resources.close_icon_white
        Me.btnExit.Location = New System.Drawing.Point(374, 0)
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
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.Color.SteelBlue
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.ForeColor = System.Drawing.Color.White
        Me.btnOk.Location = New System.Drawing.Point(114, 177)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 35)
        Me.btnOk.TabIndex = 18
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnCancel.Location = New System.Drawing.Point(195, 177)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 35)
        Me.btnCancel.TabIndex = 19
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmService
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(413, 223)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.grpServiceCodes)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmService"
        Me.Text = "frmService"
        Me.grpServiceCodes.ResumeLayout(False)
        Me.grpServiceCodes.PerformLayout()
        Me.pnlBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpServiceCodes As System.Windows.Forms.GroupBox
    Friend WithEvents txtResetCode As System.Windows.Forms.TextBox
    Friend WithEvents lblResetCode As System.Windows.Forms.Label
    Friend WithEvents txtContractCode As System.Windows.Forms.TextBox
    Friend WithEvents lblContractCode As System.Windows.Forms.Label
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
