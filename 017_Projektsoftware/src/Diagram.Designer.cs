namespace Projektsoftware
{
    partial class Diagram
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Diagram));
            this.image = new System.Windows.Forms.PictureBox();
            this.toolTipDiagram = new System.Windows.Forms.ToolTip(this.components);
            this.legend = new System.Windows.Forms.PictureBox();
            this.comboWindow = new System.Windows.Forms.ComboBox();
            this.title = new System.Windows.Forms.Label();
            this.PicturePanel = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.image)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.legend)).BeginInit();
            this.PicturePanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // image
            // 
            this.image.BackColor = System.Drawing.SystemColors.ControlDarkDark;
            this.image.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.image, "image");
            this.image.Name = "image";
            this.image.TabStop = false;
            this.image.MouseLeave += new System.EventHandler(this.image_MouseLeave);
            this.image.MouseMove += new System.Windows.Forms.MouseEventHandler(this.image_MouseMove);
            this.image.MouseDown += new System.Windows.Forms.MouseEventHandler(this.image_MouseDown);
            this.image.MouseUp += new System.Windows.Forms.MouseEventHandler(this.image_MouseUp);
            // 
            // toolTipDiagram
            // 
            this.toolTipDiagram.AutomaticDelay = 200;
            this.toolTipDiagram.AutoPopDelay = 3000;
            this.toolTipDiagram.InitialDelay = 200;
            this.toolTipDiagram.ReshowDelay = 40;
            // 
            // legend
            // 
            this.legend.BackColor = System.Drawing.SystemColors.ControlDarkDark;
            this.legend.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.legend, "legend");
            this.legend.Name = "legend";
            this.legend.TabStop = false;
            // 
            // comboWindow
            // 
            this.comboWindow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.comboWindow, "comboWindow");
            this.comboWindow.FormattingEnabled = true;
            this.comboWindow.Items.AddRange(new object[] {
            resources.GetString("comboWindow.Items"),
            resources.GetString("comboWindow.Items1"),
            resources.GetString("comboWindow.Items2"),
            resources.GetString("comboWindow.Items3"),
            resources.GetString("comboWindow.Items4"),
            resources.GetString("comboWindow.Items5"),
            resources.GetString("comboWindow.Items6")});
            this.comboWindow.Name = "comboWindow";
            this.comboWindow.SelectedIndexChanged += new System.EventHandler(this.comboWindow_SelectedIndexChanged);
            // 
            // title
            // 
            resources.ApplyResources(this.title, "title");
            this.title.Name = "title";
            // 
            // PicturePanel
            // 
            this.PicturePanel.Controls.Add(this.image);
            resources.ApplyResources(this.PicturePanel, "PicturePanel");
            this.PicturePanel.Name = "PicturePanel";
            // 
            // Diagram
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.ControlLight;
            this.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Controls.Add(this.PicturePanel);
            this.Controls.Add(this.title);
            this.Controls.Add(this.comboWindow);
            this.Controls.Add(this.legend);
            this.Name = "Diagram";
            this.Resize += new System.EventHandler(this.Diagram_Resize);
            ((System.ComponentModel.ISupportInitialize)(this.image)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.legend)).EndInit();
            this.PicturePanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.PictureBox image;
        private System.Windows.Forms.ToolTip toolTipDiagram;
        private System.Windows.Forms.PictureBox legend;
        public System.Windows.Forms.ComboBox comboWindow;
        private System.Windows.Forms.Label title;
        private System.Windows.Forms.Panel PicturePanel;
    }
}
