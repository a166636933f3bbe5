<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.pnlTabStrip = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.btnWizardTab = New System.Windows.Forms.Button()
        Me.btnHelpTab = New System.Windows.Forms.Button()
        Me.btnToolsTab = New System.Windows.Forms.Button()
        Me.btnFileTab = New System.Windows.Forms.Button()
        Me.pnlHelp = New System.Windows.Forms.Panel()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.btnLicense = New System.Windows.Forms.Button()
        Me.btnMailUs = New System.Windows.Forms.Button()
        Me.btnWeb = New System.Windows.Forms.Button()
        Me.btnSupport = New System.Windows.Forms.Button()
        Me.pnlTools = New System.Windows.Forms.Panel()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.btnAlign = New System.Windows.Forms.Button()
        Me.btnManageFolders = New System.Windows.Forms.Button()
        Me.btnProperties = New System.Windows.Forms.Button()
        Me.btnMasterEditor = New System.Windows.Forms.Button()
        Me.pnlFile = New System.Windows.Forms.Panel()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.pnlBar = New System.Windows.Forms.Panel()
        Me.lblTitleDisabled = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnMinimize = New System.Windows.Forms.Button()
        Me.btnMaximize = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.MoveTmr = New System.Windows.Forms.Timer(Me.components)
        Me.RszTmr = New System.Windows.Forms.Timer(Me.components)
        Me.pnlResize = New System.Windows.Forms.Panel()
        Me.pnlTabStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHelp.SuspendLayout()
        Me.pnlTools.SuspendLayout()
        Me.pnlFile.SuspendLayout()
        Me.pnlBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTabStrip
        '
        Me.pnlTabStrip.BackColor = System.Drawing.Color.Gainsboro
        Me.pnlTabStrip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTabStrip.Controls.Add(Me.Panel1)
        Me.pnlTabStrip.Controls.Add(Me.pnlBar)
        Me.pnlTabStrip.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTabStrip.Location = New System.Drawing.Point(0, 0)
        Me.pnlTabStrip.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTabStrip.Name = "pnlTabStrip"
        Me.pnlTabStrip.Size = New System.Drawing.Size(1186, 126)
        Me.pnlTabStrip.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pbLogo)
        Me.Panel1.Controls.Add(Me.btnWizardTab)
        Me.Panel1.Controls.Add(Me.btnHelpTab)
        Me.Panel1.Controls.Add(Me.btnToolsTab)
        Me.Panel1.Controls.Add(Me.btnFileTab)
        Me.Panel1.Controls.Add(Me.pnlHelp)
        Me.Panel1.Controls.Add(Me.pnlTools)
        Me.Panel1.Controls.Add(Me.pnlFile)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 27)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1184, 97)
        Me.Panel1.TabIndex = 20
        '
        'pbLogo
        '
        Me.pbLogo.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.pbLogo.BackColor = System.Drawing.Color.Transparent
        Me.pbLogo.Image = Global.LabelPrint.My.Resources.Resources.logo2
        Me.pbLogo.Location = New System.Drawing.Point(1123, 0)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(59, 40)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbLogo.TabIndex = 8
        Me.pbLogo.TabStop = False
        '
        'btnWizardTab
        '
        Me.btnWizardTab.BackColor = System.Drawing.Color.SteelBlue
        Me.btnWizardTab.FlatAppearance.BorderSize = 0
        Me.btnWizardTab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnWizardTab.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWizardTab.ForeColor = System.Drawing.Color.White
        Me.btnWizardTab.Location = New System.Drawing.Point(237, 10)
        Me.btnWizardTab.Name = "btnWizardTab"
        Me.btnWizardTab.Size = New System.Drawing.Size(75, 30)
        Me.btnWizardTab.TabIndex = 7
        Me.btnWizardTab.Text = "Wizard"
        Me.btnWizardTab.UseVisualStyleBackColor = False
        '
        'btnHelpTab
        '
        Me.btnHelpTab.BackColor = System.Drawing.Color.SteelBlue
        Me.btnHelpTab.FlatAppearance.BorderSize = 0
        Me.btnHelpTab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHelpTab.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelpTab.ForeColor = System.Drawing.Color.White
        Me.btnHelpTab.Location = New System.Drawing.Point(159, 10)
        Me.btnHelpTab.Name = "btnHelpTab"
        Me.btnHelpTab.Size = New System.Drawing.Size(75, 30)
        Me.btnHelpTab.TabIndex = 6
        Me.btnHelpTab.Text = "Help"
        Me.btnHelpTab.UseVisualStyleBackColor = False
        '
        'btnToolsTab
        '
        Me.btnToolsTab.BackColor = System.Drawing.Color.SteelBlue
        Me.btnToolsTab.FlatAppearance.BorderSize = 0
        Me.btnToolsTab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToolsTab.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnToolsTab.ForeColor = System.Drawing.Color.White
        Me.btnToolsTab.Location = New System.Drawing.Point(81, 10)
        Me.btnToolsTab.Name = "btnToolsTab"
        Me.btnToolsTab.Size = New System.Drawing.Size(75, 30)
        Me.btnToolsTab.TabIndex = 5
        Me.btnToolsTab.Text = "Tools"
        Me.btnToolsTab.UseVisualStyleBackColor = False
        '
        'btnFileTab
        '
        Me.btnFileTab.BackColor = System.Drawing.Color.SteelBlue
        Me.btnFileTab.FlatAppearance.BorderSize = 0
        Me.btnFileTab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFileTab.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFileTab.ForeColor = System.Drawing.Color.White
        Me.btnFileTab.Location = New System.Drawing.Point(3, 10)
        Me.btnFileTab.Name = "btnFileTab"
        Me.btnFileTab.Size = New System.Drawing.Size(75, 30)
        Me.btnFileTab.TabIndex = 4
        Me.btnFileTab.Text = "File"
        Me.btnFileTab.UseVisualStyleBackColor = False
        '
        'pnlHelp
        '
        Me.pnlHelp.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlHelp.Controls.Add(Me.btnHelp)
        Me.pnlHelp.Controls.Add(Me.btnAbout)
        Me.pnlHelp.Controls.Add(Me.btnLicense)
        Me.pnlHelp.Controls.Add(Me.btnMailUs)
        Me.pnlHelp.Controls.Add(Me.btnWeb)
        Me.pnlHelp.Controls.Add(Me.btnSupport)
        Me.pnlHelp.Location = New System.Drawing.Point(2, 40)
        Me.pnlHelp.Name = "pnlHelp"
        Me.pnlHelp.Size = New System.Drawing.Size(1184, 55)
        Me.pnlHelp.TabIndex = 2
        '
        'btnHelp
        '
        Me.btnHelp.BackColor = System.Drawing.Color.Transparent
        Me.btnHelp.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnHelp.FlatAppearance.BorderSize = 2
        Me.btnHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHelp.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnHelp.Location = New System.Drawing.Point(3, 3)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(131, 47)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'btnAbout
        '
        Me.btnAbout.BackColor = System.Drawing.Color.Transparent
        Me.btnAbout.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnAbout.FlatAppearance.BorderSize = 2
        Me.btnAbout.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnAbout.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAbout.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnAbout.Location = New System.Drawing.Point(140, 3)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(131, 47)
        Me.btnAbout.TabIndex = 3
        Me.btnAbout.Text = "About"
        Me.btnAbout.UseVisualStyleBackColor = False
        '
        'btnLicense
        '
        Me.btnLicense.BackColor = System.Drawing.Color.Transparent
        Me.btnLicense.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnLicense.FlatAppearance.BorderSize = 2
        Me.btnLicense.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnLicense.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLicense.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnLicense.Location = New System.Drawing.Point(687, 3)
        Me.btnLicense.Name = "btnLicense"
        Me.btnLicense.Size = New System.Drawing.Size(131, 47)
        Me.btnLicense.TabIndex = 9
        Me.btnLicense.Text = "Check License"
        Me.btnLicense.UseVisualStyleBackColor = False
        '
        'btnMailUs
        '
        Me.btnMailUs.BackColor = System.Drawing.Color.Transparent
        Me.btnMailUs.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnMailUs.FlatAppearance.BorderSize = 2
        Me.btnMailUs.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnMailUs.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMailUs.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnMailUs.Location = New System.Drawing.Point(276, 3)
        Me.btnMailUs.Name = "btnMailUs"
        Me.btnMailUs.Size = New System.Drawing.Size(131, 47)
        Me.btnMailUs.TabIndex = 4
        Me.btnMailUs.Text = "Mail Us"
        Me.btnMailUs.UseVisualStyleBackColor = False
        '
        'btnWeb
        '
        Me.btnWeb.BackColor = System.Drawing.Color.Transparent
        Me.btnWeb.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnWeb.FlatAppearance.BorderSize = 2
        Me.btnWeb.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnWeb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnWeb.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnWeb.Location = New System.Drawing.Point(413, 3)
        Me.btnWeb.Name = "btnWeb"
        Me.btnWeb.Size = New System.Drawing.Size(131, 47)
        Me.btnWeb.TabIndex = 5
        Me.btnWeb.Text = "Web"
        Me.btnWeb.UseVisualStyleBackColor = False
        '
        'btnSupport
        '
        Me.btnSupport.BackColor = System.Drawing.Color.Transparent
        Me.btnSupport.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnSupport.FlatAppearance.BorderSize = 2
        Me.btnSupport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnSupport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSupport.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnSupport.Location = New System.Drawing.Point(550, 3)
        Me.btnSupport.Name = "btnSupport"
        Me.btnSupport.Size = New System.Drawing.Size(131, 47)
        Me.btnSupport.TabIndex = 6
        Me.btnSupport.Text = "Online Support"
        Me.btnSupport.UseVisualStyleBackColor = False
        '
        'pnlTools
        '
        Me.pnlTools.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlTools.Controls.Add(Me.btnRegister)
        Me.pnlTools.Controls.Add(Me.btnAlign)
        Me.pnlTools.Controls.Add(Me.btnManageFolders)
        Me.pnlTools.Controls.Add(Me.btnProperties)
        Me.pnlTools.Controls.Add(Me.btnMasterEditor)
        Me.pnlTools.Location = New System.Drawing.Point(0, 40)
        Me.pnlTools.Name = "pnlTools"
        Me.pnlTools.Size = New System.Drawing.Size(1184, 55)
        Me.pnlTools.TabIndex = 1
        '
        'btnRegister
        '
        Me.btnRegister.BackColor = System.Drawing.Color.Transparent
        Me.btnRegister.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnRegister.FlatAppearance.BorderSize = 2
        Me.btnRegister.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnRegister.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRegister.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnRegister.Location = New System.Drawing.Point(3, 3)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(131, 47)
        Me.btnRegister.TabIndex = 1
        Me.btnRegister.Text = "Register"
        Me.btnRegister.UseVisualStyleBackColor = False
        '
        'btnAlign
        '
        Me.btnAlign.BackColor = System.Drawing.Color.Transparent
        Me.btnAlign.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnAlign.FlatAppearance.BorderSize = 2
        Me.btnAlign.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnAlign.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAlign.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnAlign.Location = New System.Drawing.Point(141, 3)
        Me.btnAlign.Name = "btnAlign"
        Me.btnAlign.Size = New System.Drawing.Size(131, 47)
        Me.btnAlign.TabIndex = 4
        Me.btnAlign.Text = "Align Printers"
        Me.btnAlign.UseVisualStyleBackColor = False
        '
        'btnManageFolders
        '
        Me.btnManageFolders.BackColor = System.Drawing.Color.Transparent
        Me.btnManageFolders.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnManageFolders.FlatAppearance.BorderSize = 2
        Me.btnManageFolders.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnManageFolders.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnManageFolders.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnManageFolders.Location = New System.Drawing.Point(281, 3)
        Me.btnManageFolders.Name = "btnManageFolders"
        Me.btnManageFolders.Size = New System.Drawing.Size(131, 47)
        Me.btnManageFolders.TabIndex = 2
        Me.btnManageFolders.Text = "Manage Folders"
        Me.btnManageFolders.UseVisualStyleBackColor = False
        '
        'btnProperties
        '
        Me.btnProperties.BackColor = System.Drawing.Color.Transparent
        Me.btnProperties.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnProperties.FlatAppearance.BorderSize = 2
        Me.btnProperties.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnProperties.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProperties.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnProperties.Location = New System.Drawing.Point(418, 3)
        Me.btnProperties.Name = "btnProperties"
        Me.btnProperties.Size = New System.Drawing.Size(131, 47)
        Me.btnProperties.TabIndex = 3
        Me.btnProperties.Text = "Settings"
        Me.btnProperties.UseVisualStyleBackColor = False
        '
        'btnMasterEditor
        '
        Me.btnMasterEditor.BackColor = System.Drawing.Color.Transparent
        Me.btnMasterEditor.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnMasterEditor.FlatAppearance.BorderSize = 2
        Me.btnMasterEditor.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnMasterEditor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMasterEditor.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnMasterEditor.Location = New System.Drawing.Point(555, 3)
        Me.btnMasterEditor.Name = "btnMasterEditor"
        Me.btnMasterEditor.Size = New System.Drawing.Size(131, 47)
        Me.btnMasterEditor.TabIndex = 7
        Me.btnMasterEditor.Text = "Master Editor"
        Me.btnMasterEditor.UseVisualStyleBackColor = False
        '
        'pnlFile
        '
        Me.pnlFile.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFile.Controls.Add(Me.btnNew)
        Me.pnlFile.Controls.Add(Me.btnOpen)
        Me.pnlFile.Controls.Add(Me.btnQuit)
        Me.pnlFile.Location = New System.Drawing.Point(0, 40)
        Me.pnlFile.Name = "pnlFile"
        Me.pnlFile.Size = New System.Drawing.Size(1184, 55)
        Me.pnlFile.TabIndex = 0
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.Color.Transparent
        Me.btnNew.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnNew.FlatAppearance.BorderSize = 2
        Me.btnNew.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNew.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnNew.Location = New System.Drawing.Point(4, 3)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(131, 47)
        Me.btnNew.TabIndex = 0
        Me.btnNew.Text = "New"
        Me.btnNew.UseVisualStyleBackColor = False
        '
        'btnOpen
        '
        Me.btnOpen.BackColor = System.Drawing.Color.Transparent
        Me.btnOpen.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnOpen.FlatAppearance.BorderSize = 2
        Me.btnOpen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnOpen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpen.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnOpen.Location = New System.Drawing.Point(141, 3)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(131, 47)
        Me.btnOpen.TabIndex = 1
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = False
        '
        'btnQuit
        '
        Me.btnQuit.BackColor = System.Drawing.Color.Transparent
        Me.btnQuit.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.btnQuit.FlatAppearance.BorderSize = 2
        Me.btnQuit.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnQuit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnQuit.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnQuit.Location = New System.Drawing.Point(280, 3)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(131, 48)
        Me.btnQuit.TabIndex = 3
        Me.btnQuit.Text = "Quit Program"
        Me.btnQuit.UseVisualStyleBackColor = False
        '
        'pnlBar
        '
        Me.pnlBar.BackColor = System.Drawing.Color.RoyalBlue
        Me.pnlBar.Controls.Add(Me.lblTitleDisabled)
        Me.pnlBar.Controls.Add(Me.lblTitle)
        Me.pnlBar.Controls.Add(Me.btnMinimize)
        Me.pnlBar.Controls.Add(Me.btnMaximize)
        Me.pnlBar.Controls.Add(Me.btnClose)
        Me.pnlBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBar.ForeColor = System.Drawing.Color.White
        Me.pnlBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlBar.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlBar.Name = "pnlBar"
        Me.pnlBar.Size = New System.Drawing.Size(1184, 27)
        Me.pnlBar.TabIndex = 19
        '
        'lblTitleDisabled
        '
        Me.lblTitleDisabled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitleDisabled.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitleDisabled.Location = New System.Drawing.Point(0, 0)
        Me.lblTitleDisabled.Name = "lblTitleDisabled"
        Me.lblTitleDisabled.Size = New System.Drawing.Size(1067, 27)
        Me.lblTitleDisabled.TabIndex = 5
        Me.lblTitleDisabled.Text = "Lorroren Label Print - Maximized"
        Me.lblTitleDisabled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTitleDisabled.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1067, 27)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Lorroren Label Print"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnMinimize
        '
        Me.btnMinimize.BackColor = System.Drawing.Color.Transparent
        Me.btnMinimize.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnMinimize.FlatAppearance.BorderSize = 0
        Me.btnMinimize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMinimize.ForeColor = System.Drawing.Color.White
        Me.btnMinimize.Image = Global.LabelPrint.My.Resources.Resources.minimize
        Me.btnMinimize.Location = New System.Drawing.Point(1067, 0)
        Me.btnMinimize.Margin = New System.Windows.Forms.Padding(4)
        Me.btnMinimize.Name = "btnMinimize"
        Me.btnMinimize.Size = New System.Drawing.Size(39, 27)
        Me.btnMinimize.TabIndex = 2
        Me.btnMinimize.Text = "-"
        Me.btnMinimize.UseVisualStyleBackColor = False
        '
        'btnMaximize
        '
        Me.btnMaximize.BackColor = System.Drawing.Color.Transparent
        Me.btnMaximize.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnMaximize.FlatAppearance.BorderSize = 0
        Me.btnMaximize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMaximize.ForeColor = System.Drawing.Color.White
        Me.btnMaximize.Image = Global.LabelPrint.My.Resources.Resources.maximize
        Me.btnMaximize.Location = New System.Drawing.Point(1106, 0)
        Me.btnMaximize.Margin = New System.Windows.Forms.Padding(4)
        Me.btnMaximize.Name = "btnMaximize"
        Me.btnMaximize.Size = New System.Drawing.Size(39, 27)
        Me.btnMaximize.TabIndex = 4
        Me.btnMaximize.Text = "-"
        Me.btnMaximize.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Firebrick
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnClose.FlatAppearance.BorderSize = 0
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Image = Global.LabelPrint.My.Resources.Resources.close_icon_white
        Me.btnClose.Location = New System.Drawing.Point(1145, 0)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(39, 27)
        Me.btnClose.TabIndex = 0
        Me.btnClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnClose.UseVisualStyleBackColor = False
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
        Me.pnlResize.BackgroundImage = Global.LabelPrint.My.Resources.Resources.resize
        Me.pnlResize.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlResize.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.pnlResize.Location = New System.Drawing.Point(1171, 484)
        Me.pnlResize.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlResize.Name = "pnlResize"
        Me.pnlResize.Size = New System.Drawing.Size(15, 14)
        Me.pnlResize.TabIndex = 20
        Me.pnlResize.Visible = False
        '
        'frmMain
        '
        Me.BackColor = System.Drawing.Color.SteelBlue
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(1186, 499)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlResize)
        Me.Controls.Add(Me.pnlTabStrip)
        Me.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(400, 100)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Lorroren Label Print"
        Me.pnlTabStrip.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHelp.ResumeLayout(False)
        Me.pnlTools.ResumeLayout(False)
        Me.pnlFile.ResumeLayout(False)
        Me.pnlBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTabStrip As System.Windows.Forms.Panel
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnProperties As System.Windows.Forms.Button
    Friend WithEvents btnManageFolders As System.Windows.Forms.Button
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents btnMasterEditor As System.Windows.Forms.Button
    Friend WithEvents btnSupport As System.Windows.Forms.Button
    Friend WithEvents btnWeb As System.Windows.Forms.Button
    Friend WithEvents btnMailUs As System.Windows.Forms.Button
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents btnAlign As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pnlBar As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnMinimize As System.Windows.Forms.Button
    Friend WithEvents btnMaximize As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents MoveTmr As System.Windows.Forms.Timer
    Friend WithEvents pnlResize As System.Windows.Forms.Panel
    Friend WithEvents RszTmr As System.Windows.Forms.Timer
    Friend WithEvents lblTitleDisabled As System.Windows.Forms.Label
    Friend WithEvents btnLicense As System.Windows.Forms.Button
    Friend WithEvents pnlFile As System.Windows.Forms.Panel
    Friend WithEvents pnlTools As System.Windows.Forms.Panel
    Friend WithEvents pnlHelp As System.Windows.Forms.Panel
    Friend WithEvents btnWizardTab As System.Windows.Forms.Button
    Friend WithEvents btnHelpTab As System.Windows.Forms.Button
    Friend WithEvents btnToolsTab As System.Windows.Forms.Button
    Friend WithEvents btnFileTab As System.Windows.Forms.Button
    Friend WithEvents pbLogo As System.Windows.Forms.PictureBox

End Class
