/*
 * Shows a fixed-size dialog of general application settings and moves them between its controls
 * and a GeneralSettings object. The constructor builds the controls and grows the language box to
 * fit the visible language buttons. It shifts the groups below that box to match, then loads the
 * stored values into the controls through ReadSettings. Pressing OK runs ApplySettings, which
 * copies every control state into a fresh GeneralSettings and calls WriteSettings, and then sets
 * the dialog result. Checking the metric or imperial button relabels the two unit-size buttons
 * according to the language code that GeneralSettings reports.
 */
namespace Projektsoftware
{
    using MIT_SCAN_TX_Lib;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class FormGeneralSettings : Form
    {
        private IContainer components = null;
        private GroupBox GBLanguage;
        private GroupBox GBUnits;
        private GroupBox GBMultMeas;
        private RadioButton RBEnglish;
        private RadioButton RBGerman;
        private RadioButton RBImpUnit;
        private RadioButton RBIntUnit;
        private Button BtnOK;
        private GroupBox GBPlausibilty;
        private CheckBox CBShowPlausibilty;
        private GroupBox GBShowPreview;
        private CheckBox CBShowPreview;
        /// <summary>
        /// RBSmallUnit and RBBigUnit sit in panel1, a separate radio group from RBIntUnit and
        /// RBImpUnit, so one button from each pair can be checked at the same time.
        /// </summary>
        private RadioButton RBBigUnit;
        private RadioButton RBSmallUnit;
        private Panel panel1;
        private RadioButton RadioTakeLastMeas;
        private RadioButton RadioAverageMultMeas;
        private RadioButton RBLithuanian;
        private RadioButton RBDutch;
        private GroupBox groupUnbound;
        private CheckBox cbUnbound;
        // neue Sprachen ganz unten im ctor anfügen
        private int DefaultFormHeight = 446;
        /// <summary>
        /// Height of the language group before extra rows are added; the constructor adds the same
        /// offset here as it adds to the form height.
        /// </summary>
        private int DefaultLangHeight = 55;
        public FormGeneralSettings()
        {
            this.InitializeComponent();
            int langCount = 2; // Deutsch und Englisch sind Standard => mindestens 2;
            langCount++; // Append New Languages here!
            this.RBLithuanian.Visible = true;
            langCount++;
            this.RBDutch.Visible = true;
            if (langCount == 3)
            {
                if (RBLithuanian.Visible)
                {
                    this.RBLithuanian.Location = RBDutch.Location;
                }
            }
            // Adds 20 px for each extra pair of languages beyond the first two, using integer
            // division: with 4 languages, (4+1-2)/2 = 1, giving 20 px, a form height of 466 and a
            // language box of 75; with 3 languages the offset is also 20.
            int langOffset = (langCount + 1 - 2) / 2 * 20;
            int unitOffset = 0;
            this.Height = (DefaultFormHeight + langOffset) + unitOffset;
            this.GBLanguage.Height = DefaultLangHeight + langOffset;
            // Restacks the groups top to bottom with 10 px gaps, so each line reads the location
            // that the previous line has just updated; groupUnbound is not moved.
            this.GBUnits.Location = new Point(GBUnits.Location.X, GBLanguage.Location.Y + GBLanguage.Height + 10);
            this.GBMultMeas.Location = new Point(GBMultMeas.Location.X, GBUnits.Location.Y + GBUnits.Height + 10);
            this.GBPlausibilty.Location = new Point(GBPlausibilty.Location.X, GBMultMeas.Location.Y + GBMultMeas.Height + 10);
            this.GBShowPreview.Location = new Point(GBShowPreview.Location.X, GBPlausibilty.Location.Y + GBPlausibilty.Height + 10);
            this.BtnOK.Location = new Point(BtnOK.Location.X, GBShowPreview.Location.Y + GBShowPreview.Height + 10);
            // Runs after layout; checking the unit radios here raises their CheckedChanged
            // handlers, which relabel the size buttons.
            this.ReadSettings();
        }

        /// <summary>
        /// Loads the stored values through GeneralSettings.ReadSettings and checks the matching
        /// controls. Language codes map 0 to English, 1 to German, 2 to Lithuanian and 3 to Dutch;
        /// any other code leaves every language button unchecked.
        /// </summary>
        private void ReadSettings()
        {
            GeneralSettings generalSettings = new GeneralSettings();
            generalSettings.ReadSettings();

            if (generalSettings.GetLanguage() == 1)
                RBGerman.Checked = true;
            else if (generalSettings.GetLanguage() == 0)
                RBEnglish.Checked = true;
            else if (generalSettings.GetLanguage() == 2)
                RBLithuanian.Checked = true;
            else if (generalSettings.GetLanguage() == 3)
                RBDutch.Checked = true;

            // Each UnitSys value is split into a system button and a size button; for example,
            // kilometer checks metric and big. A value matching none of the four leaves both radio
            // groups untouched.
            if (generalSettings.GetUnitIndicator() == UnitSys.meter)
            {
                RBIntUnit.Checked = true;
                RBSmallUnit.Checked = true;
            }
            else if (generalSettings.GetUnitIndicator() == UnitSys.kilometer)
            {
                RBIntUnit.Checked = true;
                RBBigUnit.Checked = true;
            }
            else if (generalSettings.GetUnitIndicator() == UnitSys.foot)
            {
                RBImpUnit.Checked = true;
                RBSmallUnit.Checked = true;
            }
            else if (generalSettings.GetUnitIndicator() == UnitSys.mile)
            {
                RBImpUnit.Checked = true;
                RBBigUnit.Checked = true;
            }


            if (generalSettings.GetAMM())
                this.RadioAverageMultMeas.Checked = true;
            else
                this.RadioTakeLastMeas.Checked = true;

            cbUnbound.Checked = generalSettings.getUnboundLayers();

            if (generalSettings.GetShowPlausibility() == false)
                CBShowPlausibilty.Checked = false;
            else
                CBShowPlausibilty.Checked = true;
            if (!generalSettings.GetShowLiveUpdate())
            {
                CBShowPreview.Checked = false;
            }
            else
            {
                CBShowPreview.Checked = true;
            }
        }

        /// <summary>
        /// Fills a new GeneralSettings from the controls without first reading stored values, then
        /// persists it with WriteSettings; the codes mirror those in ReadSettings. If no language
        /// button is checked, SetLanguage is not called.
        /// </summary>
        private void ApplySettings()
        {
            GeneralSettings generalSettings = new GeneralSettings();

            if (RBGerman.Checked)
                generalSettings.SetLanguage(1);
            else if (RBEnglish.Checked)
                generalSettings.SetLanguage(0);
            else if (RBLithuanian.Checked)
                generalSettings.SetLanguage(2);
            else if (RBDutch.Checked)
                generalSettings.SetLanguage(3);

            // Combines the two radio groups back into one of four UnitSys values; if either group
            // has no checked button, SetUnitSystem is skipped.
            if (RBIntUnit.Checked && RBSmallUnit.Checked)
                generalSettings.SetUnitSystem(UnitSys.meter);
            else if (RBIntUnit.Checked && RBBigUnit.Checked)
                generalSettings.SetUnitSystem(UnitSys.kilometer);
            else if (RBImpUnit.Checked && RBSmallUnit.Checked)
                generalSettings.SetUnitSystem(UnitSys.foot);
            else if (RBImpUnit.Checked && RBBigUnit.Checked)
                generalSettings.SetUnitSystem(UnitSys.mile);
            

            if (this.RadioAverageMultMeas.Checked)
                generalSettings.SetAMM(true);
            else
                generalSettings.SetAMM(false);

            if (CBShowPlausibilty.Checked)
                generalSettings.SetShowPlausibility(true);
            else
                generalSettings.SetShowPlausibility(false);

            if (CBShowPreview.Checked)
                generalSettings.SetShowLiveUpdate(true);
            else
                generalSettings.SetShowLiveUpdate(false);

            if (cbUnbound.Checked)
                generalSettings.setUnboundLayers(true);
            else
                generalSettings.setUnboundLayers(false);

            

            generalSettings.WriteSettings();
        }

        /// <summary>
        /// Saves before setting DialogResult, because on a modal dialog that assignment closes the
        /// form.
        /// </summary>
        private void BtnOK_Click(object sender, EventArgs e)
        {
            ApplySettings();

            DialogResult = DialogResult.OK;
        }



        /// <summary>
        /// CheckedChanged fires both for the button losing the check and for the one gaining it, so
        /// only the newly checked button relabels. Codes 1 and 2 get their own labels; every other
        /// code, Dutch included, gets the English ones.
        /// </summary>
        private void RBIntUnit_CheckedChanged(object sender, EventArgs e)
        {
            GeneralSettings generalSettings = new GeneralSettings();
            if (RBIntUnit.Checked)
            {
                if (generalSettings.GetLanguage() == 1)
                {
                    RBSmallUnit.Text = "Millimeter";
                    RBBigUnit.Text = "Zentimeter";
                }
                else if (generalSettings.GetLanguage() == 2)
                {
                    RBSmallUnit.Text = "Milimetrai";
                    RBBigUnit.Text = "Centimetrai";
                }
                else
                {
                    RBSmallUnit.Text = "Millimeter";
                    RBBigUnit.Text = "Centimeter";
                }
            }
        }

        /// <summary>
        /// Follows the same pattern as the metric handler, but for the imperial labels.
        /// </summary>
        private void RBImpUnit_CheckedChanged(object sender, EventArgs e)
        {
            GeneralSettings generalSettings = new GeneralSettings();
            if (RBImpUnit.Checked)
            {
                if (generalSettings.GetLanguage() == 1)
                {
                    RBSmallUnit.Text = "Fuß";
                    RBBigUnit.Text = "Meilen";
                }
                else if (generalSettings.GetLanguage() == 2)
                {
                    RBSmallUnit.Text = "Pedos";
                    RBBigUnit.Text = "Mylios";
                }
                else
                {
                    RBSmallUnit.Text = "Foot";
                    RBBigUnit.Text = "Miles";
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        
        /// <summary>
        /// Creates the controls and nests them into their groups. It applies text, position and
        /// size from the form's resources for the current UI culture, and wires the OK click and
        /// the two unit CheckedChanged handlers. Layout is suspended until every control has been
        /// added.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormGeneralSettings));
            this.GBLanguage = new System.Windows.Forms.GroupBox();
            this.RBDutch = new System.Windows.Forms.RadioButton();
            this.RBLithuanian = new System.Windows.Forms.RadioButton();
            this.RBEnglish = new System.Windows.Forms.RadioButton();
            this.RBGerman = new System.Windows.Forms.RadioButton();
            this.GBUnits = new System.Windows.Forms.GroupBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.RBSmallUnit = new System.Windows.Forms.RadioButton();
            this.RBBigUnit = new System.Windows.Forms.RadioButton();
            this.RBImpUnit = new System.Windows.Forms.RadioButton();
            this.RBIntUnit = new System.Windows.Forms.RadioButton();
            this.GBMultMeas = new System.Windows.Forms.GroupBox();
            this.RadioAverageMultMeas = new System.Windows.Forms.RadioButton();
            this.RadioTakeLastMeas = new System.Windows.Forms.RadioButton();
            this.BtnOK = new System.Windows.Forms.Button();
            this.GBPlausibilty = new System.Windows.Forms.GroupBox();
            this.CBShowPlausibilty = new System.Windows.Forms.CheckBox();
            this.GBShowPreview = new System.Windows.Forms.GroupBox();
            this.CBShowPreview = new System.Windows.Forms.CheckBox();
            this.groupUnbound = new System.Windows.Forms.GroupBox();
            this.cbUnbound = new System.Windows.Forms.CheckBox();
            this.GBLanguage.SuspendLayout();
            this.GBUnits.SuspendLayout();
            this.panel1.SuspendLayout();
            this.GBMultMeas.SuspendLayout();
            this.GBPlausibilty.SuspendLayout();
            this.GBShowPreview.SuspendLayout();
            this.groupUnbound.SuspendLayout();
            this.SuspendLayout();
            // 
            // GBLanguage
            // 
            this.GBLanguage.Controls.Add(this.RBDutch);
            this.GBLanguage.Controls.Add(this.RBLithuanian);
            this.GBLanguage.Controls.Add(this.RBEnglish);
            this.GBLanguage.Controls.Add(this.RBGerman);
            resources.ApplyResources(this.GBLanguage, "GBLanguage");
            this.GBLanguage.Name = "GBLanguage";
            this.GBLanguage.TabStop = false;
            // 
            // RBDutch
            // 
            resources.ApplyResources(this.RBDutch, "RBDutch");
            this.RBDutch.Name = "RBDutch";
            this.RBDutch.TabStop = true;
            this.RBDutch.UseVisualStyleBackColor = true;
            // 
            // RBLithuanian
            // 
            resources.ApplyResources(this.RBLithuanian, "RBLithuanian");
            this.RBLithuanian.Name = "RBLithuanian";
            this.RBLithuanian.TabStop = true;
            this.RBLithuanian.UseVisualStyleBackColor = true;
            // 
            // RBEnglish
            // 
            resources.ApplyResources(this.RBEnglish, "RBEnglish");
            this.RBEnglish.Name = "RBEnglish";
            this.RBEnglish.TabStop = true;
            this.RBEnglish.UseVisualStyleBackColor = true;
            // 
            // RBGerman
            // 
            resources.ApplyResources(this.RBGerman, "RBGerman");
            this.RBGerman.Name = "RBGerman";
            this.RBGerman.TabStop = true;
            this.RBGerman.UseVisualStyleBackColor = true;
            // 
            // GBUnits
            // 
            this.GBUnits.Controls.Add(this.panel1);
            this.GBUnits.Controls.Add(this.RBImpUnit);
            this.GBUnits.Controls.Add(this.RBIntUnit);
            resources.ApplyResources(this.GBUnits, "GBUnits");
            this.GBUnits.Name = "GBUnits";
            this.GBUnits.TabStop = false;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.RBSmallUnit);
            this.panel1.Controls.Add(this.RBBigUnit);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // RBSmallUnit
            // 
            resources.ApplyResources(this.RBSmallUnit, "RBSmallUnit");
            this.RBSmallUnit.Name = "RBSmallUnit";
            this.RBSmallUnit.UseVisualStyleBackColor = true;
            // 
            // RBBigUnit
            // 
            resources.ApplyResources(this.RBBigUnit, "RBBigUnit");
            this.RBBigUnit.Name = "RBBigUnit";
            this.RBBigUnit.UseVisualStyleBackColor = true;
            // 
            // RBImpUnit
            // 
            resources.ApplyResources(this.RBImpUnit, "RBImpUnit");
            this.RBImpUnit.Name = "RBImpUnit";
            this.RBImpUnit.UseVisualStyleBackColor = true;
            this.RBImpUnit.CheckedChanged += new System.EventHandler(this.RBImpUnit_CheckedChanged);
            // 
            // RBIntUnit
            // 
            resources.ApplyResources(this.RBIntUnit, "RBIntUnit");
            this.RBIntUnit.Name = "RBIntUnit";
            this.RBIntUnit.UseVisualStyleBackColor = true;
            this.RBIntUnit.CheckedChanged += new System.EventHandler(this.RBIntUnit_CheckedChanged);
            // 
            // GBMultMeas
            // 
            this.GBMultMeas.Controls.Add(this.RadioAverageMultMeas);
            this.GBMultMeas.Controls.Add(this.RadioTakeLastMeas);
            resources.ApplyResources(this.GBMultMeas, "GBMultMeas");
            this.GBMultMeas.Name = "GBMultMeas";
            this.GBMultMeas.TabStop = false;
            // 
            // RadioAverageMultMeas
            // 
            resources.ApplyResources(this.RadioAverageMultMeas, "RadioAverageMultMeas");
            this.RadioAverageMultMeas.Name = "RadioAverageMultMeas";
            this.RadioAverageMultMeas.TabStop = true;
            this.RadioAverageMultMeas.UseVisualStyleBackColor = true;
            // 
            // RadioTakeLastMeas
            // 
            resources.ApplyResources(this.RadioTakeLastMeas, "RadioTakeLastMeas");
            this.RadioTakeLastMeas.Name = "RadioTakeLastMeas";
            this.RadioTakeLastMeas.TabStop = true;
            this.RadioTakeLastMeas.UseVisualStyleBackColor = true;
            // 
            // BtnOK
            // 
            resources.ApplyResources(this.BtnOK, "BtnOK");
            this.BtnOK.Name = "BtnOK";
            this.BtnOK.UseVisualStyleBackColor = true;
            this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // GBPlausibilty
            // 
            this.GBPlausibilty.Controls.Add(this.CBShowPlausibilty);
            resources.ApplyResources(this.GBPlausibilty, "GBPlausibilty");
            this.GBPlausibilty.Name = "GBPlausibilty";
            this.GBPlausibilty.TabStop = false;
            // 
            // CBShowPlausibilty
            // 
            resources.ApplyResources(this.CBShowPlausibilty, "CBShowPlausibilty");
            this.CBShowPlausibilty.Name = "CBShowPlausibilty";
            this.CBShowPlausibilty.UseVisualStyleBackColor = true;
            // 
            // GBShowPreview
            // 
            this.GBShowPreview.Controls.Add(this.CBShowPreview);
            resources.ApplyResources(this.GBShowPreview, "GBShowPreview");
            this.GBShowPreview.Name = "GBShowPreview";
            this.GBShowPreview.TabStop = false;
            // 
            // CBShowPreview
            // 
            resources.ApplyResources(this.CBShowPreview, "CBShowPreview");
            this.CBShowPreview.Name = "CBShowPreview";
            this.CBShowPreview.UseVisualStyleBackColor = true;
            // 
            // groupUnbound
            // 
            this.groupUnbound.Controls.Add(this.cbUnbound);
            resources.ApplyResources(this.groupUnbound, "groupUnbound");
            this.groupUnbound.Name = "groupUnbound";
            this.groupUnbound.TabStop = false;
            // 
            // cbUnbound
            // 
            resources.ApplyResources(this.cbUnbound, "cbUnbound");
            this.cbUnbound.Name = "cbUnbound";
            this.cbUnbound.UseVisualStyleBackColor = true;
            // 
            // FormGeneralSettings
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupUnbound);
            this.Controls.Add(this.GBShowPreview);
            this.Controls.Add(this.GBPlausibilty);
            this.Controls.Add(this.BtnOK);
            this.Controls.Add(this.GBMultMeas);
            this.Controls.Add(this.GBUnits);
            this.Controls.Add(this.GBLanguage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormGeneralSettings";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.GBLanguage.ResumeLayout(false);
            this.GBLanguage.PerformLayout();
            this.GBUnits.ResumeLayout(false);
            this.GBUnits.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.GBMultMeas.ResumeLayout(false);
            this.GBMultMeas.PerformLayout();
            this.GBPlausibilty.ResumeLayout(false);
            this.GBPlausibilty.PerformLayout();
            this.GBShowPreview.ResumeLayout(false);
            this.GBShowPreview.PerformLayout();
            this.groupUnbound.ResumeLayout(false);
            this.groupUnbound.PerformLayout();
            this.ResumeLayout(false);

        }
    }
}
