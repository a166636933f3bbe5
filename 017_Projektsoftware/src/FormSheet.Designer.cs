namespace Projektsoftware
{
    partial class FormSheet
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
        /// Der Inhalt der Methode darf nicht dalvitix dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.ScrollpanelStatic = new System.Windows.Forms.Panel();
            this.ScrollpanelScrolling = new System.Windows.Forms.Panel();
            this.SmartTable = new SelfMadeControls.SmartTableControl();
            this.ScrollpanelStatic.SuspendLayout();
            this.ScrollpanelScrolling.SuspendLayout();
            this.SuspendLayout();
            // 
            // ScrollpanelStatic
            // 
            this.ScrollpanelStatic.AutoScroll = true;
            this.ScrollpanelStatic.BackColor = System.Drawing.Color.White;
            this.ScrollpanelStatic.Controls.Add(this.ScrollpanelScrolling);
            this.ScrollpanelStatic.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ScrollpanelStatic.Location = new System.Drawing.Point(0, 0);
            this.ScrollpanelStatic.Name = "ScrollpanelStatic";
            this.ScrollpanelStatic.Size = new System.Drawing.Size(813, 494);
            this.ScrollpanelStatic.TabIndex = 0;
            // 
            // ScrollpanelScrolling
            // 
            this.ScrollpanelScrolling.Controls.Add(this.SmartTable);
            this.ScrollpanelScrolling.Location = new System.Drawing.Point(0, 0);
            this.ScrollpanelScrolling.Name = "ScrollpanelScrolling";
            this.ScrollpanelScrolling.Size = new System.Drawing.Size(796, 474);
            this.ScrollpanelScrolling.TabIndex = 2;
            // 
            // SmartTable
            // 
            this.SmartTable.AutoScrollMargin = new System.Drawing.Size(0, 0);
            this.SmartTable.AutoScrollMinSize = new System.Drawing.Size(0, 0);
            this.SmartTable.BkgColor = System.Drawing.Color.White;
            this.SmartTable.CaptionBkgColor = System.Drawing.Color.Black;
            this.SmartTable.CellBorderThreeDStyle = GeneralHelpers.DrawingHelpers.ThreeDStyle.ThreeDLine;
            this.SmartTable.ColCount = 1;
            this.SmartTable.ColHeadersVisible = false;
            this.SmartTable.Dock = System.Windows.Forms.DockStyle.Top;
            this.SmartTable.EnableMoveHorzPageBreaks = false;
            this.SmartTable.EnableMoveVertPageBreaks = false;
            this.SmartTable.GridColor = System.Drawing.Color.Black;
            this.SmartTable.HeaderBkgColor = System.Drawing.Color.White;
            this.SmartTable.HeaderTxtColor = System.Drawing.Color.Black;
            this.SmartTable.HorizontalScrollingOffset = 0;
            this.SmartTable.Location = new System.Drawing.Point(0, 0);
            this.SmartTable.MyDoubleBuffered = true;
            this.SmartTable.Name = "SmartTable";
            this.SmartTable.RowCount = 0;
            this.SmartTable.RowHeadersVisible = false;
            this.SmartTable.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.SmartTable.SelectionColor = System.Drawing.Color.Transparent;
            this.SmartTable.ShowCaption = false;
            this.SmartTable.ShowCellToolTip = false;
            this.SmartTable.ShowLeftRuler = false;
            this.SmartTable.ShowTopRuler = false;
            this.SmartTable.Size = new System.Drawing.Size(796, 458);
            this.SmartTable.TabIndex = 1;
            this.SmartTable.TableName = global::Projektsoftware.Properties.Resources.IDS_TRM_POSITION_TO_CENTERLINE3;
            this.SmartTable.TxtColor = System.Drawing.Color.Black;
            this.SmartTable.MyCellLeftMouseClick += new DALVITIX_SCAN_TX_Lib.Events.CellMouseLeftClickEventHandler(this.SmartTable_MyCellLeftMouseClick);
            this.SmartTable.Resize += new System.EventHandler(this.SmartTable_Resize);
            this.SmartTable.MyCellMouseEnter += new DALVITIX_SCAN_TX_Lib.Events.CellMouseEnterEventHandler(this.SmartTable_MyCellMouseEnter);
            this.SmartTable.MyCellMouseLeave += new DALVITIX_SCAN_TX_Lib.Events.CellMouseLeaveEventHandler(this.SmartTable_MyCellMouseLeave);
            // 
            // FormSheet
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.DimGray;
            this.Controls.Add(this.ScrollpanelStatic);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "FormSheet";
            this.Size = new System.Drawing.Size(813, 494);
            this.Resize += new System.EventHandler(this.FormSheet_Resize);
            this.ScrollpanelStatic.ResumeLayout(false);
            this.ScrollpanelScrolling.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel ScrollpanelStatic;
        private System.Windows.Forms.Panel ScrollpanelScrolling;
        private SelfMadeControls.SmartTableControl SmartTable;
    }
}
