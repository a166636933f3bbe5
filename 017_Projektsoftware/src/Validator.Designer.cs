namespace Projektsoftware
{
    partial class Validator
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;


        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose( bool disposing )
        {
            if ( disposing && ( components != null ) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }


        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Validator));
            this.LabelDescr = new System.Windows.Forms.Label();
            this.TBLicenceKey = new System.Windows.Forms.MaskedTextBox();
            this.BtnOK = new System.Windows.Forms.Button();
            this.BtnAbort = new System.Windows.Forms.Button();

            this.SuspendLayout();
            // 
            // LabelDescr
            // 
            resources.ApplyResources(this.LabelDescr, "LabelDescr");
            this.LabelDescr.Name = "LabelDescr";
            // 
            // TBLicenceKey
            // 
            resources.ApplyResources(this.TBLicenceKey, "TBLicenceKey");
            this.TBLicenceKey.Name = "TBLicenceKey";
            this.TBLicenceKey.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TBLicenceKey_KeyPress);
            // 
            // BtnOK
            // 
            resources.ApplyResources(this.BtnOK, "BtnOK");
            this.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.BtnOK.Name = "BtnOK";
            this.BtnOK.UseVisualStyleBackColor = true;
            this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // BtnAbort
            // 
            resources.ApplyResources(this.BtnAbort, "BtnAbort");
            this.BtnAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.BtnAbort.Name = "BtnAbort";
            this.BtnAbort.UseVisualStyleBackColor = true;
            this.BtnAbort.Click += new System.EventHandler(this.BtnAbort_Click);
            // 
            // Validator
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.BtnAbort);
            this.Controls.Add(this.BtnOK);
            this.Controls.Add(this.TBLicenceKey);
            this.Controls.Add(this.LabelDescr);
            this.Name = "Validator";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label LabelDescr;
        private System.Windows.Forms.MaskedTextBox TBLicenceKey;
        private System.Windows.Forms.Button BtnOK;
        private System.Windows.Forms.Button BtnAbort;
    }
}
