/*
 * Collects T3 files into a dialog where the user picks which ones to use. Each call to Add reads a
 * file's device number and friendly name and files it under one AvailableT3Devices panel per
 * device, stacked inside MyPanel. The dialog grows to fit those panels, up to a height cap. Load
 * then selects the first file and positions the panels, so files should be added before the form
 * is shown. After OK, GetSelectedT3Files gathers each panel's selection, while Escape cancels.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using MIT_SCAN_TX_Lib;

namespace Projektsoftware
{
    public partial class T3FileSelect : Form
    {
        const int MinSize = 100;
        /// <summary>
        /// Upper limit for MyPanel's height, so many devices do not grow the dialog without bound.
        /// </summary>
        const int MaxSize = 300;

        private System.Resources.ResourceManager MyResources;

        public List<AvailableT3Devices> T3Devs;

        public T3FileSelect()
        {
            MyResources = new System.Resources.ResourceManager("Projektsoftware.Properties.Resources", typeof(Properties.Resources).Assembly);
            InitializeComponent();
            T3Devs = new List<AvailableT3Devices>();
        }

        public void Add(string InPath)
        {
            T3FileAccess MyInputFile = new T3FileAccess();
            MyInputFile.OpenFileReader(InPath);

            // read device no. and friendly name
            string DeviceNo = "";
            string FriendlyName = "";

            // The finally block closes the reader even when reading the header throws.
            try
            {
                MyInputFile.ReadDeviceNumber(ref DeviceNo);
                MyInputFile.ReadFriendlyName(ref FriendlyName);
            }
            finally
            {
                MyInputFile.CloseFileReader();
            }

            int DevNoIdx = -1;
            for (int i = 0; i < T3Devs.Count; i++)
            {
                // Device numbers are compared trimmed, so files from the same device share one
                // panel.
                if (T3Devs[i].DeviceNo.Trim() == DeviceNo.Trim())
                {
                    DevNoIdx = i;
                    break;
                }
            }

            if (DevNoIdx == -1)
            {
                // create new device
                T3Devs.Add(new AvailableT3Devices(DeviceNo.Trim(), FriendlyName.Trim(), InPath.Trim()));
                DevNoIdx = T3Devs.Count - 1;
                // Only a new device adds a control to MyPanel; further files just extend the
                // existing panel.
                MyPanel.Controls.Add(T3Devs[DevNoIdx]);
            }
            else
            {
                // add to existing device
                T3Devs[DevNoIdx].Add(DeviceNo.Trim(), FriendlyName.Trim(), InPath.Trim()); 
            }

            // calculate required size
            int tmpSize = 0;
            for (int i = 0; i < T3Devs.Count; i++)
            {
                // Each panel takes its height plus a 10 pixel gap, plus 10 more at the end: two
                // panels of 40 give 50 + 50 + 10 = 110.
                tmpSize += T3Devs[i].Height + 10;
            }
            int idealSize = tmpSize + 10;

            // The panel only grows, never shrinks: an ideal size of 350 is capped to 300.
            if (idealSize > MyPanel.Height)
            {
                if (idealSize <= MaxSize)
                {
                    MyPanel.Height = idealSize;
                }
                else
                {
                    MyPanel.Height = MaxSize;
                }
            }

            // The form's height follows the panel, with a fixed 110 pixels reserved for the info
            // label and the OK button.
            this.Height = MyPanel.Height + 110;

            LabelInfo.Location = new System.Drawing.Point(LabelInfo.Location.X, MyPanel.Location.Y + MyPanel.Height + 2);
            BtnOK.Location = new System.Drawing.Point(BtnOK.Location.X, MyPanel.Location.Y + MyPanel.Height + 23);
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
        }

        private void T3FileSelect_Load(object sender, EventArgs e)
        {
            // select first T3 file
            if (T3Devs.Count > 0)
            {
                // With no devices added, nothing is selected.
                T3Devs[0].SelectT3File(0);
            }

            // arrange device panels
            int YOffset = 0;
            for (int i = 0; i < T3Devs.Count; i++)
            {
                // Panels are placed only here, using the same 10 pixel spacing as the size
                // calculation in Add.
                T3Devs[i].Location = new System.Drawing.Point(10, YOffset + 10);
                YOffset += T3Devs[i].Height + 10;
            }
        }

        private void T3FileSelect_Shown(object sender, EventArgs e)
        {
            // Sets focus onto OK-Button
            BtnOK.Focus();
        }

        private void T3FileSelect_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
                this.DialogResult = DialogResult.Cancel;
        }

        public List<AvailableT3File> GetSelectedT3Files()
        {
            List<AvailableT3File> OutList = new List<AvailableT3File>();
            for (int i = 0; i < T3Devs.Count; i++)
            {
                // The result keeps device order, then each device's own order.
                OutList.AddRange(T3Devs[i].GetSelectedT3Files());
            }
            return OutList;
        }
    }
}
