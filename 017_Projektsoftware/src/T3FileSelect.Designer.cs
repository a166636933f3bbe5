namespace Projektsoftware
{
    partial class T3FileSelect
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(T3FileSelect));
            this.MyPanel = new System.Windows.Forms.Panel();
            this.BtnOK = new System.Windows.Forms.Button();
            this.LabelInfo = new System.Windows.Forms.Label();
            this.LabelPath = new System.Windows.Forms.Label();
            this.LabelFriendlyName = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // MyPanel
            // 
            resources.ApplyResources(this.MyPanel, "MyPanel");
            this.MyPanel.BackColor = System.Drawing.SystemColors.ControlDark;
            this.MyPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.MyPanel.Name = "MyPanel";
            // 
            // BtnOK
            // 
            this.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.BtnOK, "BtnOK");
            this.BtnOK.Name = "BtnOK";
            this.BtnOK.UseVisualStyleBackColor = true;
            this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // LabelInfo
            // 
            resources.ApplyResources(this.LabelInfo, "LabelInfo");
            this.LabelInfo.Name = "LabelInfo";
            // 
            // LabelPath
            // 
            resources.ApplyResources(this.LabelPath, "LabelPath");
            this.LabelPath.Name = "LabelPath";
            // 
            // LabelFriendlyName
            // 
            resources.ApplyResources(this.LabelFriendlyName, "LabelFriendlyName");
            this.LabelFriendlyName.Name = "LabelFriendlyName";
            // 
            // T3FileSelect
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.LabelFriendlyName);
            this.Controls.Add(this.LabelPath);
            this.Controls.Add(this.LabelInfo);
            this.Controls.Add(this.BtnOK);
            this.Controls.Add(this.MyPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "T3FileSelect";
            this.ShowIcon = false;
            this.Load += new System.EventHandler(this.T3FileSelect_Load);
            this.Shown += new System.EventHandler(this.T3FileSelect_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.T3FileSelect_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Panel MyPanel;
        private System.Windows.Forms.Button BtnOK;
        private System.Windows.Forms.Label LabelInfo;
        private System.Windows.Forms.Label LabelPath;
        private System.Windows.Forms.Label LabelFriendlyName;
    }
}
