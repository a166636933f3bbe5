namespace Projektsoftware
{
	partial class MPCreator
	{
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Verwendete Ressourcen bereinigen.
		/// </summary>
		/// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Vom Komponenten-Designer generierter Code

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
			this.Panel = new System.Windows.Forms.Panel();
			this.TableMP = new System.Windows.Forms.DataGridView();
			this.PreSaveLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.PreBuilding = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.PrePosMain = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.PrePosSub = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.PreReflector = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.PreLayer = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.PreAxis = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.GBTransferToUSB = new System.Windows.Forms.GroupBox();
			this.RadioDescending = new System.Windows.Forms.RadioButton();
			this.RadioAscending = new System.Windows.Forms.RadioButton();
			this.CBDoSort = new System.Windows.Forms.CheckBox();
			this.BtnApply = new System.Windows.Forms.Button();
			this.PicActiv = new System.Windows.Forms.PictureBox();
			this.LabelDeviceActive = new System.Windows.Forms.Label();
			this.GBBuildings = new System.Windows.Forms.GroupBox();
			this.ListBoxBuildings = new System.Windows.Forms.ListBox();
			this.GBPlanMeasurementPoints = new System.Windows.Forms.GroupBox();
			this.PanelResult = new System.Windows.Forms.Panel();
			this.PictureResult = new System.Windows.Forms.PictureBox();
			this.GBScheme = new System.Windows.Forms.GroupBox();
			this.Plus = new System.Windows.Forms.Button();
			this.Minus = new System.Windows.Forms.Button();
			this.MyPanel = new System.Windows.Forms.Panel();
			this.CB12 = new System.Windows.Forms.CheckBox();
			this.CB22 = new System.Windows.Forms.CheckBox();
			this.CB11 = new System.Windows.Forms.CheckBox();
			this.CB72 = new System.Windows.Forms.CheckBox();
			this.CB92 = new System.Windows.Forms.CheckBox();
			this.CB82 = new System.Windows.Forms.CheckBox();
			this.CB62 = new System.Windows.Forms.CheckBox();
			this.CB32 = new System.Windows.Forms.CheckBox();
			this.CB42 = new System.Windows.Forms.CheckBox();
			this.CB52 = new System.Windows.Forms.CheckBox();
			this.CB02 = new System.Windows.Forms.CheckBox();
			this.CB20 = new System.Windows.Forms.CheckBox();
			this.CB10 = new System.Windows.Forms.CheckBox();
			this.CB71 = new System.Windows.Forms.CheckBox();
			this.CB70 = new System.Windows.Forms.CheckBox();
			this.CB91 = new System.Windows.Forms.CheckBox();
			this.CB90 = new System.Windows.Forms.CheckBox();
			this.CB81 = new System.Windows.Forms.CheckBox();
			this.CB80 = new System.Windows.Forms.CheckBox();
			this.CB61 = new System.Windows.Forms.CheckBox();
			this.CB60 = new System.Windows.Forms.CheckBox();
			this.CB31 = new System.Windows.Forms.CheckBox();
			this.CB30 = new System.Windows.Forms.CheckBox();
			this.CB41 = new System.Windows.Forms.CheckBox();
			this.CB40 = new System.Windows.Forms.CheckBox();
			this.CB51 = new System.Windows.Forms.CheckBox();
			this.CB50 = new System.Windows.Forms.CheckBox();
			this.CB01 = new System.Windows.Forms.CheckBox();
			this.CB00 = new System.Windows.Forms.CheckBox();
			this.CB21 = new System.Windows.Forms.CheckBox();
			this.Picture = new System.Windows.Forms.PictureBox();
			this.LRight = new System.Windows.Forms.Label();
			this.LCenter = new System.Windows.Forms.Label();
			this.LLeft = new System.Windows.Forms.Label();
			this.LabelPreMP = new System.Windows.Forms.Label();
			this.ComboDevices = new System.Windows.Forms.ComboBox();
			this.LabelDevice = new System.Windows.Forms.Label();
			this.GBLayer = new System.Windows.Forms.GroupBox();
			this.ComboThirdLayer = new System.Windows.Forms.ComboBox();
			this.ComboSecondLayer = new System.Windows.Forms.ComboBox();
			this.ComboFirstLayer = new System.Windows.Forms.ComboBox();
			this.ComboThirdRefl = new System.Windows.Forms.ComboBox();
			this.ComboSecondRefl = new System.Windows.Forms.ComboBox();
			this.ComboFirstRefl = new System.Windows.Forms.ComboBox();
			this.CBThird = new System.Windows.Forms.CheckBox();
			this.CBSecond = new System.Windows.Forms.CheckBox();
			this.CBFirst = new System.Windows.Forms.CheckBox();
			this.GBPreSettings = new System.Windows.Forms.GroupBox();
			this.TBBuilding = new System.Windows.Forms.TextBox();
			this.LBuilding = new System.Windows.Forms.Label();
			this.LStepUnit = new System.Windows.Forms.Label();
			this.LabelIncr = new System.Windows.Forms.Label();
			this.TBStep = new System.Windows.Forms.TextBox();
			this.LSubTo = new System.Windows.Forms.Label();
			this.LMainTo = new System.Windows.Forms.Label();
			this.LEnd = new System.Windows.Forms.Label();
			this.LSubFrom = new System.Windows.Forms.Label();
			this.LMainFrom = new System.Windows.Forms.Label();
			this.LBegin = new System.Windows.Forms.Label();
			this.TBSubEnd = new System.Windows.Forms.TextBox();
			this.TBMainEnd = new System.Windows.Forms.TextBox();
			this.TBSubStart = new System.Windows.Forms.TextBox();
			this.TBMainStart = new System.Windows.Forms.TextBox();
			this.BtnCreateMP = new System.Windows.Forms.Button();
			this.MyContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.Panel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.TableMP)).BeginInit();
			this.GBTransferToUSB.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PicActiv)).BeginInit();
			this.GBBuildings.SuspendLayout();
			this.GBPlanMeasurementPoints.SuspendLayout();
			this.PanelResult.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PictureResult)).BeginInit();
			this.GBScheme.SuspendLayout();
			this.MyPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.Picture)).BeginInit();
			this.GBLayer.SuspendLayout();
			this.GBPreSettings.SuspendLayout();
			this.SuspendLayout();
			// 
			// Panel
			// 
			this.Panel.AutoScroll = true;
			this.Panel.Controls.Add(this.TableMP);
			this.Panel.Controls.Add(this.GBTransferToUSB);
			this.Panel.Controls.Add(this.PicActiv);
			this.Panel.Controls.Add(this.LabelDeviceActive);
			this.Panel.Controls.Add(this.GBBuildings);
			this.Panel.Controls.Add(this.GBPlanMeasurementPoints);
			this.Panel.Controls.Add(this.GBScheme);
			this.Panel.Controls.Add(this.LabelPreMP);
			this.Panel.Controls.Add(this.ComboDevices);
			this.Panel.Controls.Add(this.LabelDevice);
			this.Panel.Controls.Add(this.GBLayer);
			this.Panel.Controls.Add(this.GBPreSettings);
			this.Panel.Controls.Add(this.BtnCreateMP);
			this.Panel.Location = new System.Drawing.Point(0, 0);
			this.Panel.Name = "Panel";
			this.Panel.Size = new System.Drawing.Size(1200, 900);
			this.Panel.TabIndex = 19;
			// 
			// TableMP
			// 
			this.TableMP.AllowUserToAddRows = false;
			this.TableMP.AllowUserToResizeColumns = false;
			this.TableMP.AllowUserToResizeRows = false;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.TableMP.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
			this.TableMP.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.TableMP.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.PreSaveLocation,
            this.PreBuilding,
            this.PrePosMain,
            this.PrePosSub,
            this.PreReflector,
            this.PreLayer,
            this.PreAxis});
			this.TableMP.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
			this.TableMP.Location = new System.Drawing.Point(418, 51);
			this.TableMP.Name = "TableMP";
			this.TableMP.RowHeadersVisible = false;
			this.TableMP.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.TableMP.Size = new System.Drawing.Size(650, 450);
			this.TableMP.TabIndex = 46;
			this.TableMP.UserDeletingRow += new System.Windows.Forms.DataGridViewRowCancelEventHandler(this.TableMP_UserDeletingRow);
			this.TableMP.MouseClick += new System.Windows.Forms.MouseEventHandler(this.TableMP_MouseClick);
			this.TableMP.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.TableMP_CellEndEdit);
			this.TableMP.RowsRemoved += new System.Windows.Forms.DataGridViewRowsRemovedEventHandler(this.TableMP_RowsRemoved);
			// 
			// PreSaveLocation
			// 
			dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			dataGridViewCellStyle2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.PreSaveLocation.DefaultCellStyle = dataGridViewCellStyle2;
			this.PreSaveLocation.FillWeight = 70F;
			this.PreSaveLocation.HeaderText = "Speicherort";
			this.PreSaveLocation.Name = "PreSaveLocation";
			this.PreSaveLocation.ReadOnly = true;
			this.PreSaveLocation.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this.PreSaveLocation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			this.PreSaveLocation.Width = 70;
			// 
			// PreBuilding
			// 
			dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			this.PreBuilding.DefaultCellStyle = dataGridViewCellStyle3;
			this.PreBuilding.HeaderText = "Building";
			this.PreBuilding.MaxInputLength = 5;
			this.PreBuilding.Name = "PreBuilding";
			this.PreBuilding.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// PrePosMain
			// 
			dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			this.PrePosMain.DefaultCellStyle = dataGridViewCellStyle4;
			this.PrePosMain.HeaderText = "Position miles";
			this.PrePosMain.Name = "PrePosMain";
			this.PrePosMain.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// PrePosSub
			// 
			dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			this.PrePosSub.DefaultCellStyle = dataGridViewCellStyle5;
			this.PrePosSub.HeaderText = "Position foot";
			this.PrePosSub.Name = "PrePosSub";
			this.PrePosSub.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// PreReflector
			// 
			dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			this.PreReflector.DefaultCellStyle = dataGridViewCellStyle6;
			this.PreReflector.FillWeight = 80F;
			this.PreReflector.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.PreReflector.HeaderText = "Reflector";
			this.PreReflector.Name = "PreReflector";
			this.PreReflector.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.PreReflector.Width = 80;
			// 
			// PreLayer
			// 
			dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			this.PreLayer.DefaultCellStyle = dataGridViewCellStyle7;
			this.PreLayer.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.PreLayer.HeaderText = "Layer";
			this.PreLayer.Items.AddRange(new object[] {
            "-",
            "Deck",
            "Deck-Binder",
            "Binder",
            "Binder-Trag",
            "Trag",
            "Deck-Trag",
            "Deck-Binder-Trag"});
			this.PreLayer.Name = "PreLayer";
			this.PreLayer.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			// 
			// PreAxis
			// 
			dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			this.PreAxis.DefaultCellStyle = dataGridViewCellStyle8;
			this.PreAxis.FillWeight = 80F;
			this.PreAxis.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.PreAxis.HeaderText = "Axis";
			this.PreAxis.Items.AddRange(new object[] {
            "-",
            "Links",
            "Mitte",
            "Rechts"});
			this.PreAxis.Name = "PreAxis";
			this.PreAxis.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.PreAxis.Width = 80;
			// 
			// GBTransferToUSB
			// 
			this.GBTransferToUSB.Controls.Add(this.RadioDescending);
			this.GBTransferToUSB.Controls.Add(this.RadioAscending);
			this.GBTransferToUSB.Controls.Add(this.CBDoSort);
			this.GBTransferToUSB.Controls.Add(this.BtnApply);
			this.GBTransferToUSB.Location = new System.Drawing.Point(643, 750);
			this.GBTransferToUSB.Name = "GBTransferToUSB";
			this.GBTransferToUSB.Size = new System.Drawing.Size(404, 110);
			this.GBTransferToUSB.TabIndex = 58;
			this.GBTransferToUSB.TabStop = false;
			this.GBTransferToUSB.Text = "Auf USB-Stick übertragen";
			// 
			// RadioDescending
			// 
			this.RadioDescending.AutoSize = true;
			this.RadioDescending.Enabled = false;
			this.RadioDescending.Location = new System.Drawing.Point(227, 75);
			this.RadioDescending.Name = "RadioDescending";
			this.RadioDescending.Size = new System.Drawing.Size(79, 17);
			this.RadioDescending.TabIndex = 47;
			this.RadioDescending.Text = "Absteigend";
			this.RadioDescending.UseVisualStyleBackColor = true;
			// 
			// RadioAscending
			// 
			this.RadioAscending.AutoSize = true;
			this.RadioAscending.Checked = true;
			this.RadioAscending.Enabled = false;
			this.RadioAscending.Location = new System.Drawing.Point(227, 52);
			this.RadioAscending.Name = "RadioAscending";
			this.RadioAscending.Size = new System.Drawing.Size(83, 17);
			this.RadioAscending.TabIndex = 46;
			this.RadioAscending.TabStop = true;
			this.RadioAscending.Text = "Aufsteigend";
			this.RadioAscending.UseVisualStyleBackColor = true;
			this.RadioAscending.CheckedChanged += new System.EventHandler(this.RadioAscending_CheckedChanged);
			// 
			// CBDoSort
			// 
			this.CBDoSort.AutoSize = true;
			this.CBDoSort.Location = new System.Drawing.Point(202, 26);
			this.CBDoSort.Name = "CBDoSort";
			this.CBDoSort.Size = new System.Drawing.Size(196, 17);
			this.CBDoSort.TabIndex = 45;
			this.CBDoSort.Text = "Sortiere Messstellen (nach Position)";
			this.CBDoSort.UseVisualStyleBackColor = true;
			this.CBDoSort.CheckedChanged += new System.EventHandler(this.CBDoSort_CheckedChanged);
			// 
			// BtnApply
			// 
			this.BtnApply.Location = new System.Drawing.Point(20, 38);
			this.BtnApply.Name = "BtnApply";
			this.BtnApply.Size = new System.Drawing.Size(148, 45);
			this.BtnApply.TabIndex = 44;
			this.BtnApply.Text = "Auf USB-Stick übertragen";
			this.BtnApply.UseVisualStyleBackColor = true;
			this.BtnApply.Click += new System.EventHandler(this.BtnApply_Click);
			// 
			// PicActiv
			// 
			this.PicActiv.BackColor = System.Drawing.Color.Transparent;
			this.PicActiv.Image = global::Projektsoftware.Properties.Resources.RED;
			this.PicActiv.InitialImage = global::Projektsoftware.Properties.Resources.RED;
			this.PicActiv.Location = new System.Drawing.Point(374, 17);
			this.PicActiv.Name = "PicActiv";
			this.PicActiv.Size = new System.Drawing.Size(20, 20);
			this.PicActiv.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.PicActiv.TabIndex = 57;
			this.PicActiv.TabStop = false;
			// 
			// LabelDeviceActive
			// 
			this.LabelDeviceActive.AutoSize = true;
			this.LabelDeviceActive.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.LabelDeviceActive.Location = new System.Drawing.Point(331, 20);
			this.LabelDeviceActive.Name = "LabelDeviceActive";
			this.LabelDeviceActive.Size = new System.Drawing.Size(38, 14);
			this.LabelDeviceActive.TabIndex = 2;
			this.LabelDeviceActive.Text = "Aktiv:";
			// 
			// GBBuildings
			// 
			this.GBBuildings.Controls.Add(this.ListBoxBuildings);
			this.GBBuildings.Location = new System.Drawing.Point(411, 750);
			this.GBBuildings.Name = "GBBuildings";
			this.GBBuildings.Size = new System.Drawing.Size(180, 110);
			this.GBBuildings.TabIndex = 47;
			this.GBBuildings.TabStop = false;
			this.GBBuildings.Text = "Vorhandene Bauwerke";
			// 
			// ListBoxBuildings
			// 
			this.ListBoxBuildings.FormattingEnabled = true;
			this.ListBoxBuildings.Location = new System.Drawing.Point(18, 19);
			this.ListBoxBuildings.Name = "ListBoxBuildings";
			this.ListBoxBuildings.Size = new System.Drawing.Size(144, 82);
			this.ListBoxBuildings.TabIndex = 48;
			this.ListBoxBuildings.SelectedIndexChanged += new System.EventHandler(this.ListBoxBuildings_SelectedIndexChanged);
			// 
			// GBPlanMeasurementPoints
			// 
			this.GBPlanMeasurementPoints.Controls.Add(this.PanelResult);
			this.GBPlanMeasurementPoints.Location = new System.Drawing.Point(19, 566);
			this.GBPlanMeasurementPoints.Name = "GBPlanMeasurementPoints";
			this.GBPlanMeasurementPoints.Size = new System.Drawing.Size(350, 323);
			this.GBPlanMeasurementPoints.TabIndex = 43;
			this.GBPlanMeasurementPoints.TabStop = false;
			this.GBPlanMeasurementPoints.Text = "Messstellenplan";
			// 
			// PanelResult
			// 
			this.PanelResult.AutoScroll = true;
			this.PanelResult.Controls.Add(this.PictureResult);
			this.PanelResult.Dock = System.Windows.Forms.DockStyle.Fill;
			this.PanelResult.Location = new System.Drawing.Point(3, 17);
			this.PanelResult.Name = "PanelResult";
			this.PanelResult.Size = new System.Drawing.Size(344, 303);
			this.PanelResult.TabIndex = 51;
			// 
			// PictureResult
			// 
			this.PictureResult.BackColor = System.Drawing.Color.Gray;
			this.PictureResult.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.PictureResult.Location = new System.Drawing.Point(10, 5);
			this.PictureResult.Name = "PictureResult";
			this.PictureResult.Size = new System.Drawing.Size(317, 288);
			this.PictureResult.TabIndex = 50;
			this.PictureResult.TabStop = false;
			// 
			// GBScheme
			// 
			this.GBScheme.Controls.Add(this.Plus);
			this.GBScheme.Controls.Add(this.Minus);
			this.GBScheme.Controls.Add(this.MyPanel);
			this.GBScheme.Controls.Add(this.LRight);
			this.GBScheme.Controls.Add(this.LCenter);
			this.GBScheme.Controls.Add(this.LLeft);
			this.GBScheme.Location = new System.Drawing.Point(20, 181);
			this.GBScheme.Name = "GBScheme";
			this.GBScheme.Size = new System.Drawing.Size(375, 225);
			this.GBScheme.TabIndex = 19;
			this.GBScheme.TabStop = false;
			this.GBScheme.Text = "Schema Verlegeplan";
			// 
			// Plus
			// 
			this.Plus.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Plus.Location = new System.Drawing.Point(339, 40);
			this.Plus.Name = "Plus";
			this.Plus.Size = new System.Drawing.Size(25, 25);
			this.Plus.TabIndex = 23;
			this.Plus.Text = "+";
			this.Plus.UseVisualStyleBackColor = true;
			this.Plus.Click += new System.EventHandler(this.Plus_Click);
			// 
			// Minus
			// 
			this.Minus.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Minus.Location = new System.Drawing.Point(339, 66);
			this.Minus.Name = "Minus";
			this.Minus.Size = new System.Drawing.Size(25, 25);
			this.Minus.TabIndex = 23;
			this.Minus.Text = "-";
			this.Minus.UseVisualStyleBackColor = true;
			this.Minus.Click += new System.EventHandler(this.Minus_Click);
			// 
			// MyPanel
			// 
			this.MyPanel.AutoScroll = true;
			this.MyPanel.BackColor = System.Drawing.Color.Gray;
			this.MyPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.MyPanel.Controls.Add(this.CB12);
			this.MyPanel.Controls.Add(this.CB22);
			this.MyPanel.Controls.Add(this.CB11);
			this.MyPanel.Controls.Add(this.CB72);
			this.MyPanel.Controls.Add(this.CB92);
			this.MyPanel.Controls.Add(this.CB82);
			this.MyPanel.Controls.Add(this.CB62);
			this.MyPanel.Controls.Add(this.CB32);
			this.MyPanel.Controls.Add(this.CB42);
			this.MyPanel.Controls.Add(this.CB52);
			this.MyPanel.Controls.Add(this.CB02);
			this.MyPanel.Controls.Add(this.CB20);
			this.MyPanel.Controls.Add(this.CB10);
			this.MyPanel.Controls.Add(this.CB71);
			this.MyPanel.Controls.Add(this.CB70);
			this.MyPanel.Controls.Add(this.CB91);
			this.MyPanel.Controls.Add(this.CB90);
			this.MyPanel.Controls.Add(this.CB81);
			this.MyPanel.Controls.Add(this.CB80);
			this.MyPanel.Controls.Add(this.CB61);
			this.MyPanel.Controls.Add(this.CB60);
			this.MyPanel.Controls.Add(this.CB31);
			this.MyPanel.Controls.Add(this.CB30);
			this.MyPanel.Controls.Add(this.CB41);
			this.MyPanel.Controls.Add(this.CB40);
			this.MyPanel.Controls.Add(this.CB51);
			this.MyPanel.Controls.Add(this.CB50);
			this.MyPanel.Controls.Add(this.CB01);
			this.MyPanel.Controls.Add(this.CB00);
			this.MyPanel.Controls.Add(this.CB21);
			this.MyPanel.Controls.Add(this.Picture);
			this.MyPanel.Location = new System.Drawing.Point(10, 40);
			this.MyPanel.Name = "MyPanel";
			this.MyPanel.Size = new System.Drawing.Size(330, 180);
			this.MyPanel.TabIndex = 19;
			// 
			// CB12
			// 
			this.CB12.AutoSize = true;
			this.CB12.BackColor = System.Drawing.Color.Transparent;
			this.CB12.Location = new System.Drawing.Point(287, 85);
			this.CB12.Name = "CB12";
			this.CB12.Size = new System.Drawing.Size(15, 14);
			this.CB12.TabIndex = 28;
			this.CB12.UseVisualStyleBackColor = false;
			// 
			// CB22
			// 
			this.CB22.AutoSize = true;
			this.CB22.BackColor = System.Drawing.Color.Transparent;
			this.CB22.Checked = true;
			this.CB22.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB22.Location = new System.Drawing.Point(287, 145);
			this.CB22.Name = "CB22";
			this.CB22.Size = new System.Drawing.Size(15, 14);
			this.CB22.TabIndex = 31;
			this.CB22.UseVisualStyleBackColor = false;
			// 
			// CB11
			// 
			this.CB11.AutoSize = true;
			this.CB11.BackColor = System.Drawing.Color.Transparent;
			this.CB11.Checked = true;
			this.CB11.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB11.Location = new System.Drawing.Point(150, 85);
			this.CB11.Name = "CB11";
			this.CB11.Size = new System.Drawing.Size(15, 14);
			this.CB11.TabIndex = 27;
			this.CB11.UseVisualStyleBackColor = false;
			// 
			// CB72
			// 
			this.CB72.AutoSize = true;
			this.CB72.BackColor = System.Drawing.Color.Transparent;
			this.CB72.Location = new System.Drawing.Point(308, 105);
			this.CB72.Name = "CB72";
			this.CB72.Size = new System.Drawing.Size(15, 14);
			this.CB72.TabIndex = 25;
			this.CB72.UseVisualStyleBackColor = false;
			this.CB72.Visible = false;
			// 
			// CB92
			// 
			this.CB92.AutoSize = true;
			this.CB92.BackColor = System.Drawing.Color.Transparent;
			this.CB92.Location = new System.Drawing.Point(287, 159);
			this.CB92.Name = "CB92";
			this.CB92.Size = new System.Drawing.Size(15, 14);
			this.CB92.TabIndex = 25;
			this.CB92.UseVisualStyleBackColor = false;
			this.CB92.Visible = false;
			// 
			// CB82
			// 
			this.CB82.AutoSize = true;
			this.CB82.BackColor = System.Drawing.Color.Transparent;
			this.CB82.Checked = true;
			this.CB82.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB82.Location = new System.Drawing.Point(287, 125);
			this.CB82.Name = "CB82";
			this.CB82.Size = new System.Drawing.Size(15, 14);
			this.CB82.TabIndex = 25;
			this.CB82.UseVisualStyleBackColor = false;
			this.CB82.Visible = false;
			// 
			// CB62
			// 
			this.CB62.AutoSize = true;
			this.CB62.BackColor = System.Drawing.Color.Transparent;
			this.CB62.Location = new System.Drawing.Point(287, 105);
			this.CB62.Name = "CB62";
			this.CB62.Size = new System.Drawing.Size(15, 14);
			this.CB62.TabIndex = 25;
			this.CB62.UseVisualStyleBackColor = false;
			this.CB62.Visible = false;
			// 
			// CB32
			// 
			this.CB32.AutoSize = true;
			this.CB32.BackColor = System.Drawing.Color.Transparent;
			this.CB32.Location = new System.Drawing.Point(286, 4);
			this.CB32.Name = "CB32";
			this.CB32.Size = new System.Drawing.Size(15, 14);
			this.CB32.TabIndex = 25;
			this.CB32.UseVisualStyleBackColor = false;
			this.CB32.Visible = false;
			// 
			// CB42
			// 
			this.CB42.AutoSize = true;
			this.CB42.BackColor = System.Drawing.Color.Transparent;
			this.CB42.Location = new System.Drawing.Point(287, 44);
			this.CB42.Name = "CB42";
			this.CB42.Size = new System.Drawing.Size(15, 14);
			this.CB42.TabIndex = 25;
			this.CB42.UseVisualStyleBackColor = false;
			this.CB42.Visible = false;
			// 
			// CB52
			// 
			this.CB52.AutoSize = true;
			this.CB52.BackColor = System.Drawing.Color.Transparent;
			this.CB52.Checked = true;
			this.CB52.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB52.Location = new System.Drawing.Point(287, 64);
			this.CB52.Name = "CB52";
			this.CB52.Size = new System.Drawing.Size(15, 14);
			this.CB52.TabIndex = 25;
			this.CB52.UseVisualStyleBackColor = false;
			this.CB52.Visible = false;
			// 
			// CB02
			// 
			this.CB02.AutoSize = true;
			this.CB02.BackColor = System.Drawing.Color.Transparent;
			this.CB02.Location = new System.Drawing.Point(287, 24);
			this.CB02.Name = "CB02";
			this.CB02.Size = new System.Drawing.Size(15, 14);
			this.CB02.TabIndex = 25;
			this.CB02.UseVisualStyleBackColor = false;
			// 
			// CB20
			// 
			this.CB20.AutoSize = true;
			this.CB20.BackColor = System.Drawing.Color.Transparent;
			this.CB20.Location = new System.Drawing.Point(18, 145);
			this.CB20.Name = "CB20";
			this.CB20.Size = new System.Drawing.Size(15, 14);
			this.CB20.TabIndex = 29;
			this.CB20.UseVisualStyleBackColor = false;
			// 
			// CB10
			// 
			this.CB10.AutoSize = true;
			this.CB10.BackColor = System.Drawing.Color.Transparent;
			this.CB10.Location = new System.Drawing.Point(18, 85);
			this.CB10.Name = "CB10";
			this.CB10.Size = new System.Drawing.Size(15, 14);
			this.CB10.TabIndex = 26;
			this.CB10.UseVisualStyleBackColor = false;
			// 
			// CB71
			// 
			this.CB71.AutoSize = true;
			this.CB71.BackColor = System.Drawing.Color.Transparent;
			this.CB71.Checked = true;
			this.CB71.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB71.Location = new System.Drawing.Point(176, 105);
			this.CB71.Name = "CB71";
			this.CB71.Size = new System.Drawing.Size(15, 14);
			this.CB71.TabIndex = 24;
			this.CB71.UseVisualStyleBackColor = false;
			this.CB71.Visible = false;
			// 
			// CB70
			// 
			this.CB70.AutoSize = true;
			this.CB70.BackColor = System.Drawing.Color.Transparent;
			this.CB70.Location = new System.Drawing.Point(39, 105);
			this.CB70.Name = "CB70";
			this.CB70.Size = new System.Drawing.Size(15, 14);
			this.CB70.TabIndex = 23;
			this.CB70.UseVisualStyleBackColor = false;
			this.CB70.Visible = false;
			// 
			// CB91
			// 
			this.CB91.AutoSize = true;
			this.CB91.BackColor = System.Drawing.Color.Transparent;
			this.CB91.Location = new System.Drawing.Point(150, 159);
			this.CB91.Name = "CB91";
			this.CB91.Size = new System.Drawing.Size(15, 14);
			this.CB91.TabIndex = 24;
			this.CB91.UseVisualStyleBackColor = false;
			this.CB91.Visible = false;
			// 
			// CB90
			// 
			this.CB90.AutoSize = true;
			this.CB90.BackColor = System.Drawing.Color.Transparent;
			this.CB90.Checked = true;
			this.CB90.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB90.Location = new System.Drawing.Point(18, 159);
			this.CB90.Name = "CB90";
			this.CB90.Size = new System.Drawing.Size(15, 14);
			this.CB90.TabIndex = 23;
			this.CB90.UseVisualStyleBackColor = false;
			this.CB90.Visible = false;
			// 
			// CB81
			// 
			this.CB81.AutoSize = true;
			this.CB81.BackColor = System.Drawing.Color.Transparent;
			this.CB81.Location = new System.Drawing.Point(150, 125);
			this.CB81.Name = "CB81";
			this.CB81.Size = new System.Drawing.Size(15, 14);
			this.CB81.TabIndex = 24;
			this.CB81.UseVisualStyleBackColor = false;
			this.CB81.Visible = false;
			// 
			// CB80
			// 
			this.CB80.AutoSize = true;
			this.CB80.BackColor = System.Drawing.Color.Transparent;
			this.CB80.Location = new System.Drawing.Point(18, 125);
			this.CB80.Name = "CB80";
			this.CB80.Size = new System.Drawing.Size(15, 14);
			this.CB80.TabIndex = 23;
			this.CB80.UseVisualStyleBackColor = false;
			this.CB80.Visible = false;
			// 
			// CB61
			// 
			this.CB61.AutoSize = true;
			this.CB61.BackColor = System.Drawing.Color.Transparent;
			this.CB61.Location = new System.Drawing.Point(150, 105);
			this.CB61.Name = "CB61";
			this.CB61.Size = new System.Drawing.Size(15, 14);
			this.CB61.TabIndex = 24;
			this.CB61.UseVisualStyleBackColor = false;
			this.CB61.Visible = false;
			// 
			// CB60
			// 
			this.CB60.AutoSize = true;
			this.CB60.BackColor = System.Drawing.Color.Transparent;
			this.CB60.Checked = true;
			this.CB60.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB60.Location = new System.Drawing.Point(18, 105);
			this.CB60.Name = "CB60";
			this.CB60.Size = new System.Drawing.Size(15, 14);
			this.CB60.TabIndex = 23;
			this.CB60.UseVisualStyleBackColor = false;
			this.CB60.Visible = false;
			// 
			// CB31
			// 
			this.CB31.AutoSize = true;
			this.CB31.BackColor = System.Drawing.Color.Transparent;
			this.CB31.Location = new System.Drawing.Point(152, 4);
			this.CB31.Name = "CB31";
			this.CB31.Size = new System.Drawing.Size(15, 14);
			this.CB31.TabIndex = 24;
			this.CB31.UseVisualStyleBackColor = false;
			this.CB31.Visible = false;
			// 
			// CB30
			// 
			this.CB30.AutoSize = true;
			this.CB30.BackColor = System.Drawing.Color.Transparent;
			this.CB30.Checked = true;
			this.CB30.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB30.Location = new System.Drawing.Point(18, 4);
			this.CB30.Name = "CB30";
			this.CB30.Size = new System.Drawing.Size(15, 14);
			this.CB30.TabIndex = 23;
			this.CB30.UseVisualStyleBackColor = false;
			this.CB30.Visible = false;
			// 
			// CB41
			// 
			this.CB41.AutoSize = true;
			this.CB41.BackColor = System.Drawing.Color.Transparent;
			this.CB41.Checked = true;
			this.CB41.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB41.Location = new System.Drawing.Point(150, 44);
			this.CB41.Name = "CB41";
			this.CB41.Size = new System.Drawing.Size(15, 14);
			this.CB41.TabIndex = 24;
			this.CB41.UseVisualStyleBackColor = false;
			this.CB41.Visible = false;
			// 
			// CB40
			// 
			this.CB40.AutoSize = true;
			this.CB40.BackColor = System.Drawing.Color.Transparent;
			this.CB40.Location = new System.Drawing.Point(18, 44);
			this.CB40.Name = "CB40";
			this.CB40.Size = new System.Drawing.Size(15, 14);
			this.CB40.TabIndex = 23;
			this.CB40.UseVisualStyleBackColor = false;
			this.CB40.Visible = false;
			// 
			// CB51
			// 
			this.CB51.AutoSize = true;
			this.CB51.BackColor = System.Drawing.Color.Transparent;
			this.CB51.Location = new System.Drawing.Point(150, 64);
			this.CB51.Name = "CB51";
			this.CB51.Size = new System.Drawing.Size(15, 14);
			this.CB51.TabIndex = 24;
			this.CB51.UseVisualStyleBackColor = false;
			this.CB51.Visible = false;
			// 
			// CB50
			// 
			this.CB50.AutoSize = true;
			this.CB50.BackColor = System.Drawing.Color.Transparent;
			this.CB50.Location = new System.Drawing.Point(18, 64);
			this.CB50.Name = "CB50";
			this.CB50.Size = new System.Drawing.Size(15, 14);
			this.CB50.TabIndex = 23;
			this.CB50.UseVisualStyleBackColor = false;
			this.CB50.Visible = false;
			// 
			// CB01
			// 
			this.CB01.AutoSize = true;
			this.CB01.BackColor = System.Drawing.Color.Transparent;
			this.CB01.Location = new System.Drawing.Point(150, 24);
			this.CB01.Name = "CB01";
			this.CB01.Size = new System.Drawing.Size(15, 14);
			this.CB01.TabIndex = 24;
			this.CB01.UseVisualStyleBackColor = false;
			// 
			// CB00
			// 
			this.CB00.AutoSize = true;
			this.CB00.BackColor = System.Drawing.Color.Transparent;
			this.CB00.Checked = true;
			this.CB00.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CB00.Location = new System.Drawing.Point(18, 24);
			this.CB00.Name = "CB00";
			this.CB00.Size = new System.Drawing.Size(15, 14);
			this.CB00.TabIndex = 23;
			this.CB00.UseVisualStyleBackColor = false;
			// 
			// CB21
			// 
			this.CB21.AutoSize = true;
			this.CB21.BackColor = System.Drawing.Color.Transparent;
			this.CB21.Location = new System.Drawing.Point(150, 145);
			this.CB21.Name = "CB21";
			this.CB21.Size = new System.Drawing.Size(15, 14);
			this.CB21.TabIndex = 30;
			this.CB21.UseVisualStyleBackColor = false;
			// 
			// Picture
			// 
			this.Picture.BackColor = System.Drawing.Color.Gray;
			this.Picture.Location = new System.Drawing.Point(-1, 0);
			this.Picture.Name = "Picture";
			this.Picture.Size = new System.Drawing.Size(326, 176);
			this.Picture.TabIndex = 19;
			this.Picture.TabStop = false;
			// 
			// LRight
			// 
			this.LRight.AutoSize = true;
			this.LRight.BackColor = System.Drawing.Color.Transparent;
			this.LRight.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.LRight.Location = new System.Drawing.Point(283, 20);
			this.LRight.Name = "LRight";
			this.LRight.Size = new System.Drawing.Size(46, 16);
			this.LRight.TabIndex = 22;
			this.LRight.Text = "Rechts";
			// 
			// LCenter
			// 
			this.LCenter.AutoSize = true;
			this.LCenter.BackColor = System.Drawing.Color.Transparent;
			this.LCenter.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.LCenter.Location = new System.Drawing.Point(154, 20);
			this.LCenter.Name = "LCenter";
			this.LCenter.Size = new System.Drawing.Size(36, 16);
			this.LCenter.TabIndex = 21;
			this.LCenter.Text = "Mitte";
			// 
			// LLeft
			// 
			this.LLeft.AutoSize = true;
			this.LLeft.BackColor = System.Drawing.Color.Transparent;
			this.LLeft.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.LLeft.Location = new System.Drawing.Point(19, 20);
			this.LLeft.Name = "LLeft";
			this.LLeft.Size = new System.Drawing.Size(36, 16);
			this.LLeft.TabIndex = 20;
			this.LLeft.Text = "Links";
			// 
			// LabelPreMP
			// 
			this.LabelPreMP.AutoSize = true;
			this.LabelPreMP.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.LabelPreMP.Location = new System.Drawing.Point(582, 21);
			this.LabelPreMP.Name = "LabelPreMP";
			this.LabelPreMP.Size = new System.Drawing.Size(319, 16);
			this.LabelPreMP.TabIndex = 45;
			this.LabelPreMP.Text = "Vorbereitete Messungen auf dem PC (0 / 304)";
			// 
			// ComboDevices
			// 
			this.ComboDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboDevices.FormattingEnabled = true;
			this.ComboDevices.Location = new System.Drawing.Point(139, 17);
			this.ComboDevices.Name = "ComboDevices";
			this.ComboDevices.Size = new System.Drawing.Size(108, 21);
			this.ComboDevices.TabIndex = 1;
			this.ComboDevices.SelectedIndexChanged += new System.EventHandler(this.ComboDevices_SelectedIndexChanged);
			// 
			// LabelDevice
			// 
			this.LabelDevice.AutoSize = true;
			this.LabelDevice.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.LabelDevice.Location = new System.Drawing.Point(19, 20);
			this.LabelDevice.Name = "LabelDevice";
			this.LabelDevice.Size = new System.Drawing.Size(58, 14);
			this.LabelDevice.TabIndex = 0;
			this.LabelDevice.Text = "Zielgerät:";
			// 
			// GBLayer
			// 
			this.GBLayer.Controls.Add(this.ComboThirdLayer);
			this.GBLayer.Controls.Add(this.ComboSecondLayer);
			this.GBLayer.Controls.Add(this.ComboFirstLayer);
			this.GBLayer.Controls.Add(this.ComboThirdRefl);
			this.GBLayer.Controls.Add(this.ComboSecondRefl);
			this.GBLayer.Controls.Add(this.ComboFirstRefl);
			this.GBLayer.Controls.Add(this.CBThird);
			this.GBLayer.Controls.Add(this.CBSecond);
			this.GBLayer.Controls.Add(this.CBFirst);
			this.GBLayer.Location = new System.Drawing.Point(19, 416);
			this.GBLayer.Name = "GBLayer";
			this.GBLayer.Size = new System.Drawing.Size(375, 100);
			this.GBLayer.TabIndex = 32;
			this.GBLayer.TabStop = false;
			this.GBLayer.Text = "Reflektoren je Messstelle";
			// 
			// ComboThirdLayer
			// 
			this.ComboThirdLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboThirdLayer.Enabled = false;
			this.ComboThirdLayer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ComboThirdLayer.FormattingEnabled = true;
			this.ComboThirdLayer.Location = new System.Drawing.Point(68, 69);
			this.ComboThirdLayer.Name = "ComboThirdLayer";
			this.ComboThirdLayer.Size = new System.Drawing.Size(130, 21);
			this.ComboThirdLayer.TabIndex = 40;
			// 
			// ComboSecondLayer
			// 
			this.ComboSecondLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboSecondLayer.Enabled = false;
			this.ComboSecondLayer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ComboSecondLayer.FormattingEnabled = true;
			this.ComboSecondLayer.Location = new System.Drawing.Point(68, 46);
			this.ComboSecondLayer.Name = "ComboSecondLayer";
			this.ComboSecondLayer.Size = new System.Drawing.Size(130, 21);
			this.ComboSecondLayer.TabIndex = 37;
			// 
			// ComboFirstLayer
			// 
			this.ComboFirstLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboFirstLayer.Enabled = false;
			this.ComboFirstLayer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ComboFirstLayer.FormattingEnabled = true;
			this.ComboFirstLayer.Location = new System.Drawing.Point(68, 23);
			this.ComboFirstLayer.Name = "ComboFirstLayer";
			this.ComboFirstLayer.Size = new System.Drawing.Size(130, 21);
			this.ComboFirstLayer.TabIndex = 34;
			// 
			// ComboThirdRefl
			// 
			this.ComboThirdRefl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboThirdRefl.Enabled = false;
			this.ComboThirdRefl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ComboThirdRefl.FormattingEnabled = true;
			this.ComboThirdRefl.Location = new System.Drawing.Point(227, 69);
			this.ComboThirdRefl.Name = "ComboThirdRefl";
			this.ComboThirdRefl.Size = new System.Drawing.Size(130, 21);
			this.ComboThirdRefl.TabIndex = 41;
			// 
			// ComboSecondRefl
			// 
			this.ComboSecondRefl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboSecondRefl.Enabled = false;
			this.ComboSecondRefl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ComboSecondRefl.FormattingEnabled = true;
			this.ComboSecondRefl.Location = new System.Drawing.Point(227, 46);
			this.ComboSecondRefl.Name = "ComboSecondRefl";
			this.ComboSecondRefl.Size = new System.Drawing.Size(130, 21);
			this.ComboSecondRefl.TabIndex = 38;
			// 
			// ComboFirstRefl
			// 
			this.ComboFirstRefl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ComboFirstRefl.Enabled = false;
			this.ComboFirstRefl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ComboFirstRefl.FormattingEnabled = true;
			this.ComboFirstRefl.Location = new System.Drawing.Point(227, 23);
			this.ComboFirstRefl.Name = "ComboFirstRefl";
			this.ComboFirstRefl.Size = new System.Drawing.Size(130, 21);
			this.ComboFirstRefl.TabIndex = 35;
			// 
			// CBThird
			// 
			this.CBThird.AutoSize = true;
			this.CBThird.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.CBThird.Location = new System.Drawing.Point(21, 72);
			this.CBThird.Name = "CBThird";
			this.CBThird.Size = new System.Drawing.Size(15, 14);
			this.CBThird.TabIndex = 39;
			this.CBThird.UseVisualStyleBackColor = true;
			this.CBThird.CheckedChanged += new System.EventHandler(this.CBT_CheckedChanged);
			// 
			// CBSecond
			// 
			this.CBSecond.AutoSize = true;
			this.CBSecond.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.CBSecond.Location = new System.Drawing.Point(21, 49);
			this.CBSecond.Name = "CBSecond";
			this.CBSecond.Size = new System.Drawing.Size(15, 14);
			this.CBSecond.TabIndex = 36;
			this.CBSecond.UseVisualStyleBackColor = true;
			this.CBSecond.CheckedChanged += new System.EventHandler(this.CBB_CheckedChanged);
			// 
			// CBFirst
			// 
			this.CBFirst.AutoSize = true;
			this.CBFirst.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.CBFirst.Location = new System.Drawing.Point(21, 26);
			this.CBFirst.Name = "CBFirst";
			this.CBFirst.Size = new System.Drawing.Size(15, 14);
			this.CBFirst.TabIndex = 33;
			this.CBFirst.UseVisualStyleBackColor = true;
			this.CBFirst.CheckedChanged += new System.EventHandler(this.CBD_CheckedChanged);
			// 
			// GBPreSettings
			// 
			this.GBPreSettings.Controls.Add(this.TBBuilding);
			this.GBPreSettings.Controls.Add(this.LBuilding);
			this.GBPreSettings.Controls.Add(this.LStepUnit);
			this.GBPreSettings.Controls.Add(this.LabelIncr);
			this.GBPreSettings.Controls.Add(this.TBStep);
			this.GBPreSettings.Controls.Add(this.LSubTo);
			this.GBPreSettings.Controls.Add(this.LMainTo);
			this.GBPreSettings.Controls.Add(this.LEnd);
			this.GBPreSettings.Controls.Add(this.LSubFrom);
			this.GBPreSettings.Controls.Add(this.LMainFrom);
			this.GBPreSettings.Controls.Add(this.LBegin);
			this.GBPreSettings.Controls.Add(this.TBSubEnd);
			this.GBPreSettings.Controls.Add(this.TBMainEnd);
			this.GBPreSettings.Controls.Add(this.TBSubStart);
			this.GBPreSettings.Controls.Add(this.TBMainStart);
			this.GBPreSettings.Location = new System.Drawing.Point(19, 51);
			this.GBPreSettings.Name = "GBPreSettings";
			this.GBPreSettings.Size = new System.Drawing.Size(375, 120);
			this.GBPreSettings.TabIndex = 3;
			this.GBPreSettings.TabStop = false;
			this.GBPreSettings.Text = "Angabe Bauprojekt";
			// 
			// TBBuilding
			// 
			this.TBBuilding.Location = new System.Drawing.Point(82, 22);
			this.TBBuilding.MaxLength = 5;
			this.TBBuilding.Name = "TBBuilding";
			this.TBBuilding.Size = new System.Drawing.Size(107, 21);
			this.TBBuilding.TabIndex = 5;
			this.TBBuilding.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			// 
			// LBuilding
			// 
			this.LBuilding.AutoSize = true;
			this.LBuilding.Location = new System.Drawing.Point(20, 25);
			this.LBuilding.Name = "LBuilding";
			this.LBuilding.Size = new System.Drawing.Size(52, 13);
			this.LBuilding.TabIndex = 4;
			this.LBuilding.Text = "Bauwerk:";
			// 
			// LStepUnit
			// 
			this.LStepUnit.AutoSize = true;
			this.LStepUnit.Location = new System.Drawing.Point(327, 79);
			this.LStepUnit.Name = "LStepUnit";
			this.LStepUnit.Size = new System.Drawing.Size(15, 13);
			this.LStepUnit.TabIndex = 18;
			this.LStepUnit.Text = "m";
			// 
			// LabelIncr
			// 
			this.LabelIncr.AutoSize = true;
			this.LabelIncr.Location = new System.Drawing.Point(282, 56);
			this.LabelIncr.Name = "LabelIncr";
			this.LabelIncr.Size = new System.Drawing.Size(68, 13);
			this.LabelIncr.TabIndex = 16;
			this.LabelIncr.Text = "Schrittweite:";
			// 
			// TBStep
			// 
			this.TBStep.Location = new System.Drawing.Point(282, 75);
			this.TBStep.Name = "TBStep";
			this.TBStep.Size = new System.Drawing.Size(40, 21);
			this.TBStep.TabIndex = 17;
			this.TBStep.Text = "50";
			this.TBStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// LSubTo
			// 
			this.LSubTo.AutoSize = true;
			this.LSubTo.Location = new System.Drawing.Point(214, 91);
			this.LSubTo.Name = "LSubTo";
			this.LSubTo.Size = new System.Drawing.Size(15, 13);
			this.LSubTo.TabIndex = 15;
			this.LSubTo.Text = "m";
			// 
			// LMainTo
			// 
			this.LMainTo.AutoSize = true;
			this.LMainTo.Location = new System.Drawing.Point(126, 91);
			this.LMainTo.Name = "LMainTo";
			this.LMainTo.Size = new System.Drawing.Size(20, 13);
			this.LMainTo.TabIndex = 13;
			this.LMainTo.Text = "km";
			// 
			// LEnd
			// 
			this.LEnd.AutoSize = true;
			this.LEnd.Location = new System.Drawing.Point(20, 90);
			this.LEnd.Name = "LEnd";
			this.LEnd.Size = new System.Drawing.Size(35, 13);
			this.LEnd.TabIndex = 11;
			this.LEnd.Text = "Ende:";
			// 
			// LSubFrom
			// 
			this.LSubFrom.AutoSize = true;
			this.LSubFrom.Location = new System.Drawing.Point(214, 60);
			this.LSubFrom.Name = "LSubFrom";
			this.LSubFrom.Size = new System.Drawing.Size(15, 13);
			this.LSubFrom.TabIndex = 10;
			this.LSubFrom.Text = "m";
			// 
			// LMainFrom
			// 
			this.LMainFrom.AutoSize = true;
			this.LMainFrom.Location = new System.Drawing.Point(126, 60);
			this.LMainFrom.Name = "LMainFrom";
			this.LMainFrom.Size = new System.Drawing.Size(20, 13);
			this.LMainFrom.TabIndex = 8;
			this.LMainFrom.Text = "km";
			// 
			// LBegin
			// 
			this.LBegin.AutoSize = true;
			this.LBegin.Location = new System.Drawing.Point(20, 59);
			this.LBegin.Name = "LBegin";
			this.LBegin.Size = new System.Drawing.Size(43, 13);
			this.LBegin.TabIndex = 6;
			this.LBegin.Text = "Beginn:";
			// 
			// TBSubEnd
			// 
			this.TBSubEnd.Location = new System.Drawing.Point(170, 87);
			this.TBSubEnd.Name = "TBSubEnd";
			this.TBSubEnd.Size = new System.Drawing.Size(40, 21);
			this.TBSubEnd.TabIndex = 14;
			this.TBSubEnd.Text = "0";
			this.TBSubEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// TBMainEnd
			// 
			this.TBMainEnd.Location = new System.Drawing.Point(82, 87);
			this.TBMainEnd.Name = "TBMainEnd";
			this.TBMainEnd.Size = new System.Drawing.Size(40, 21);
			this.TBMainEnd.TabIndex = 12;
			this.TBMainEnd.Text = "0";
			this.TBMainEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// TBSubStart
			// 
			this.TBSubStart.Location = new System.Drawing.Point(170, 56);
			this.TBSubStart.Name = "TBSubStart";
			this.TBSubStart.Size = new System.Drawing.Size(40, 21);
			this.TBSubStart.TabIndex = 9;
			this.TBSubStart.Text = "0";
			this.TBSubStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// TBMainStart
			// 
			this.TBMainStart.Location = new System.Drawing.Point(82, 56);
			this.TBMainStart.Name = "TBMainStart";
			this.TBMainStart.Size = new System.Drawing.Size(40, 21);
			this.TBMainStart.TabIndex = 7;
			this.TBMainStart.Text = "0";
			this.TBMainStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// BtnCreateMP
			// 
			this.BtnCreateMP.Location = new System.Drawing.Point(19, 526);
			this.BtnCreateMP.Name = "BtnCreateMP";
			this.BtnCreateMP.Size = new System.Drawing.Size(375, 30);
			this.BtnCreateMP.TabIndex = 42;
			this.BtnCreateMP.Text = "Messplan erstellen";
			this.BtnCreateMP.UseVisualStyleBackColor = true;
			this.BtnCreateMP.Click += new System.EventHandler(this.BtnCreateMP_Click);
			// 
			// MyContextMenu
			// 
			this.MyContextMenu.Name = "MyContextMenu";
			this.MyContextMenu.Size = new System.Drawing.Size(61, 4);
			this.MyContextMenu.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.MyContextMenu_ItemClicked);
			// 
			// MPCreator
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.Panel);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.MinimumSize = new System.Drawing.Size(300, 300);
			this.Name = "MPCreator";
			this.Size = new System.Drawing.Size(1200, 900);
			this.Resize += new System.EventHandler(this.MPCreator_Resize);
			this.Panel.ResumeLayout(false);
			this.Panel.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.TableMP)).EndInit();
			this.GBTransferToUSB.ResumeLayout(false);
			this.GBTransferToUSB.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.PicActiv)).EndInit();
			this.GBBuildings.ResumeLayout(false);
			this.GBPlanMeasurementPoints.ResumeLayout(false);
			this.PanelResult.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.PictureResult)).EndInit();
			this.GBScheme.ResumeLayout(false);
			this.GBScheme.PerformLayout();
			this.MyPanel.ResumeLayout(false);
			this.MyPanel.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.Picture)).EndInit();
			this.GBLayer.ResumeLayout(false);
			this.GBLayer.PerformLayout();
			this.GBPreSettings.ResumeLayout(false);
			this.GBPreSettings.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.Panel Panel;
		private System.Windows.Forms.CheckBox CB22;
		private System.Windows.Forms.CheckBox CB21;
		private System.Windows.Forms.CheckBox CB20;
		private System.Windows.Forms.CheckBox CB12;
		private System.Windows.Forms.CheckBox CB11;
		private System.Windows.Forms.CheckBox CB10;
		private System.Windows.Forms.CheckBox CB02;
		private System.Windows.Forms.CheckBox CB01;
		private System.Windows.Forms.CheckBox CB00;
		private System.Windows.Forms.PictureBox Picture;
		private System.Windows.Forms.DataGridView TableMP;
		private System.Windows.Forms.GroupBox GBPreSettings;
		private System.Windows.Forms.TextBox TBSubEnd;
		private System.Windows.Forms.TextBox TBMainEnd;
		private System.Windows.Forms.TextBox TBSubStart;
		private System.Windows.Forms.TextBox TBMainStart;
		private System.Windows.Forms.Label LBegin;
		private System.Windows.Forms.Label LMainFrom;
		private System.Windows.Forms.Label LSubTo;
		private System.Windows.Forms.Label LMainTo;
		private System.Windows.Forms.Label LEnd;
		private System.Windows.Forms.Label LSubFrom;
		private System.Windows.Forms.Label LStepUnit;
		private System.Windows.Forms.Label LabelIncr;
		private System.Windows.Forms.TextBox TBStep;
		private System.Windows.Forms.Button BtnCreateMP;
		private System.Windows.Forms.GroupBox GBLayer;
		private System.Windows.Forms.ComboBox ComboFirstRefl;
		private System.Windows.Forms.CheckBox CBThird;
		private System.Windows.Forms.CheckBox CBSecond;
		private System.Windows.Forms.CheckBox CBFirst;
		private System.Windows.Forms.ComboBox ComboThirdRefl;
		private System.Windows.Forms.ComboBox ComboSecondRefl;
		private System.Windows.Forms.TextBox TBBuilding;
		private System.Windows.Forms.Label LBuilding;
		private System.Windows.Forms.Label LRight;
		private System.Windows.Forms.Label LCenter;
		private System.Windows.Forms.Label LLeft;
		private System.Windows.Forms.Button BtnApply;
		private System.Windows.Forms.ComboBox ComboDevices;
		private System.Windows.Forms.Label LabelDevice;
		private System.Windows.Forms.Label LabelPreMP;
		private System.Windows.Forms.ComboBox ComboThirdLayer;
		private System.Windows.Forms.ComboBox ComboSecondLayer;
		private System.Windows.Forms.ComboBox ComboFirstLayer;
		private System.Windows.Forms.PictureBox PictureResult;
		private System.Windows.Forms.ContextMenuStrip MyContextMenu;
		private System.Windows.Forms.Panel PanelResult;
		private System.Windows.Forms.GroupBox GBScheme;
		private System.Windows.Forms.GroupBox GBPlanMeasurementPoints;
		private System.Windows.Forms.GroupBox GBBuildings;
		private System.Windows.Forms.ListBox ListBoxBuildings;
		private System.Windows.Forms.Label LabelDeviceActive;
		private System.Windows.Forms.PictureBox PicActiv;
		private System.Windows.Forms.GroupBox GBTransferToUSB;
		private System.Windows.Forms.RadioButton RadioDescending;
		private System.Windows.Forms.RadioButton RadioAscending;
		private System.Windows.Forms.CheckBox CBDoSort;
		private System.Windows.Forms.DataGridViewTextBoxColumn PreSaveLocation;
		private System.Windows.Forms.DataGridViewTextBoxColumn PreBuilding;
		private System.Windows.Forms.DataGridViewTextBoxColumn PrePosMain;
		private System.Windows.Forms.DataGridViewTextBoxColumn PrePosSub;
		private System.Windows.Forms.DataGridViewComboBoxColumn PreReflector;
		private System.Windows.Forms.DataGridViewComboBoxColumn PreLayer;
		private System.Windows.Forms.DataGridViewComboBoxColumn PreAxis;
        private System.Windows.Forms.Panel MyPanel;
        private System.Windows.Forms.Button Plus;
        private System.Windows.Forms.Button Minus;
        private System.Windows.Forms.CheckBox CB72;
        private System.Windows.Forms.CheckBox CB92;
        private System.Windows.Forms.CheckBox CB82;
        private System.Windows.Forms.CheckBox CB62;
        private System.Windows.Forms.CheckBox CB32;
        private System.Windows.Forms.CheckBox CB42;
        private System.Windows.Forms.CheckBox CB52;
        private System.Windows.Forms.CheckBox CB71;
        private System.Windows.Forms.CheckBox CB70;
        private System.Windows.Forms.CheckBox CB91;
        private System.Windows.Forms.CheckBox CB90;
        private System.Windows.Forms.CheckBox CB81;
        private System.Windows.Forms.CheckBox CB80;
        private System.Windows.Forms.CheckBox CB61;
        private System.Windows.Forms.CheckBox CB60;
        private System.Windows.Forms.CheckBox CB31;
        private System.Windows.Forms.CheckBox CB30;
        private System.Windows.Forms.CheckBox CB41;
        private System.Windows.Forms.CheckBox CB40;
        private System.Windows.Forms.CheckBox CB51;
        private System.Windows.Forms.CheckBox CB50;
	}
}
