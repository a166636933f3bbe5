/*
 * Shows one device as a titled group box holding a vertical stack of AvailableT3File entries, of
 * which at most one with a different MyID can be checked at a time. The constructor creates the
 * first entry through Add, and later Add calls append more below it and grow the control to fit.
 * Each entry's selection event comes back to T3SelectionChanged, which unchecks every entry with
 * another MyID. Callers then read the checked entries through GetSelectedT3Files or check one by
 * index with SelectT3File.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using DALVITIX_FUNCTIONS;

namespace Projektsoftware
{
	/// <summary>
	/// Summary description for AvailableT3Device.
	/// </summary>
	public class AvailableT3Devices : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.GroupBox GroupDevice;
		private System.Resources.ResourceManager MyResources;
		public string DeviceNo;
		public string FriendlyName;
		public string MyPath;
		/// <summary>
		/// Entries in the order they were added; the index used by SelectT3File and the vertical
		/// position of each entry both follow this order.
		/// </summary>
		public System.Collections.Generic.List<AvailableT3File> T3Files;

		private System.ComponentModel.IContainer components;

		public AvailableT3Devices(string DeviceNo, string FriendlyName, string InPath)
		{
			InitializeComponent();

			MyResources = new System.Resources.ResourceManager("Projektsoftware.Properties.Resources", typeof(Projektsoftware.Properties.Resources).Assembly);

			GroupDevice.Text = DeviceNo;
			this.DeviceNo = DeviceNo;

			MyPath = InPath;

			this.FriendlyName = FriendlyName;

			T3Files = new System.Collections.Generic.List<AvailableT3File>();

			// T3Files must exist before this call, since Add appends to it.
			Add(DeviceNo, FriendlyName, InPath);

			AvailableT3File tmpFile = new AvailableT3File();
		}

		public void Add(string DevNumber, string FriendlyName, string InPath)
		{
			AvailableT3File f = new AvailableT3File();
			f.BackColor = System.Drawing.SystemColors.Control;
			// The entry gets the device number stored in this control, not the DevNumber argument.
			f.SetDeviceNumber(this.DeviceNo);
			f.TBFriendlyName.Text = FriendlyName.Trim();
			f.TBPath.Text = InPath;
			f.T3SelectionChanged += new EventHandler(this.T3SelectionChanged);

			// A name that is empty after trimming is replaced by the localized alias prompt text.
			if (f.TBFriendlyName.Text == "") f.TBFriendlyName.Text = MyResources.GetString("IDS_TRM_ENTER_ALIAS_NAME");

			T3Files.Add(f);

			this.GroupDevice.Controls.Add(f);
			int count = T3Files.Count;
			// Each entry takes its own height plus a 10 px gap, below a 20 px top margin; for
			// entries 30 high, the second one goes to y = 20 + 1 * 40 = 60.
			f.Location = new System.Drawing.Point(10, 20 + (count - 1) * (f.Height + 10));

			// The control grows to hold every entry plus the 20 px margin, so two 30-high entries
			// give 2 * 40 + 20 = 100.
			int newHeight = ((count) * (f.Height + 10) + 20);

			this.Height = newHeight;
		}

		private void T3SelectionChanged(object sender, EventArgs e)
		{
			AvailableT3File tmpFile = (AvailableT3File)sender;

			int id = tmpFile.MyID;

			for (int i = 0; i < T3Files.Count; i++)
			{
				// Entries sharing the sender's MyID, the sender included, keep their check state.
				if (T3Files[i].MyID != id)
				{
					T3Files[i].CBChoose.Checked = false;
				}
			}
		}

		public void SelectT3File(int Idx)
		{
			// Idx indexes T3Files directly, so a value outside 0..Count-1 throws.
			T3Files[Idx].CBChoose.Checked = true;
		}

		public System.Collections.Generic.List<AvailableT3File> GetSelectedT3Files()
		{
			System.Collections.Generic.List<AvailableT3File> SelectedT3Files = new System.Collections.Generic.List<AvailableT3File>();

			for (int i = 0; i < T3Files.Count; i++)
			{
				if (T3Files[i].CBChoose.Checked == true)
				{
					SelectedT3Files.Add(T3Files[i]);
				}
			}

			return SelectedT3Files;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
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
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.GroupDevice = new System.Windows.Forms.GroupBox();
			this.SuspendLayout();
			// 
			// GroupDevice
			// 
			this.GroupDevice.Dock = System.Windows.Forms.DockStyle.Fill;
			this.GroupDevice.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.GroupDevice.Location = new System.Drawing.Point(0, 0);
			this.GroupDevice.Name = "GroupDevice";
			this.GroupDevice.Size = new System.Drawing.Size(450, 40);
			this.GroupDevice.TabIndex = 0;
			this.GroupDevice.TabStop = false;
			this.GroupDevice.Text = "Device";
			// 
			// AvailableT3Devices
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.GroupDevice);
			this.Name = "AvailableT3Devices";
			this.Size = new System.Drawing.Size(450, 40);
			this.MinimumSize = new System.Drawing.Size(450, 40);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
