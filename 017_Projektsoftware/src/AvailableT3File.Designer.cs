namespace Projektsoftware
{
    partial class AvailableT3File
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

        private System.Windows.Forms.Panel Panel;
        public System.Windows.Forms.TextBox TBFriendlyName;
        public System.Windows.Forms.CheckBox CBChoose;
        public System.Windows.Forms.TextBox TBPath;

        /// <summary> 
        /// Die erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.Panel = new System.Windows.Forms.Panel();
            this.TBPath = new System.Windows.Forms.TextBox();
            this.TBFriendlyName = new System.Windows.Forms.TextBox();
            this.CBChoose = new System.Windows.Forms.CheckBox();
            this.Panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // Panel
            // 
            this.Panel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Panel.Controls.Add(this.TBPath);
            this.Panel.Controls.Add(this.TBFriendlyName);
            this.Panel.Controls.Add(this.CBChoose);
            this.Panel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Panel.Location = new System.Drawing.Point(0, 0);
            this.Panel.Name = "Panel";
            this.Panel.Size = new System.Drawing.Size(430, 29);
            this.Panel.TabIndex = 0;
            // 
            // TBPath
            // 
            this.TBPath.Location = new System.Drawing.Point(253, 3);
            this.TBPath.Name = "TBPath";
            this.TBPath.ReadOnly = true;
            this.TBPath.Size = new System.Drawing.Size(170, 21);
            this.TBPath.TabIndex = 3;
            // 
            // TBFriendlyName
            // 
            this.TBFriendlyName.ForeColor = System.Drawing.SystemColors.GrayText;
            this.TBFriendlyName.Location = new System.Drawing.Point(30, 3);
            this.TBFriendlyName.MaxLength = 20;
            this.TBFriendlyName.Name = "TBFriendlyName";
            this.TBFriendlyName.Size = new System.Drawing.Size(214, 21);
            this.TBFriendlyName.TabIndex = 1;
            this.TBFriendlyName.TextChanged += new System.EventHandler(this.TBFriendlyName_TextChanged);
            this.TBFriendlyName.Leave += new System.EventHandler(this.TBFriendlyName_Leave);
            this.TBFriendlyName.Enter += new System.EventHandler(this.TBFriendlyName_Enter);
            // 
            // CBChoose
            // 
            this.CBChoose.AutoSize = true;
            this.CBChoose.Location = new System.Drawing.Point(10, 6);
            this.CBChoose.Name = "CBChoose";
            this.CBChoose.Size = new System.Drawing.Size(15, 14);
            this.CBChoose.TabIndex = 0;
            this.CBChoose.UseVisualStyleBackColor = true;
            this.CBChoose.CheckedChanged += new System.EventHandler(this.CBChoose_CheckedChanged);
            // 
            // AvailableT3File
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.Panel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Name = "AvailableT3File";
            this.Size = new System.Drawing.Size(430, 29);
            this.Panel.ResumeLayout(false);
            this.Panel.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
