namespace Projektsoftware
{
    partial class TwoOrThreeLayer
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TwoOrThreeLayer));
            this.BtnTwoLayer = new System.Windows.Forms.Button();
            this.BtnThreeLayer = new System.Windows.Forms.Button();
            this.LabelDescr = new System.Windows.Forms.Label();

            this.SuspendLayout();
            // 
            // BtnTwoLayer
            // 
            resources.ApplyResources(this.BtnTwoLayer, "BtnTwoLayer");
            this.BtnTwoLayer.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.BtnTwoLayer.Name = "BtnTwoLayer";
            this.BtnTwoLayer.UseVisualStyleBackColor = true;
            this.BtnTwoLayer.Click += new System.EventHandler(this.BtnTwoLayer_Click);
            // 
            // BtnThreeLayer
            // 
            resources.ApplyResources(this.BtnThreeLayer, "BtnThreeLayer");
            this.BtnThreeLayer.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.BtnThreeLayer.Name = "BtnThreeLayer";
            this.BtnThreeLayer.UseVisualStyleBackColor = true;
            this.BtnThreeLayer.Click += new System.EventHandler(this.BtnThreeLayer_Click);
            // 
            // LabelDescr
            // 
            resources.ApplyResources(this.LabelDescr, "LabelDescr");
            this.LabelDescr.Name = "LabelDescr";
            // 
            // TwoOrThreeLayer
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ControlBox = false;
            this.Controls.Add(this.LabelDescr);
            this.Controls.Add(this.BtnThreeLayer);
            this.Controls.Add(this.BtnTwoLayer);
            this.Name = "TwoOrThreeLayer";
            this.Shown += new System.EventHandler(this.TwoOrThreeLayer_Shown);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Button BtnTwoLayer;
        private System.Windows.Forms.Button BtnThreeLayer;
        private System.Windows.Forms.Label LabelDescr;
    }
}
