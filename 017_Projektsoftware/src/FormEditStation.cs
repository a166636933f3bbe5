/*
 * Dialog for editing a station as a building code plus a main and sub value, shown with km and m
 * labels. A caller fills it with setData, shows it, and reads the public building, main and sub
 * fields only after an OK result. OK (button or Enter) pads the building code with spaces to five
 * characters and converts both numbers through General.convertToInt16. Cancel (button or Escape)
 * closes and leaves the fields as they were.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using DALVITIX_FUNCTIONS;

namespace Projektsoftware
{
	/// <summary>
	/// Summary description for FormEditStation.
	/// </summary>
	public class FormEditStation : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel myPanel;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label LabelDescr;
		private System.Windows.Forms.Button BtnCancel;
		private System.Windows.Forms.Button BtnOK;
		private System.Windows.Forms.Label LabelSub;
		private System.Windows.Forms.Label LabelPlus;
		private System.Windows.Forms.Label LabelMain;
		private System.Windows.Forms.TextBox TBSub;
		private System.Windows.Forms.TextBox TBMain;
		private System.Windows.Forms.Label labelBuilding;
		private System.Windows.Forms.TextBox tbBuilding;
		/// <summary>
		/// Written by setData and by DoOK; after a cancelled dialog these hold the last value set.
		/// </summary>
		public string building;
		public short main;
		public short sub;

		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht dalvitix dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.myPanel = new System.Windows.Forms.Panel();
			this.LabelDescr = new System.Windows.Forms.Label();
			this.BtnCancel = new System.Windows.Forms.Button();
			this.BtnOK = new System.Windows.Forms.Button();
			this.LabelSub = new System.Windows.Forms.Label();
			this.LabelPlus = new System.Windows.Forms.Label();
			this.LabelMain = new System.Windows.Forms.Label();
			this.TBSub = new System.Windows.Forms.TextBox();
			this.TBMain = new System.Windows.Forms.TextBox();
			tbBuilding = new TextBox();
			labelBuilding = new Label();
			this.myPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// myPanel
			// 
			this.myPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.myPanel.Controls.Add(this.LabelDescr);
			this.myPanel.Controls.Add(this.BtnCancel);
			this.myPanel.Controls.Add(this.BtnOK);
			this.myPanel.Controls.Add(this.LabelSub);
			this.myPanel.Controls.Add(this.LabelPlus);
			this.myPanel.Controls.Add(this.labelBuilding);
			this.myPanel.Controls.Add(this.LabelMain);
			this.myPanel.Controls.Add(this.tbBuilding);
			this.myPanel.Controls.Add(this.TBSub);
			this.myPanel.Controls.Add(this.TBMain);
			this.myPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.myPanel.Location = new System.Drawing.Point(0, 0);
			this.myPanel.Name = "myPanel";
			this.myPanel.Size = new System.Drawing.Size(277, 150);
			this.myPanel.TabIndex = 0;
			// 
			// LabelDescr
			// 
			this.LabelDescr.AutoSize = true;
			this.LabelDescr.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((Byte)(0)));
			this.LabelDescr.Location = new System.Drawing.Point(11, 8);
			this.LabelDescr.Name = "LabelDescr";
			this.LabelDescr.Size = new System.Drawing.Size(111, 14);
			this.LabelDescr.TabIndex = 11;
			this.LabelDescr.Text = "Station editieren";
			// 
			// BtnCancel
			// 
			this.BtnCancel.Location = new System.Drawing.Point(177, 109);
			this.BtnCancel.Name = "BtnCancel";
			this.BtnCancel.Size = new System.Drawing.Size(75, 23);
			this.BtnCancel.TabIndex = 4;
			this.BtnCancel.Text = "Abbrechen";
			this.BtnCancel.UseVisualStyleBackColor = true;
			this.BtnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
			// 
			// BtnOK
			// 
			this.BtnOK.Location = new System.Drawing.Point(22, 109);
			this.BtnOK.Name = "BtnOK";
			this.BtnOK.Size = new System.Drawing.Size(75, 23);
			this.BtnOK.TabIndex = 3;
			this.BtnOK.Text = "OK";
			this.BtnOK.UseVisualStyleBackColor = true;
			this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
			// 
			// LabelSub
			// 
			this.LabelSub.AutoSize = true;
			this.LabelSub.Location = new System.Drawing.Point(210, 74);
			this.LabelSub.Name = "LabelSub";
			this.LabelSub.Size = new System.Drawing.Size(17, 14);
			this.LabelSub.TabIndex = 9;
			this.LabelSub.Text = "m";
			// 
			// LabelPlus
			// 
			this.LabelPlus.AutoSize = true;
			this.LabelPlus.Location = new System.Drawing.Point(127, 74);
			this.LabelPlus.Name = "LabelPlus";
			this.LabelPlus.Size = new System.Drawing.Size(11, 14);
			this.LabelPlus.TabIndex = 7;
			this.LabelPlus.Text = ",";
			// 
			// LabelMain
			// 
			this.LabelMain.AutoSize = true;
			this.LabelMain.Location = new System.Drawing.Point(96, 74);
			this.LabelMain.Name = "LabelMain";
			this.LabelMain.Size = new System.Drawing.Size(23, 14);
			this.LabelMain.TabIndex = 6;
			this.LabelMain.Text = "km";
			// 
			// TBSub
			// 
			this.TBSub.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.TBSub.Location = new System.Drawing.Point(155, 74);
			this.TBSub.Name = "TBSub";
			this.TBSub.Size = new System.Drawing.Size(51, 15);
			this.TBSub.TabIndex = 2;
			this.TBSub.Text = "0";
			this.TBSub.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.TBSub.TextChanged += new System.EventHandler(this.TBSub_TextChanged);
			// 
			// TBMain
			// 
			this.TBMain.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.TBMain.Location = new System.Drawing.Point(41, 74);
			this.TBMain.Name = "TBMain";
			this.TBMain.Size = new System.Drawing.Size(51, 15);
			this.TBMain.TabIndex = 1;
			this.TBMain.Text = "0";
			this.TBMain.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.TBMain.TextChanged += new System.EventHandler(this.TBMain_TextChanged);
			// 
			// tbBuilding
			// 
			tbBuilding.BorderStyle = System.Windows.Forms.BorderStyle.None;
			tbBuilding.Location = new System.Drawing.Point(131, 43);
			tbBuilding.MaxLength = 5;
			tbBuilding.Name = "tbBuilding";
			tbBuilding.Size = new System.Drawing.Size(75, 15);
			tbBuilding.TabIndex = 0;
			tbBuilding.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			tbBuilding.TextChanged += new System.EventHandler(this.TBMain_TextChanged);
			// 
			// labelBuilding
			// 
			labelBuilding.AutoSize = true;
			labelBuilding.Location = new System.Drawing.Point(41, 43);
			labelBuilding.Name = "labelBuilding";
			labelBuilding.Size = new System.Drawing.Size(58, 14);
			labelBuilding.TabIndex = 6;
			labelBuilding.Text = "Bauwerk:";
			// 
			// FormEditStation
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 14F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(277, 150);
			this.Controls.Add(this.myPanel);
			this.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((Byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormEditStation";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Station editieren";
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormEditStation_KeyDown);
			this.myPanel.ResumeLayout(false);
			this.myPanel.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		public FormEditStation()
		{
			InitializeComponent();
			// Defaults so the fields are defined even if setData is never called.
			building = "";
			main = 0;
			sub = 0;
		}

		public void setData( string building, short main, short sub )
		{
			this.building = building;
			this.main = main;
			this.sub = sub;
			tbBuilding.Text = building;
			TBMain.Text = "" + main;
			TBSub.Text = "" + sub;
		}


		/// <summary>
		/// Building box edits also run this handler, which checks only TBMain.
		/// </summary>
		private void TBMain_TextChanged(object sender, System.EventArgs e)
		{
			short tmp;
			// A conversion result of 32767 (short.MaxValue) resets the box to "0".
			if( ((tmp = General.convertToInt16(TBMain.Text.Trim())) == 32767) )
			{
				TBMain.Text = "0";
			}
		}

		private void TBSub_TextChanged(object sender, System.EventArgs e)
		{
			short tmp;
			if( ((tmp = General.convertToInt16(TBSub.Text.Trim())) == 32767) )
			{
				TBSub.Text = "0";
			}
		}

		private void DoOK()
		{
			string tmp = tbBuilding.Text.Trim();
			// Pads short codes, so "A1" becomes "A1" followed by three spaces; longer text is kept
			// as is.
			while( tmp.Length < 5 )
			{
				tmp += " ";
			}
			building = tmp;
			main = General.convertToInt16(TBMain.Text.Trim());
			sub = General.convertToInt16(TBSub.Text.Trim());
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void DoCancel()
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}


		private void BtnOK_Click(object sender, System.EventArgs e)
		{
			DoOK();
		}

		private void BtnCancel_Click(object sender, System.EventArgs e)
		{
			DoCancel();
		}

		/// <summary>
		/// KeyPreview is on, so Enter and Escape reach this handler before the focused control.
		/// </summary>
		private void FormEditStation_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if( e.KeyCode == Keys.Enter )
			{
				DoOK();
			}
			else if( e.KeyCode == Keys.Escape )
			{
				DoCancel();
			}
		}
	}
}
