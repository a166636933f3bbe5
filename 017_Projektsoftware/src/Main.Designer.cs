namespace Projektsoftware
{
    partial class Main
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.MainMenu = new System.Windows.Forms.MenuStrip();
            this.MenuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuOpen = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuImport = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuExport = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuRemoveUSB = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuClose = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuExtras = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuEmptyT3 = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuSync = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuDataRestoration = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuFormsheet = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuUpdateFormsheet = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuSaveFormSheet = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuLogo = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuInfoCalc = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuManual = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuChangelog = new System.Windows.Forms.ToolStripMenuItem();
            this.ComboZoom = new System.Windows.Forms.ToolStripComboBox();
            this.ProgrammStatus = new System.Windows.Forms.StatusStrip();
            this.ProgrammStatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.Tabs = new System.Windows.Forms.TabControl();
            this.TabData = new System.Windows.Forms.TabPage();
            this.TabPrepare = new System.Windows.Forms.TabPage();
            this.TabMaps = new System.Windows.Forms.TabPage();
            this.TabIntern = new System.Windows.Forms.TabPage();
            this.SplitContainer = new System.Windows.Forms.SplitContainer();
            this.GBDevice = new System.Windows.Forms.GroupBox();
            this.LabelDevice = new System.Windows.Forms.Label();
            this.ComboDevice = new System.Windows.Forms.ComboBox();
            this.BtnSynchronize = new System.Windows.Forms.Button();
            this.GBDataSetFilter = new System.Windows.Forms.GroupBox();
            this.CBFilterDataSetNumber = new System.Windows.Forms.CheckBox();
            this.LabelFilterBeginDataSet = new System.Windows.Forms.Label();
            this.SpinnerFilterBegin = new System.Windows.Forms.NumericUpDown();
            this.LabelFilterEndDataSet = new System.Windows.Forms.Label();
            this.SpinnerFilterEnd = new System.Windows.Forms.NumericUpDown();
            this.CBFilterDate = new System.Windows.Forms.CheckBox();
            this.LabelFilterBeginDate = new System.Windows.Forms.Label();
            this.ComboFilterDateBegin = new System.Windows.Forms.ComboBox();
            this.LabelFilterEndDate = new System.Windows.Forms.Label();
            this.ComboFilterDateEnd = new System.Windows.Forms.ComboBox();
            this.CBFilterStation = new System.Windows.Forms.CheckBox();
            this.ComboFilterStation = new System.Windows.Forms.ComboBox();
            this.CBFilterLayer = new System.Windows.Forms.CheckBox();
            this.ComboFilterLayer = new System.Windows.Forms.ComboBox();
            this.CBFilterPosition = new System.Windows.Forms.CheckBox();
            this.ComboFilterPosition = new System.Windows.Forms.ComboBox();
            this.BtnClearFilter = new System.Windows.Forms.Button();
            this.GBDataSets = new System.Windows.Forms.GroupBox();
            this.Table = new System.Windows.Forms.DataGridView();
            this.ColID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColTime = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColDepth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColReflector = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColLayer = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColAxis = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColGPS = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColError = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ContextMenuTableLay = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.MenuItemD = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDB = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemB = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemBT = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemT = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDT = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemDBT = new System.Windows.Forms.ToolStripMenuItem();
            this.ContextMenuTablePosition = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemLinks = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemMitte = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemRechts = new System.Windows.Forms.ToolStripMenuItem();
            this.BtnExportSelDS = new System.Windows.Forms.Button();
            this.GBLegend = new System.Windows.Forms.GroupBox();
            this.PicLegTolerance = new System.Windows.Forms.PictureBox();
            this.LabelLegTolerance = new System.Windows.Forms.Label();
            this.PicLegAutoRo = new System.Windows.Forms.PictureBox();
            this.LabelLegAutoRo = new System.Windows.Forms.Label();
            this.groupUnboundLayer = new System.Windows.Forms.GroupBox();
            this.checkBoxOffset = new System.Windows.Forms.CheckBox();
            this.upDownOffset = new System.Windows.Forms.NumericUpDown();
            this.btnApplyOffset = new System.Windows.Forms.Button();
            this.FormSheet = new Projektsoftware.FormSheet();
            this.FormSheetBuffer = new Projektsoftware.FormSheet();
            this.MPCreator = new Projektsoftware.MPCreator();
            this.MyGoogleMapView = new Projektsoftware.MyGoogleMapViewer();
            this.Diagram = new Projektsoftware.Diagram();
            this.diagramWindow1 = new Projektsoftware.Diagram();
            this.diagramWindow2 = new Projektsoftware.Diagram();
            this.diagramWindow3 = new Projektsoftware.Diagram();
            this.diagramWindow4 = new Projektsoftware.Diagram();
            this.diagramWindow5 = new Projektsoftware.Diagram();
            this.diagramWindow6 = new Projektsoftware.Diagram();
            this.CBS1 = new System.Windows.Forms.CheckBox();
            this.CBS2 = new System.Windows.Forms.CheckBox();
            this.CBS3 = new System.Windows.Forms.CheckBox();
            this.CBS4 = new System.Windows.Forms.CheckBox();
            this.CBWhiteLine = new System.Windows.Forms.CheckBox();
            this.CBCalcZero = new System.Windows.Forms.CheckBox();
            this.CBCalcAmplifer = new System.Windows.Forms.CheckBox();
            this.CBIsT2 = new System.Windows.Forms.CheckBox();
            this.CBEichfiles = new System.Windows.Forms.ComboBox();
            this.ComboY = new System.Windows.Forms.ComboBox();
            this.ComboZ = new System.Windows.Forms.ComboBox();
            this.UpDownXOffset = new System.Windows.Forms.NumericUpDown();
            this.SelRawDataIndex = new System.Windows.Forms.ComboBox();
            this.ComboLoadAkkuPos = new System.Windows.Forms.ComboBox();
            this.TARawData = new System.Windows.Forms.TextBox();
            this.TADataZeroless = new System.Windows.Forms.TextBox();
            this.TBFileToCompare1 = new System.Windows.Forms.TextBox();
            this.TBFileToCompare2 = new System.Windows.Forms.TextBox();
            this.TBBeginCompare = new System.Windows.Forms.TextBox();
            this.TBEndCompare = new System.Windows.Forms.TextBox();
            this.TBDifferents = new System.Windows.Forms.TextBox();
            this.ProgressCompare = new System.Windows.Forms.ProgressBar();
            this.LabelCompare = new System.Windows.Forms.Label();
            this.TBKonfigDate = new System.Windows.Forms.TextBox();
            this.TBProductKey = new System.Windows.Forms.TextBox();
            this.BtnCompare = new System.Windows.Forms.Button();
            this.BtnCreateKey = new System.Windows.Forms.Button();
            this.BtnLoadEichFiles = new System.Windows.Forms.Button();
            this.BtnLoadEichTab = new System.Windows.Forms.Button();
            this.BtnSaveUSBStick = new System.Windows.Forms.Button();
            this.BtnUpdateDevNo = new System.Windows.Forms.Button();
            this.OpenFile = new System.Windows.Forms.OpenFileDialog();
            this.SaveFile = new System.Windows.Forms.SaveFileDialog();
            this.MyFolderBrowser = new System.Windows.Forms.FolderBrowserDialog();
            this.MyToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.MainMenu.SuspendLayout();
            this.ProgrammStatus.SuspendLayout();
            this.Tabs.SuspendLayout();
            this.SplitContainer.Panel1.SuspendLayout();
            this.SplitContainer.Panel2.SuspendLayout();
            this.SplitContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.Table)).BeginInit();
            this.SuspendLayout();
            // 
            // MainMenu
            // 
            this.MainMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.MenuFile, this.MenuExtras, this.MenuFormsheet, this.MenuHelp, this.ComboZoom });
            this.MainMenu.Location = new System.Drawing.Point(0, 0);
            this.MainMenu.Name = "MainMenu";
            this.MenuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.MenuOpen, this.MenuImport, this.MenuExport, this.MenuRemoveUSB, this.MenuClose });
            this.MenuFile.Name = "MenuFile";
            this.MenuFile.Text = "File";
            this.MenuOpen.Name = "MenuOpen";
            this.MenuOpen.Text = "Open";
            this.MenuOpen.Click += new System.EventHandler(this.MenuOpen_Click);
            this.MenuImport.Name = "MenuImport";
            this.MenuImport.Text = "Import";
            this.MenuImport.Click += new System.EventHandler(this.MenuImport_Click);
            this.MenuExport.Name = "MenuExport";
            this.MenuExport.Text = "Export";
            this.MenuExport.Click += new System.EventHandler(this.MenuExport_Click);
            this.MenuRemoveUSB.Name = "MenuRemoveUSB";
            this.MenuRemoveUSB.Text = "Remove device";
            this.MenuRemoveUSB.Click += new System.EventHandler(this.MenuRemoveUSB_Click);
            this.MenuClose.Name = "MenuClose";
            this.MenuClose.Text = "Close";
            this.MenuClose.Click += new System.EventHandler(this.MenuClose_Click);
            this.MenuExtras.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.MenuSettings, this.MenuEmptyT3, this.MenuSync, this.MenuDataRestoration });
            this.MenuExtras.Name = "MenuExtras";
            this.MenuExtras.Text = "Extras";
            this.MenuSettings.Name = "MenuSettings";
            this.MenuSettings.Text = "Settings";
            this.MenuSettings.Click += new System.EventHandler(this.MenuSettings_Click);
            this.MenuEmptyT3.Name = "MenuEmptyT3";
            this.MenuEmptyT3.Text = "Create empty T3";
            this.MenuEmptyT3.Click += new System.EventHandler(this.MenuEmptyT3_Click);
            this.MenuSync.Name = "MenuSync";
            this.MenuSync.Text = "Synchronize";
            this.MenuSync.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.MenuSync_DropDownItemClicked);
            this.MenuDataRestoration.Name = "MenuDataRestoration";
            this.MenuDataRestoration.Text = "Data restoration";
            this.MenuDataRestoration.Click += new System.EventHandler(this.MenuDataRestoration_Click);
            this.MenuFormsheet.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.MenuUpdateFormsheet, this.MenuSaveFormSheet, this.MenuLogo });
            this.MenuFormsheet.Name = "MenuFormsheet";
            this.MenuFormsheet.Text = "Form sheet";
            this.MenuUpdateFormsheet.Name = "MenuUpdateFormsheet";
            this.MenuUpdateFormsheet.Text = "Update";
            this.MenuUpdateFormsheet.Click += new System.EventHandler(this.MenuUpdateFormsheet_Click);
            this.MenuSaveFormSheet.Name = "MenuSaveFormSheet";
            this.MenuSaveFormSheet.Text = "Save";
            this.MenuSaveFormSheet.Click += new System.EventHandler(this.MenuSaveFormSheet_Click);
            this.MenuLogo.Name = "MenuLogo";
            this.MenuLogo.Text = "Show company logo";
            this.MenuLogo.Click += new System.EventHandler(this.MenuLogo_Click);
            this.MenuHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.MenuInfoCalc, this.MenuManual, this.MenuChangelog });
            this.MenuHelp.Name = "MenuHelp";
            this.MenuHelp.Text = "Help";
            this.MenuInfoCalc.Name = "MenuInfoCalc";
            this.MenuInfoCalc.Text = "Calculation";
            this.MenuInfoCalc.Click += new System.EventHandler(this.MenuInfoCalc_Click);
            this.MenuManual.Name = "MenuManual";
            this.MenuManual.Text = "Manual";
            this.MenuManual.Click += new System.EventHandler(this.MenuManual_Click);
            this.MenuChangelog.Name = "MenuChangelog";
            this.MenuChangelog.Text = "Changelog";
            this.MenuChangelog.Click += new System.EventHandler(this.MenuChangelog_Click);
            this.ComboZoom.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.ComboZoom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboZoom.Items.AddRange(new object[] { "50%", "75%", "100%", "125%", "150%", "200%" });
            this.ComboZoom.Name = "ComboZoom";
            this.ComboZoom.SelectedIndexChanged += new System.EventHandler(this.ComboZoom_SelectedIndexChanged);
            // 
            // ProgrammStatus
            // 
            this.ProgrammStatus.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.ProgrammStatusLabel });
            this.ProgrammStatus.Name = "ProgrammStatus";
            this.ProgrammStatusLabel.Name = "ProgrammStatusLabel";
            // 
            // Tabs
            // 
            this.Tabs.Controls.Add(this.TabData);
            this.Tabs.Controls.Add(this.TabPrepare);
            this.Tabs.Controls.Add(this.TabMaps);
            this.Tabs.Controls.Add(this.TabIntern);
            this.Tabs.Location = new System.Drawing.Point(0, 27);
            this.Tabs.Name = "Tabs";
            this.Tabs.SelectedIndex = 0;
            this.Tabs.Size = new System.Drawing.Size(1000, 700);
            this.Tabs.MouseMove += new System.Windows.Forms.MouseEventHandler(this.Tabs_MouseMove);
            this.TabData.Controls.Add(this.SplitContainer);
            this.TabData.Name = "TabData";
            this.TabData.Text = "Data";
            this.TabPrepare.Controls.Add(this.MPCreator);
            this.TabPrepare.Name = "TabPrepare";
            this.TabPrepare.Text = "Prepare measurements";
            this.TabMaps.Controls.Add(this.MyGoogleMapView);
            this.TabMaps.Name = "TabMaps";
            this.TabMaps.Text = "Map";
            this.TabMaps.Enter += new System.EventHandler(this.TabMaps_Enter);
            this.TabIntern.Controls.AddRange(new System.Windows.Forms.Control[] {
                this.Diagram, this.diagramWindow1, this.diagramWindow2, this.diagramWindow3, this.diagramWindow4, this.diagramWindow5, this.diagramWindow6,
                this.CBS1, this.CBS2, this.CBS3, this.CBS4, this.CBWhiteLine, this.CBCalcZero, this.CBCalcAmplifer, this.CBIsT2, this.CBEichfiles, this.ComboY, this.ComboZ,
                this.UpDownXOffset, this.SelRawDataIndex, this.ComboLoadAkkuPos, this.TARawData, this.TADataZeroless, this.TBFileToCompare1, this.TBFileToCompare2,
                this.TBBeginCompare, this.TBEndCompare, this.TBDifferents, this.ProgressCompare, this.LabelCompare, this.TBKonfigDate, this.TBProductKey,
                this.BtnCompare, this.BtnCreateKey, this.BtnLoadEichFiles, this.BtnLoadEichTab, this.BtnSaveUSBStick, this.BtnUpdateDevNo });
            this.TabIntern.Name = "TabIntern";
            this.TabIntern.Text = "Intern";
            // 
            // SplitContainer
            // 
            this.SplitContainer.Name = "SplitContainer";
            this.SplitContainer.Panel1.Controls.Add(this.GBDevice);
            this.SplitContainer.Panel1.Controls.Add(this.GBDataSetFilter);
            this.SplitContainer.Panel1.Controls.Add(this.GBDataSets);
            this.SplitContainer.Panel1.Controls.Add(this.BtnExportSelDS);
            this.SplitContainer.Panel1.Controls.Add(this.GBLegend);
            this.SplitContainer.Panel1.Controls.Add(this.groupUnboundLayer);
            this.SplitContainer.Panel1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.SplitContainer_Panel1_MouseMove);
            this.SplitContainer.Panel2.AutoScroll = true;
            this.SplitContainer.Panel2.Controls.Add(this.FormSheet);
            this.SplitContainer.Panel2.Controls.Add(this.FormSheetBuffer);
            this.SplitContainer.Panel2.MouseMove += new System.Windows.Forms.MouseEventHandler(this.SplitContainer_Panel2_MouseMove);
            this.SplitContainer.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.SplitContainer_SplitterMoved);
            // 
            // GBDevice
            // 
            this.GBDevice.Controls.Add(this.LabelDevice);
            this.GBDevice.Controls.Add(this.ComboDevice);
            this.GBDevice.Controls.Add(this.BtnSynchronize);
            this.GBDevice.Location = new System.Drawing.Point(10, 10);
            this.GBDevice.Name = "GBDevice";
            this.GBDevice.Size = new System.Drawing.Size(200, 172);
            this.GBDevice.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MyPanelGBDevice_MouseMove);
            this.LabelDevice.AutoSize = true;
            this.LabelDevice.Location = new System.Drawing.Point(26, 13);
            this.LabelDevice.Name = "LabelDevice";
            this.ComboDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboDevice.Location = new System.Drawing.Point(26, 35);
            this.ComboDevice.Name = "ComboDevice";
            this.ComboDevice.Size = new System.Drawing.Size(150, 21);
            this.ComboDevice.SelectedIndexChanged += new System.EventHandler(this.ComboDevice_SelectedIndexChanged);
            this.BtnSynchronize.Location = new System.Drawing.Point(26, 70);
            this.BtnSynchronize.Name = "BtnSynchronize";
            this.BtnSynchronize.Size = new System.Drawing.Size(150, 23);
            // 
            // GBDataSetFilter
            // 
            this.GBDataSetFilter.Controls.AddRange(new System.Windows.Forms.Control[] {
                this.CBFilterDataSetNumber, this.LabelFilterBeginDataSet, this.SpinnerFilterBegin, this.LabelFilterEndDataSet, this.SpinnerFilterEnd,
                this.CBFilterDate, this.LabelFilterBeginDate, this.ComboFilterDateBegin, this.LabelFilterEndDate, this.ComboFilterDateEnd,
                this.CBFilterStation, this.ComboFilterStation, this.CBFilterLayer, this.ComboFilterLayer, this.CBFilterPosition, this.ComboFilterPosition, this.BtnClearFilter });
            this.GBDataSetFilter.Name = "GBDataSetFilter";
            this.GBDataSetFilter.Size = new System.Drawing.Size(520, 172);
            this.CBFilterDataSetNumber.Location = new System.Drawing.Point(10, 20);
            this.CBFilterDataSetNumber.Size = new System.Drawing.Size(110, 20);
            this.CBFilterDataSetNumber.CheckedChanged += new System.EventHandler(this.CBFilterDataSetNumber_CheckedChanged);
            this.LabelFilterBeginDataSet.Location = new System.Drawing.Point(125, 22);
            this.LabelFilterBeginDataSet.Size = new System.Drawing.Size(50, 20);
            this.SpinnerFilterBegin.Location = new System.Drawing.Point(180, 20);
            this.SpinnerFilterBegin.Size = new System.Drawing.Size(80, 20);
            this.SpinnerFilterBegin.ValueChanged += new System.EventHandler(this.SpinnerFilterBegin_ValueChanged);
            this.LabelFilterEndDataSet.Location = new System.Drawing.Point(270, 22);
            this.LabelFilterEndDataSet.Size = new System.Drawing.Size(50, 20);
            this.SpinnerFilterEnd.Location = new System.Drawing.Point(325, 20);
            this.SpinnerFilterEnd.Size = new System.Drawing.Size(80, 20);
            this.SpinnerFilterEnd.ValueChanged += new System.EventHandler(this.SpinnerFilterEnd_ValueChanged);
            this.CBFilterDate.Location = new System.Drawing.Point(10, 50);
            this.CBFilterDate.Size = new System.Drawing.Size(110, 20);
            this.CBFilterDate.CheckedChanged += new System.EventHandler(this.CBFilterDate_CheckedChanged);
            this.LabelFilterBeginDate.Location = new System.Drawing.Point(125, 52);
            this.LabelFilterBeginDate.Size = new System.Drawing.Size(50, 20);
            this.ComboFilterDateBegin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboFilterDateBegin.Location = new System.Drawing.Point(180, 50);
            this.ComboFilterDateBegin.Size = new System.Drawing.Size(85, 21);
            this.ComboFilterDateBegin.SelectedIndexChanged += new System.EventHandler(this.ComboFilterDateBegin_SelectedIndexChanged);
            this.LabelFilterEndDate.Location = new System.Drawing.Point(270, 52);
            this.LabelFilterEndDate.Size = new System.Drawing.Size(50, 20);
            this.ComboFilterDateEnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboFilterDateEnd.Location = new System.Drawing.Point(325, 50);
            this.ComboFilterDateEnd.Size = new System.Drawing.Size(85, 21);
            this.ComboFilterDateEnd.SelectedIndexChanged += new System.EventHandler(this.ComboFilterDateEnd_SelectedIndexChanged);
            this.CBFilterStation.Location = new System.Drawing.Point(10, 80);
            this.CBFilterStation.Size = new System.Drawing.Size(110, 20);
            this.CBFilterStation.CheckedChanged += new System.EventHandler(this.CBFilterStation_CheckedChanged);
            this.ComboFilterStation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboFilterStation.Location = new System.Drawing.Point(180, 80);
            this.ComboFilterStation.Size = new System.Drawing.Size(230, 21);
            this.ComboFilterStation.SelectedIndexChanged += new System.EventHandler(this.ComboFilterStation_SelectedIndexChanged);
            this.CBFilterLayer.Location = new System.Drawing.Point(10, 110);
            this.CBFilterLayer.Size = new System.Drawing.Size(110, 20);
            this.CBFilterLayer.CheckedChanged += new System.EventHandler(this.CBFilterLayer_CheckedChanged);
            this.ComboFilterLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboFilterLayer.Location = new System.Drawing.Point(180, 110);
            this.ComboFilterLayer.Size = new System.Drawing.Size(230, 21);
            this.ComboFilterLayer.SelectedIndexChanged += new System.EventHandler(this.ComboFilterLayer_SelectedIndexChanged);
            this.CBFilterPosition.Location = new System.Drawing.Point(10, 140);
            this.CBFilterPosition.Size = new System.Drawing.Size(110, 20);
            this.CBFilterPosition.CheckedChanged += new System.EventHandler(this.CBFilterPosition_CheckedChanged);
            this.ComboFilterPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboFilterPosition.Location = new System.Drawing.Point(180, 140);
            this.ComboFilterPosition.Size = new System.Drawing.Size(230, 21);
            this.ComboFilterPosition.SelectedIndexChanged += new System.EventHandler(this.ComboFilterPosition_SelectedIndexChanged);
            this.BtnClearFilter.Location = new System.Drawing.Point(420, 138);
            this.BtnClearFilter.Size = new System.Drawing.Size(90, 23);
            this.BtnClearFilter.Click += new System.EventHandler(this.BtnClearFilter_Click);
            // 
            // GBDataSets
            // 
            this.GBDataSets.Controls.Add(this.Table);
            this.GBDataSets.Location = new System.Drawing.Point(10, 189);
            this.GBDataSets.Name = "GBDataSets";
            this.Table.AllowUserToAddRows = false;
            this.Table.AllowUserToDeleteRows = false;
            this.Table.ReadOnly = true;
            this.Table.RowHeadersVisible = false;
            this.Table.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.Table.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { this.ColID, this.ColDate, this.ColTime, this.ColLocation, this.ColDepth, this.ColReflector, this.ColLayer, this.ColAxis, this.ColGPS, this.ColError });
            this.Table.Location = new System.Drawing.Point(10, 20);
            this.Table.Name = "Table";
            this.ColID.Width = 40;
            this.ColDate.Width = 75;
            this.ColTime.Width = 60;
            this.ColLocation.Width = 120;
            this.ColDepth.Width = 50;
            this.ColReflector.Width = 60;
            this.ColLayer.ContextMenuStrip = this.ContextMenuTableLay;
            this.ColLayer.Width = 50;
            this.ColAxis.ContextMenuStrip = this.ContextMenuTablePosition;
            this.ColAxis.Width = 60;
            this.ColGPS.Width = 137;
            this.ColError.Width = 60;
            this.Table.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.Table_CellMouseClick);
            this.Table.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.Table_CellMouseEnter);
            this.Table.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.Table_CellMouseLeave);
            this.Table.ColumnDefaultCellStyleChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.Table_ColumnDefaultCellStyleChanged);
            this.Table.SelectionChanged += new System.EventHandler(this.Table_SelectionChanged);
            this.Table.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Table_KeyDown);
            this.Table.KeyUp += new System.Windows.Forms.KeyEventHandler(this.Table_KeyUp);
            this.Table.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Table_MouseDown);
            this.Table.MouseMove += new System.Windows.Forms.MouseEventHandler(this.Table_MouseMove);
            this.Table.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Table_MouseUp);
            // 
            // ContextMenuTableLay, ContextMenuTablePosition
            // 
            this.ContextMenuTableLay.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.MenuItemD, this.MenuItemDB, this.MenuItemB, this.MenuItemBT, this.MenuItemT, this.MenuItemDT, this.MenuItemDBT });
            this.ContextMenuTableLay.Name = "ContextMenuTableLay";
            this.ContextMenuTableLay.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.ContextMenuTableLay_Closed);
            this.MenuItemD.Click += new System.EventHandler(this.MenuItemD_Click);
            this.MenuItemDB.Click += new System.EventHandler(this.MenuItemDB_Click);
            this.MenuItemB.Click += new System.EventHandler(this.MenuItemB_Click);
            this.MenuItemBT.Click += new System.EventHandler(this.MenuItemBT_Click);
            this.MenuItemT.Click += new System.EventHandler(this.MenuItemT_Click);
            this.MenuItemDT.Click += new System.EventHandler(this.MenuItemDT_Click);
            this.MenuItemDBT.Click += new System.EventHandler(this.MenuItemDBT_Click);
            this.ContextMenuTablePosition.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.menuItemLinks, this.menuItemMitte, this.menuItemRechts });
            this.ContextMenuTablePosition.Name = "ContextMenuTablePosition";
            this.ContextMenuTablePosition.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.ContextMenuTablePosition_Closed);
            this.menuItemLinks.Click += new System.EventHandler(this.MenuItemLinks_Click);
            this.menuItemMitte.Click += new System.EventHandler(this.MenuItemMitte_Click);
            this.menuItemRechts.Click += new System.EventHandler(this.MenuItemRechts_Click);
            // 
            // BtnExportSelDS
            // 
            this.BtnExportSelDS.Name = "BtnExportSelDS";
            this.BtnExportSelDS.Size = new System.Drawing.Size(160, 23);
            this.BtnExportSelDS.Click += new System.EventHandler(this.BtnExportSelDS_Click);
            // 
            // GBLegend
            // 
            this.GBLegend.Controls.AddRange(new System.Windows.Forms.Control[] { this.PicLegTolerance, this.LabelLegTolerance, this.PicLegAutoRo, this.LabelLegAutoRo });
            this.GBLegend.Name = "GBLegend";
            this.GBLegend.Size = new System.Drawing.Size(535, 45);
            this.GBLegend.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MyPanelGroupLegend_MouseMove);
            this.PicLegTolerance.BackColor = System.Drawing.Color.Salmon;
            this.PicLegTolerance.Location = new System.Drawing.Point(10, 20);
            this.PicLegTolerance.Size = new System.Drawing.Size(15, 15);
            this.LabelLegTolerance.Location = new System.Drawing.Point(30, 20);
            this.LabelLegTolerance.Size = new System.Drawing.Size(230, 20);
            this.PicLegAutoRo.BackColor = System.Drawing.Color.LightYellow;
            this.PicLegAutoRo.Location = new System.Drawing.Point(270, 20);
            this.PicLegAutoRo.Size = new System.Drawing.Size(15, 15);
            this.LabelLegAutoRo.Location = new System.Drawing.Point(290, 20);
            this.LabelLegAutoRo.Size = new System.Drawing.Size(240, 20);
            // 
            // groupUnboundLayer
            // 
            this.groupUnboundLayer.Controls.AddRange(new System.Windows.Forms.Control[] { this.checkBoxOffset, this.upDownOffset, this.btnApplyOffset });
            this.groupUnboundLayer.Enabled = false;
            this.groupUnboundLayer.Name = "groupUnboundLayer";
            this.groupUnboundLayer.Visible = false;
            this.checkBoxOffset.Location = new System.Drawing.Point(10, 20);
            this.checkBoxOffset.CheckedChanged += new System.EventHandler(this.checkBoxOffset_CheckedChanged);
            this.upDownOffset.Enabled = false;
            this.upDownOffset.Location = new System.Drawing.Point(120, 20);
            this.upDownOffset.ValueChanged += new System.EventHandler(this.upDownOffset_ValueChanged);
            this.upDownOffset.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.upDownOffset_KeyPress);
            this.btnApplyOffset.Enabled = false;
            this.btnApplyOffset.Location = new System.Drawing.Point(250, 18);
            this.btnApplyOffset.Click += new System.EventHandler(this.btnApplyOffset_Click);
            // 
            // FormSheet, FormSheetBuffer
            // 
            this.FormSheet.Name = "FormSheet";
            this.FormSheet.MouseMove += new System.Windows.Forms.MouseEventHandler(this.FormSheet_MouseMove);
            this.FormSheet.MyCellMouseEnter += new DALVITIX_SCAN_TX_Lib.Events.CellMouseEnterEventHandler(this.FormSheet_MyCellMouseEnter);
            this.FormSheet.MyCellMouseLeave += new DALVITIX_SCAN_TX_Lib.Events.CellMouseLeaveEventHandler(this.FormSheet_MyCellMouseLeave);
            this.FormSheet.MyCellLeftMouseClick += new DALVITIX_SCAN_TX_Lib.Events.CellMouseLeftClickEventHandler(this.FormSheet_MyCellLeftMouseClick);
            this.FormSheetBuffer.Name = "FormSheetBuffer";
            this.FormSheetBuffer.Visible = false;
            this.FormSheetBuffer.MouseMove += new System.Windows.Forms.MouseEventHandler(this.FormSheetBuffer_MouseMove);
            // 
            // MPCreator, MyGoogleMapView
            // 
            this.MPCreator.Location = new System.Drawing.Point(3, 3);
            this.MPCreator.Name = "MPCreator";
            this.MPCreator.DeviceChanged += new Projektsoftware.Events.ComboBoxSelectedIndexChangedEventHandler(this.MPCreator_DeviceChanged);
            this.MPCreator.NewData += new Projektsoftware.Events.NewDataEventHandler(this.MPCreator_NewData);
            this.MPCreator.SaveFile += new Projektsoftware.Events.SaveUSBStickEventHandler(this.MPCreator_SaveFile);
            this.MyGoogleMapView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MyGoogleMapView.Name = "MyGoogleMapView";
            // 
            // TabIntern
            // 
            this.CBS1.CheckedChanged += new System.EventHandler(this.CBS1_CheckedChanged);
            this.CBS2.CheckedChanged += new System.EventHandler(this.CBS2_CheckedChanged);
            this.CBS3.CheckedChanged += new System.EventHandler(this.CBS3_CheckedChanged);
            this.CBS4.CheckedChanged += new System.EventHandler(this.CBS4_CheckedChanged);
            this.CBWhiteLine.CheckedChanged += new System.EventHandler(this.CBWhiteLine_CheckedChanged);
            this.CBCalcZero.CheckedChanged += new System.EventHandler(this.CBCalcZero_CheckedChanged);
            this.CBCalcAmplifer.CheckedChanged += new System.EventHandler(this.CBCalcAmplifer_CheckedChanged);
            this.CBEichfiles.SelectedIndexChanged += new System.EventHandler(this.CBEichfiles_SelectedIndexChanged);
            this.ComboY.SelectedIndexChanged += new System.EventHandler(this.ComboY_SelectedIndexChanged);
            this.ComboZ.SelectedIndexChanged += new System.EventHandler(this.ComboZ_SelectedIndexChanged);
            this.UpDownXOffset.ValueChanged += new System.EventHandler(this.UpDownXOffset_ValueChanged);
            this.ComboLoadAkkuPos.SelectedIndexChanged += new System.EventHandler(this.ComboLoadAkkuPos_SelectedIndexChanged);
            this.TARawData.Multiline = true;
            this.TARawData.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TARawData_KeyDown);
            this.TARawData.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TARawData_KeyPress);
            this.TARawData.KeyUp += new System.Windows.Forms.KeyEventHandler(this.TARawData_KeyUp);
            this.TARawData.MouseDown += new System.Windows.Forms.MouseEventHandler(this.TARawData_MouseDown);
            this.TADataZeroless.Multiline = true;
            this.TADataZeroless.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TADataZeroless_KeyDown);
            this.TADataZeroless.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TADataZeroless_KeyPress);
            this.TADataZeroless.KeyUp += new System.Windows.Forms.KeyEventHandler(this.TADataZeroless_KeyUp);
            this.TADataZeroless.MouseDown += new System.Windows.Forms.MouseEventHandler(this.TADataZeroless_MouseDown);
            this.TBFileToCompare1.Click += new System.EventHandler(this.TBFileToCompare1_Click);
            this.TBFileToCompare2.Click += new System.EventHandler(this.TBFileToCompare2_Click);
            this.TBDifferents.Multiline = true;
            this.BtnCompare.Click += new System.EventHandler(this.BtnCompare_Click);
            this.BtnCreateKey.Click += new System.EventHandler(this.BtnCreateKey_Click);
            this.BtnLoadEichFiles.Click += new System.EventHandler(this.BtnLoadEichFiles_Click);
            this.BtnLoadEichTab.Click += new System.EventHandler(this.BtnLoadEichTab_Click);
            this.BtnSaveUSBStick.Click += new System.EventHandler(this.BtnSaveUSBStick_Click);
            this.BtnUpdateDevNo.Click += new System.EventHandler(this.BtnUpdateDevNo_Click);
            // 
            // Main
            // 
            this.AllowDrop = true;
            this.ClientSize = new System.Drawing.Size(1000, 750);
            this.Controls.Add(this.Tabs);
            this.Controls.Add(this.ProgrammStatus);
            this.Controls.Add(this.MainMenu);
            this.KeyPreview = true;
            this.MainMenuStrip = this.MainMenu;
            this.Name = "Main";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.Main_DragDrop);
            this.DragEnter += new System.Windows.Forms.DragEventHandler(this.Main_DragEnter);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Main_FormClosing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Main_KeyDown);
            this.Shown += new System.EventHandler(this.Main_Shown);
            this.MainMenu.ResumeLayout(false);
            this.ProgrammStatus.ResumeLayout(false);
            this.Tabs.ResumeLayout(false);
            this.SplitContainer.Panel1.ResumeLayout(false);
            this.SplitContainer.Panel2.ResumeLayout(false);
            this.SplitContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.Table)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
            // Mono reports the split panels' sizes only while the form is visible, and the constructor lays them out.
            this.Visible = true;
        }

        #endregion

        private System.Windows.Forms.MenuStrip MainMenu;
        private System.Windows.Forms.ToolStripMenuItem MenuFile, MenuOpen, MenuImport, MenuExport, MenuRemoveUSB, MenuClose;
        private System.Windows.Forms.ToolStripMenuItem MenuExtras, MenuSettings, MenuEmptyT3, MenuSync, MenuDataRestoration;
        private System.Windows.Forms.ToolStripMenuItem MenuFormsheet, MenuUpdateFormsheet, MenuSaveFormSheet, MenuLogo;
        private System.Windows.Forms.ToolStripMenuItem MenuHelp, MenuInfoCalc, MenuManual, MenuChangelog;
        private System.Windows.Forms.ToolStripComboBox ComboZoom;
        private System.Windows.Forms.StatusStrip ProgrammStatus;
        private System.Windows.Forms.ToolStripStatusLabel ProgrammStatusLabel;
        private System.Windows.Forms.TabControl Tabs;
        private System.Windows.Forms.TabPage TabData, TabPrepare, TabMaps, TabIntern;
        private System.Windows.Forms.SplitContainer SplitContainer;
        private System.Windows.Forms.GroupBox GBDevice, GBDataSetFilter, GBDataSets, GBLegend, groupUnboundLayer;
        private System.Windows.Forms.Label LabelDevice, LabelFilterBeginDataSet, LabelFilterEndDataSet, LabelFilterBeginDate, LabelFilterEndDate, LabelLegTolerance, LabelLegAutoRo, LabelCompare;
        private System.Windows.Forms.ComboBox ComboDevice, ComboFilterDateBegin, ComboFilterDateEnd, ComboFilterStation, ComboFilterLayer, ComboFilterPosition;
        private System.Windows.Forms.Button BtnSynchronize, BtnClearFilter, BtnExportSelDS, btnApplyOffset;
        private System.Windows.Forms.CheckBox CBFilterDataSetNumber, CBFilterDate, CBFilterStation, CBFilterLayer, CBFilterPosition, checkBoxOffset;
        private System.Windows.Forms.NumericUpDown SpinnerFilterBegin, SpinnerFilterEnd, upDownOffset;
        private System.Windows.Forms.DataGridView Table;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColID, ColDate, ColTime, ColLocation, ColDepth, ColReflector, ColLayer, ColAxis, ColGPS, ColError;
        private System.Windows.Forms.ContextMenuStrip ContextMenuTableLay, ContextMenuTablePosition;
        private System.Windows.Forms.ToolStripMenuItem MenuItemD, MenuItemDB, MenuItemB, MenuItemBT, MenuItemT, MenuItemDT, MenuItemDBT, menuItemLinks, menuItemMitte, menuItemRechts;
        private System.Windows.Forms.PictureBox PicLegTolerance, PicLegAutoRo;
        private Projektsoftware.FormSheet FormSheet, FormSheetBuffer;
        private Projektsoftware.MPCreator MPCreator;
        private Projektsoftware.MyGoogleMapViewer MyGoogleMapView;
        private Projektsoftware.Diagram Diagram, diagramWindow1, diagramWindow2, diagramWindow3, diagramWindow4, diagramWindow5, diagramWindow6;
        private System.Windows.Forms.CheckBox CBS1, CBS2, CBS3, CBS4, CBWhiteLine, CBCalcZero, CBCalcAmplifer, CBIsT2;
        private System.Windows.Forms.ComboBox CBEichfiles, ComboY, ComboZ, SelRawDataIndex, ComboLoadAkkuPos;
        private System.Windows.Forms.NumericUpDown UpDownXOffset;
        private System.Windows.Forms.TextBox TARawData, TADataZeroless, TBFileToCompare1, TBFileToCompare2, TBBeginCompare, TBEndCompare, TBDifferents, TBKonfigDate, TBProductKey;
        private System.Windows.Forms.ProgressBar ProgressCompare;
        private System.Windows.Forms.Button BtnCompare, BtnCreateKey, BtnLoadEichFiles, BtnLoadEichTab, BtnSaveUSBStick, BtnUpdateDevNo;
        private System.Windows.Forms.OpenFileDialog OpenFile;
        private System.Windows.Forms.SaveFileDialog SaveFile;
        private System.Windows.Forms.FolderBrowserDialog MyFolderBrowser;
        private System.Windows.Forms.ToolTip MyToolTip;

        // Felder, die die Teilklassen lesen und setzen
        private const string VERSION = " 1.0";
        private System.Resources.ResourceManager MyResources;
        private ErrorHandler MyErrorHandler;
        private DataHandler MyDataHandler;
        private System.Threading.TimerCallback DeviceCB;
        private System.Threading.Timer Device;
        private System.Collections.Generic.List<string> CheckedFiles;
        private System.Collections.Generic.List<MIT_SCAN_TX_Lib.T3DataSet> SelDataSets;
        private System.Collections.Generic.List<MIT_SCAN_TX_Lib.Station> Stations;
        private System.Collections.Generic.List<int> IDXs;
        private int[,] Vals;
        private bool StopPreview, LanguageUpdating, Checking, IsThreeLayer, ChangingDevice, SHOWLARGEDIFFWARNING, DatReading, MITFormat, FormReady, AMM;
    }
}
