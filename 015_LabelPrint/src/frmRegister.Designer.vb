<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegister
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRegister))
        Me.lblWelcome = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.grpOptional = New System.Windows.Forms.GroupBox()
        Me.txtMobile = New System.Windows.Forms.TextBox()
        Me.lblMobile = New System.Windows.Forms.Label()
        Me.txtCountryRegion = New System.Windows.Forms.TextBox()
        Me.lblCountryRegion = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.txtFax = New System.Windows.Forms.TextBox()
        Me.lblFax = New System.Windows.Forms.Label()
        Me.txtZipCode = New System.Windows.Forms.TextBox()
        Me.lblZip = New System.Windows.Forms.Label()
        Me.lblNumber = New System.Windows.Forms.Label()
        Me.txtNumber = New System.Windows.Forms.TextBox()
        Me.lblTelephone = New System.Windows.Forms.Label()
        Me.txtTelephone = New System.Windows.Forms.TextBox()
        Me.txtStateProvince = New System.Windows.Forms.TextBox()
        Me.lblStateProvince = New System.Windows.Forms.Label()
        Me.txtStreet = New System.Windows.Forms.TextBox()
        Me.lblStreet = New System.Windows.Forms.Label()
        Me.lbltittle = New System.Windows.Forms.Label()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnEmail = New System.Windows.Forms.Button()
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.dlgPrintPreview = New System.Windows.Forms.PrintPreviewDialog()
        Me.epErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnActivate = New System.Windows.Forms.Button()
        Me.lblcomputername = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtCompanyName = New System.Windows.Forms.TextBox()
        Me.lblCompanyName = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.printDoc = New System.Drawing.Printing.PrintDocument()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnMinimize = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.grpOptional.SuspendLayout()
        Me.pnlBar.SuspendLayout()
        CType(Me.epErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblWelcome
        '
        Me.lblWelcome.AutoSize = True
        Me.lblWelcome.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWelcome.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblWelcome.Location = New System.Drawing.Point(16, 61)
        Me.lblWelcome.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWelcome.MaximumSize = New System.Drawing.Size(733, 692)
        Me.lblWelcome.Name = "lblWelcome"
        Me.lblWelcome.Size = New System.Drawing.Size(12, 18)
        Me.lblWelcome.TabIndex = 0
        Me.lblWelcome.Text = "."
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(1123, 639)
        Me.ShapeContainer1.TabIndex = 7
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.BorderColor = System.Drawing.Color.SteelBlue
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 0
        Me.LineShape1.X2 = 1125
        Me.LineShape1.Y1 = 224
        Me.LineShape1.Y2 = 224
        '
        'grpOptional
        '
        Me.grpOptional.Controls.Add(Me.txtMobile)
        Me.grpOptional.Controls.Add(Me.lblMobile)
        Me.grpOptional.Controls.Add(Me.txtCountryRegion)
        Me.grpOptional.Controls.Add(Me.lblCountryRegion)
        Me.grpOptional.Controls.Add(Me.txtCity)
        Me.grpOptional.Controls.Add(Me.lblCity)
        Me.grpOptional.Controls.Add(Me.txtFax)
        Me.grpOptional.Controls.Add(Me.lblFax)
        Me.grpOptional.Controls.Add(Me.txtZipCode)
        Me.grpOptional.Controls.Add(Me.lblZip)
        Me.grpOptional.Controls.Add(Me.lblNumber)
        Me.grpOptional.Controls.Add(Me.txtNumber)
        Me.grpOptional.Controls.Add(Me.lblTelephone)
        Me.grpOptional.Controls.Add(Me.txtTelephone)
        Me.grpOptional.Controls.Add(Me.txtStateProvince)
        Me.grpOptional.Controls.Add(Me.lblStateProvince)
        Me.grpOptional.Controls.Add(Me.txtStreet)
        Me.grpOptional.Controls.Add(Me.lblStreet)
        Me.grpOptional.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOptional.ForeColor = System.Drawing.Color.SteelBlue
        Me.grpOptional.Location = New System.Drawing.Point(17, 347)
        Me.grpOptional.Margin = New System.Windows.Forms.Padding(4)
        Me.grpOptional.Name = "grpOptional"
        Me.grpOptional.Padding = New System.Windows.Forms.Padding(4)
        Me.grpOptional.Size = New System.Drawing.Size(1074, 232)
        Me.grpOptional.TabIndex = 8
        Me.grpOptional.TabStop = False
        Me.grpOptional.Text = "Optional"
        '
        'txtMobile
        '
        Me.txtMobile.BackColor = System.Drawing.Color.SteelBlue
        Me.txtMobile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMobile.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMobile.ForeColor = System.Drawing.Color.White
        Me.txtMobile.Location = New System.Drawing.Point(819, 60)
        Me.txtMobile.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(212, 26)
        Me.txtMobile.TabIndex = 10
        '
        'lblMobile
        '
        Me.lblMobile.AutoSize = True
        Me.lblMobile.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMobile.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblMobile.Location = New System.Drawing.Point(695, 64)
        Me.lblMobile.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMobile.Name = "lblMobile"
        Me.lblMobile.Size = New System.Drawing.Size(52, 18)
        Me.lblMobile.TabIndex = 22
        Me.lblMobile.Text = "Mobile"
        '
        'txtCountryRegion
        '
        Me.txtCountryRegion.BackColor = System.Drawing.Color.SteelBlue
        Me.txtCountryRegion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCountryRegion.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCountryRegion.ForeColor = System.Drawing.Color.White
        Me.txtCountryRegion.Location = New System.Drawing.Point(136, 198)
        Me.txtCountryRegion.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCountryRegion.Name = "txtCountryRegion"
        Me.txtCountryRegion.Size = New System.Drawing.Size(183, 26)
        Me.txtCountryRegion.TabIndex = 8
        '
        'lblCountryRegion
        '
        Me.lblCountryRegion.AutoSize = True
        Me.lblCountryRegion.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountryRegion.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblCountryRegion.Location = New System.Drawing.Point(8, 200)
        Me.lblCountryRegion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCountryRegion.Name = "lblCountryRegion"
        Me.lblCountryRegion.Size = New System.Drawing.Size(106, 18)
        Me.lblCountryRegion.TabIndex = 20
        Me.lblCountryRegion.Text = "Country/Region"
        '
        'txtCity
        '
        Me.txtCity.BackColor = System.Drawing.Color.SteelBlue
        Me.txtCity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCity.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCity.ForeColor = System.Drawing.Color.White
        Me.txtCity.Location = New System.Drawing.Point(136, 130)
        Me.txtCity.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(183, 26)
        Me.txtCity.TabIndex = 6
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCity.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblCity.Location = New System.Drawing.Point(9, 132)
        Me.lblCity.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(32, 18)
        Me.lblCity.TabIndex = 18
        Me.lblCity.Text = "City"
        '
        'txtFax
        '
        Me.txtFax.BackColor = System.Drawing.Color.SteelBlue
        Me.txtFax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFax.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFax.ForeColor = System.Drawing.Color.White
        Me.txtFax.Location = New System.Drawing.Point(819, 27)
        Me.txtFax.Margin = New System.Windows.Forms.Padding(4)
        Me.txtFax.Name = "txtFax"
        Me.txtFax.Size = New System.Drawing.Size(212, 26)
        Me.txtFax.TabIndex = 9
        '
        'lblFax
        '
        Me.lblFax.AutoSize = True
        Me.lblFax.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFax.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblFax.Location = New System.Drawing.Point(695, 30)
        Me.lblFax.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFax.Name = "lblFax"
        Me.lblFax.Size = New System.Drawing.Size(29, 18)
        Me.lblFax.TabIndex = 16
        Me.lblFax.Text = "Fax"
        '
        'txtZipCode
        '
        Me.txtZipCode.BackColor = System.Drawing.Color.SteelBlue
        Me.txtZipCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZipCode.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZipCode.ForeColor = System.Drawing.Color.White
        Me.txtZipCode.Location = New System.Drawing.Point(136, 96)
        Me.txtZipCode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtZipCode.Name = "txtZipCode"
        Me.txtZipCode.Size = New System.Drawing.Size(84, 26)
        Me.txtZipCode.TabIndex = 5
        '
        'lblZip
        '
        Me.lblZip.AutoSize = True
        Me.lblZip.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZip.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblZip.Location = New System.Drawing.Point(9, 100)
        Me.lblZip.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblZip.Name = "lblZip"
        Me.lblZip.Size = New System.Drawing.Size(62, 18)
        Me.lblZip.TabIndex = 14
        Me.lblZip.Text = "Zip Code"
        '
        'lblNumber
        '
        Me.lblNumber.AutoSize = True
        Me.lblNumber.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumber.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblNumber.Location = New System.Drawing.Point(8, 66)
        Me.lblNumber.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(59, 18)
        Me.lblNumber.TabIndex = 13
        Me.lblNumber.Text = "Number"
        '
        'txtNumber
        '
        Me.txtNumber.BackColor = System.Drawing.Color.SteelBlue
        Me.txtNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumber.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumber.ForeColor = System.Drawing.Color.White
        Me.txtNumber.Location = New System.Drawing.Point(136, 62)
        Me.txtNumber.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNumber.Name = "txtNumber"
        Me.txtNumber.Size = New System.Drawing.Size(40, 26)
        Me.txtNumber.TabIndex = 4
        '
        'lblTelephone
        '
        Me.lblTelephone.AutoSize = True
        Me.lblTelephone.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTelephone.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblTelephone.Location = New System.Drawing.Point(695, 94)
        Me.lblTelephone.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTelephone.Name = "lblTelephone"
        Me.lblTelephone.Size = New System.Drawing.Size(74, 18)
        Me.lblTelephone.TabIndex = 11
        Me.lblTelephone.Text = "Telephone"
        '
        'txtTelephone
        '
        Me.txtTelephone.BackColor = System.Drawing.Color.SteelBlue
        Me.txtTelephone.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTelephone.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTelephone.ForeColor = System.Drawing.Color.White
        Me.txtTelephone.Location = New System.Drawing.Point(819, 92)
        Me.txtTelephone.Margin = New System.Windows.Forms.Padding(4)
        Me.txtTelephone.Name = "txtTelephone"
        Me.txtTelephone.Size = New System.Drawing.Size(212, 26)
        Me.txtTelephone.TabIndex = 11
        '
        'txtStateProvince
        '
        Me.txtStateProvince.BackColor = System.Drawing.Color.SteelBlue
        Me.txtStateProvince.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStateProvince.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStateProvince.ForeColor = System.Drawing.Color.White
        Me.txtStateProvince.Location = New System.Drawing.Point(136, 164)
        Me.txtStateProvince.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStateProvince.Name = "txtStateProvince"
        Me.txtStateProvince.Size = New System.Drawing.Size(239, 26)
        Me.txtStateProvince.TabIndex = 7
        '
        'lblStateProvince
        '
        Me.lblStateProvince.AutoSize = True
        Me.lblStateProvince.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStateProvince.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblStateProvince.Location = New System.Drawing.Point(9, 166)
        Me.lblStateProvince.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStateProvince.Name = "lblStateProvince"
        Me.lblStateProvince.Size = New System.Drawing.Size(106, 18)
        Me.lblStateProvince.TabIndex = 8
        Me.lblStateProvince.Text = "State / Province"
        '
        'txtStreet
        '
        Me.txtStreet.BackColor = System.Drawing.Color.SteelBlue
        Me.txtStreet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStreet.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStreet.ForeColor = System.Drawing.Color.White
        Me.txtStreet.Location = New System.Drawing.Point(136, 28)
        Me.txtStreet.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStreet.Name = "txtStreet"
        Me.txtStreet.Size = New System.Drawing.Size(320, 26)
        Me.txtStreet.TabIndex = 3
        '
        'lblStreet
        '
        Me.lblStreet.AutoSize = True
        Me.lblStreet.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStreet.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblStreet.Location = New System.Drawing.Point(9, 30)
        Me.lblStreet.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStreet.Name = "lblStreet"
        Me.lblStreet.Size = New System.Drawing.Size(46, 18)
        Me.lblStreet.TabIndex = 6
        Me.lblStreet.Text = "Street"
        '
        'lbltittle
        '
        Me.lbltittle.AutoSize = True
        Me.lbltittle.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltittle.ForeColor = System.Drawing.Color.SteelBlue
        Me.lbltittle.Location = New System.Drawing.Point(16, 35)
        Me.lbltittle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbltittle.MaximumSize = New System.Drawing.Size(733, 692)
        Me.lbltittle.Name = "lbltittle"
        Me.lbltittle.Size = New System.Drawing.Size(263, 19)
        Me.lbltittle.TabIndex = 9
        Me.lbltittle.Text = "Welcome to the Label Print registration"
        '
        'btnPrint
        '
        Me.btnPrint.BackColor = System.Drawing.Color.Transparent
        Me.btnPrint.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrint.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnPrint.Location = New System.Drawing.Point(836, 595)
        Me.btnPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(120, 32)
        Me.btnPrint.TabIndex = 12
        Me.btnPrint.Text = "Print..."
        Me.btnPrint.UseVisualStyleBackColor = False
        '
        'btnEmail
        '
        Me.btnEmail.BackColor = System.Drawing.Color.Transparent
        Me.btnEmail.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnEmail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEmail.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEmail.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnEmail.Location = New System.Drawing.Point(971, 595)
        Me.btnEmail.Margin = New System.Windows.Forms.Padding(4)
        Me.btnEmail.Name = "btnEmail"
        Me.btnEmail.Size = New System.Drawing.Size(120, 32)
        Me.btnEmail.TabIndex = 13
        Me.btnEmail.Text = "Email"
        Me.btnEmail.UseVisualStyleBackColor = False
        '
        'dlgPrint
        '
        Me.dlgPrint.UseEXDialog = True
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.SteelBlue
        Me.btnExit.CausesValidation = False
        Me.btnExit.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.ForeColor = System.Drawing.Color.White
        Me.btnExit.Location = New System.Drawing.Point(20, 595)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(120, 32)
        Me.btnExit.TabIndex = 15
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'pnlBar
        '
        Me.pnlBar.BackColor = System.Drawing.Color.RoyalBlue
        Me.pnlBar.Controls.Add(Me.lblTitle)
        Me.pnlBar.Controls.Add(Me.btnMinimize)
        Me.pnlBar.Controls.Add(Me.btnClose)
        Me.pnlBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBar.ForeColor = System.Drawing.Color.White
        Me.pnlBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlBar.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlBar.Name = "pnlBar"
        Me.pnlBar.Size = New System.Drawing.Size(1123, 27)
        Me.pnlBar.TabIndex = 17
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1045, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Label Print Registration"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MoveTmr
        '
        Me.MoveTmr.Interval = 1
        '
        'dlgPrintPreview
        '
        Me.dlgPrintPreview.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.dlgPrintPreview.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.dlgPrintPreview.ClientSize = New System.Drawing.Size(400, 300)
        Me.dlgPrintPreview.Enabled = True
        Me.dlgPrintPreview.Icon = CType(resources.GetObject("dlgPrintPreview.Icon"), System.Drawing.Icon)
        Me.dlgPrintPreview.Name = "dlgPrintPreview"
        Me.dlgPrintPreview.Visible = False
        '
        'epErrorProvider
        '
        Me.epErrorProvider.ContainerControl = Me
        '
        'btnActivate
        '
        Me.btnActivate.BackColor = System.Drawing.Color.Transparent
        Me.btnActivate.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnActivate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnActivate.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnActivate.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnActivate.Location = New System.Drawing.Point(148, 595)
        Me.btnActivate.Margin = New System.Windows.Forms.Padding(4)
        Me.btnActivate.Name = "btnActivate"
        Me.btnActivate.Size = New System.Drawing.Size(120, 32)
        Me.btnActivate.TabIndex = 16
        Me.btnActivate.Text = "Activate"
        Me.btnActivate.UseVisualStyleBackColor = False
        '
        'lblcomputername
        '
        Me.lblcomputername.AutoSize = True
        Me.lblcomputername.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcomputername.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblcomputername.Location = New System.Drawing.Point(485, 602)
        Me.lblcomputername.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblcomputername.Name = "lblcomputername"
        Me.lblcomputername.Size = New System.Drawing.Size(105, 18)
        Me.lblcomputername.TabIndex = 19
        Me.lblcomputername.Text = "Computername"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtCompanyName)
        Me.GroupBox1.Controls.Add(Me.lblCompanyName)
        Me.GroupBox1.Controls.Add(Me.txtEmail)
        Me.GroupBox1.Controls.Add(Me.lblName)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Controls.Add(Me.lblEmail)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.SteelBlue
        Me.GroupBox1.Location = New System.Drawing.Point(58, 230)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(898, 117)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        '
        'txtCompanyName
        '
        Me.txtCompanyName.BackColor = System.Drawing.Color.SteelBlue
        Me.txtCompanyName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCompanyName.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCompanyName.ForeColor = System.Drawing.Color.White
        Me.txtCompanyName.Location = New System.Drawing.Point(146, 75)
        Me.txtCompanyName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Size = New System.Drawing.Size(291, 26)
        Me.txtCompanyName.TabIndex = 2
        '
        'lblCompanyName
        '
        Me.lblCompanyName.AutoSize = True
        Me.lblCompanyName.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompanyName.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblCompanyName.Location = New System.Drawing.Point(18, 78)
        Me.lblCompanyName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCompanyName.Name = "lblCompanyName"
        Me.lblCompanyName.Size = New System.Drawing.Size(106, 18)
        Me.lblCompanyName.TabIndex = 7
        Me.lblCompanyName.Text = "Company Name"
        '
        'txtEmail
        '
        Me.txtEmail.BackColor = System.Drawing.Color.SteelBlue
        Me.txtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmail.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEmail.ForeColor = System.Drawing.Color.White
        Me.txtEmail.Location = New System.Drawing.Point(587, 27)
        Me.txtEmail.Margin = New System.Windows.Forms.Padding(4)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(241, 26)
        Me.txtEmail.TabIndex = 1
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblName.Location = New System.Drawing.Point(18, 30)
        Me.lblName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(45, 18)
        Me.lblName.TabIndex = 3
        Me.lblName.Text = "Name"
        '
        'txtName
        '
        Me.txtName.BackColor = System.Drawing.Color.SteelBlue
        Me.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtName.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtName.ForeColor = System.Drawing.Color.White
        Me.txtName.Location = New System.Drawing.Point(146, 27)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(291, 26)
        Me.txtName.TabIndex = 0
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblEmail.Location = New System.Drawing.Point(515, 30)
        Me.lblEmail.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(47, 18)
        Me.lblEmail.TabIndex = 5
        Me.lblEmail.Text = "E-mail"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Firebrick
        Me.btnClose.CausesValidation = False
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnClose.FlatAppearance.BorderSize = 0
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Image = My.Resources.Resources.close_icon_white
        Me.btnClose.Location = New System.Drawing.Point(1084, 0)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(39, 27)
        Me.btnClose.TabIndex = 0
        Me.btnClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnMinimize
        '
        Me.btnMinimize.BackColor = System.Drawing.Color.Transparent
        Me.btnMinimize.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnMinimize.FlatAppearance.BorderSize = 0
        Me.btnMinimize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMinimize.ForeColor = System.Drawing.Color.White
        Me.btnMinimize.Image = My.Resources.Resources.minimize
        Me.btnMinimize.Location = New System.Drawing.Point(1045, 0)
        Me.btnMinimize.Margin = New System.Windows.Forms.Padding(4)
        Me.btnMinimize.Name = "btnMinimize"
        Me.btnMinimize.Size = New System.Drawing.Size(39, 27)
        Me.btnMinimize.TabIndex = 2
        Me.btnMinimize.Text = "-"
        Me.btnMinimize.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.logo_big
        Me.PictureBox1.Location = New System.Drawing.Point(1021, 35)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(91, 62)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 16
        Me.PictureBox1.TabStop = False
        '
        'frmRegister
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Silver
        Me.CancelButton = Me.btnClose
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(1123, 639)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblcomputername)
        Me.Controls.Add(Me.btnActivate)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.pnlBar)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnEmail)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.lbltittle)
        Me.Controls.Add(Me.grpOptional)
        Me.Controls.Add(Me.lblWelcome)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(1123, 639)
        Me.Name = "frmRegister"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "Register"
        Me.grpOptional.ResumeLayout(False)
        Me.grpOptional.PerformLayout()
        Me.pnlBar.ResumeLayout(False)
        CType(Me.epErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents grpOptional As System.Windows.Forms.GroupBox
    Friend WithEvents txtCountryRegion As System.Windows.Forms.TextBox
    Friend WithEvents lblCountryRegion As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents txtZipCode As System.Windows.Forms.TextBox
    Friend WithEvents lblZip As System.Windows.Forms.Label
    Friend WithEvents lblNumber As System.Windows.Forms.Label
    Friend WithEvents txtNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtStateProvince As System.Windows.Forms.TextBox
    Friend WithEvents lblStateProvince As System.Windows.Forms.Label
    Friend WithEvents txtStreet As System.Windows.Forms.TextBox
    Friend WithEvents lblStreet As System.Windows.Forms.Label
    Friend WithEvents lbltittle As System.Windows.Forms.Label
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnEmail As System.Windows.Forms.Button
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnMinimize As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
    Friend WithEvents dlgPrintPreview As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents epErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents btnActivate As System.Windows.Forms.Button
    Friend WithEvents lblcomputername As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtMobile As TextBox
    Friend WithEvents lblMobile As Label
    Friend WithEvents txtFax As TextBox
    Friend WithEvents lblFax As Label
    Friend WithEvents lblTelephone As Label
    Friend WithEvents txtTelephone As TextBox
    Friend WithEvents txtCompanyName As TextBox
    Friend WithEvents lblCompanyName As Label
    Friend WithEvents printDoc As System.Drawing.Printing.PrintDocument
End Class
