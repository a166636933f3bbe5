<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMessagebox
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnButton1 = New System.Windows.Forms.Button()
        Me.btnButton2 = New System.Windows.Forms.Button()
        Me.btnButton3 = New System.Windows.Forms.Button()
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.lblText = New System.Windows.Forms.Label()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBar.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.pnlBar.Size = New System.Drawing.Size(418, 27)
        Me.pnlBar.TabIndex = 18
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(366, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "MessageboxText"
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
        Me.btnExit.Location = New System.Drawing.Point(366, 0)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(52, 27)
        Me.btnExit.TabIndex = 0
        Me.btnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'btnButton1
        '
        Me.btnButton1.BackColor = System.Drawing.Color.SteelBlue
        Me.btnButton1.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnButton1.ForeColor = System.Drawing.Color.White
        Me.btnButton1.Location = New System.Drawing.Point(50, 165)
        Me.btnButton1.Margin = New System.Windows.Forms.Padding(4)
        Me.btnButton1.Name = "btnButton1"
        Me.btnButton1.Size = New System.Drawing.Size(100, 32)
        Me.btnButton1.TabIndex = 20
        Me.btnButton1.Text = "OK"
        Me.btnButton1.UseVisualStyleBackColor = False
        '
        'btnButton2
        '
        Me.btnButton2.BackColor = System.Drawing.Color.SteelBlue
        Me.btnButton2.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnButton2.ForeColor = System.Drawing.Color.White
        Me.btnButton2.Location = New System.Drawing.Point(158, 165)
        Me.btnButton2.Margin = New System.Windows.Forms.Padding(4)
        Me.btnButton2.Name = "btnButton2"
        Me.btnButton2.Size = New System.Drawing.Size(100, 32)
        Me.btnButton2.TabIndex = 21
        Me.btnButton2.Text = "Cancel"
        Me.btnButton2.UseVisualStyleBackColor = False
        Me.btnButton2.Visible = False
        '
        'btnButton3
        '
        Me.btnButton3.BackColor = System.Drawing.Color.SteelBlue
        Me.btnButton3.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnButton3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnButton3.ForeColor = System.Drawing.Color.White
        Me.btnButton3.Location = New System.Drawing.Point(266, 165)
        Me.btnButton3.Margin = New System.Windows.Forms.Padding(4)
        Me.btnButton3.Name = "btnButton3"
        Me.btnButton3.Size = New System.Drawing.Size(100, 32)
        Me.btnButton3.TabIndex = 22
        Me.btnButton3.Text = "Button1"
        Me.btnButton3.UseVisualStyleBackColor = False
        Me.btnButton3.Visible = False
        '
        'pbIcon
        '
        Me.pbIcon.Location = New System.Drawing.Point(16, 54)
        Me.pbIcon.Margin = New System.Windows.Forms.Padding(4)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(30, 30)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbIcon.TabIndex = 19
        Me.pbIcon.TabStop = False
        '
        'lblText
        '
        Me.lblText.Location = New System.Drawing.Point(73, 54)
        Me.lblText.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(293, 95)
        Me.lblText.TabIndex = 23
        Me.lblText.Text = "MessageboxText over here"
        '
        'MoveTmr
        '
        Me.MoveTmr.Interval = 1
        '
        'frmMessagebox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Lavender
        Me.ClientSize = New System.Drawing.Size(418, 210)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.btnButton3)
        Me.Controls.Add(Me.btnButton2)
        Me.Controls.Add(Me.btnButton1)
        Me.Controls.Add(Me.pbIcon)
        Me.Controls.Add(Me.pnlBar)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmMessagebox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmMessagebox"
        Me.pnlBar.ResumeLayout(False)
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlBar As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents btnExit As Button
    Friend WithEvents pbIcon As PictureBox
    Friend WithEvents btnButton1 As Button
    Friend WithEvents btnButton2 As Button
    Friend WithEvents btnButton3 As Button
    Friend WithEvents lblText As Label
    Friend WithEvents MoveTmr As Timer
End Class
