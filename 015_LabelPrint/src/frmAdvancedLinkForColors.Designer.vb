<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdvancedLinkForColors
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.cboColorSet = New System.Windows.Forms.ComboBox
        Me.lblColorset = New System.Windows.Forms.Label
        Me.btnEdit = New System.Windows.Forms.Button
        Me.lblTextfield = New System.Windows.Forms.Label
        Me.cboColumn = New System.Windows.Forms.ComboBox
        Me.pnlBar = New System.Windows.Forms.Panel
        Me.lblTitle = New System.Windows.Forms.Label
        Me.btnExit = New System.Windows.Forms.Button
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OK_Button.BackColor = System.Drawing.Color.SteelBlue
        Me.OK_Button.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.OK_Button.Location = New System.Drawing.Point(111, 125)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(89, 32)
        Me.OK_Button.TabIndex = 2
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cancel_Button.ForeColor = System.Drawing.Color.SteelBlue
        Me.Cancel_Button.Location = New System.Drawing.Point(208, 125)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 32)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "Cancel"
        '
        'cboColorSet
        '
        Me.cboColorSet.BackColor = System.Drawing.Color.SteelBlue
        Me.cboColorSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColorSet.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboColorSet.ForeColor = System.Drawing.Color.White
        Me.cboColorSet.FormattingEnabled = True
        Me.cboColorSet.Items.AddRange(New Object() {"Standard", "Color Set 1", "Color Set 2", "Color Set 3", "Color Set 4", "Color Set 5", "Custom"})
        Me.cboColorSet.Location = New System.Drawing.Point(114, 80)
        Me.cboColorSet.Margin = New System.Windows.Forms.Padding(4)
        Me.cboColorSet.Name = "cboColorSet"
        Me.cboColorSet.Size = New System.Drawing.Size(160, 26)
        Me.cboColorSet.TabIndex = 4
        '
        'lblColorset
        '
        Me.lblColorset.AutoSize = True
        Me.lblColorset.Location = New System.Drawing.Point(17, 83)
        Me.lblColorset.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblColorset.Name = "lblColorset"
        Me.lblColorset.Size = New System.Drawing.Size(64, 18)
        Me.lblColorset.TabIndex = 5
        Me.lblColorset.Text = "Colorset:"
        '
        'btnEdit
        '
        Me.btnEdit.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEdit.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnEdit.Location = New System.Drawing.Point(301, 39)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(4)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(100, 32)
        Me.btnEdit.TabIndex = 6
        Me.btnEdit.Text = "Custom ..."
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'lblTextfield
        '
        Me.lblTextfield.AutoSize = True
        Me.lblTextfield.Location = New System.Drawing.Point(17, 46)
        Me.lblTextfield.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTextfield.Name = "lblTextfield"
        Me.lblTextfield.Size = New System.Drawing.Size(66, 18)
        Me.lblTextfield.TabIndex = 7
        Me.lblTextfield.Text = "Textfield:"
        '
        'cboColumn
        '
        Me.cboColumn.BackColor = System.Drawing.Color.SteelBlue
        Me.cboColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboColumn.ForeColor = System.Drawing.Color.White
        Me.cboColumn.FormattingEnabled = True
        Me.cboColumn.Location = New System.Drawing.Point(114, 42)
        Me.cboColumn.Margin = New System.Windows.Forms.Padding(4)
        Me.cboColumn.Name = "cboColumn"
        Me.cboColumn.Size = New System.Drawing.Size(160, 26)
        Me.cboColumn.TabIndex = 8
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
        Me.pnlBar.Size = New System.Drawing.Size(411, 27)
        Me.pnlBar.TabIndex = 19
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(368, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Advanced Link for Colors"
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
        Me.btnExit.Location = New System.Drawing.Point(368, 0)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(43, 27)
        Me.btnExit.TabIndex = 0
        Me.btnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'MoveTmr
        '
        Me.MoveTmr.Interval = 1
        '
        'frmAdvancedLinkForColors
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(411, 165)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.cboColumn)
        Me.Controls.Add(Me.lblTextfield)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.lblColorset)
        Me.Controls.Add(Me.cboColorSet)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdvancedLinkForColors"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAdvancedLinkForColors"
        Me.pnlBar.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents cboColorSet As System.Windows.Forms.ComboBox
    Friend WithEvents lblColorset As System.Windows.Forms.Label
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents lblTextfield As System.Windows.Forms.Label
    Friend WithEvents cboColumn As System.Windows.Forms.ComboBox
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
End Class
