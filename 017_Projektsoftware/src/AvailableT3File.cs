/*
 * A list-row user control that pairs a selection checkbox with an alias text box and a read-only
 * path box, and stores a device number string. The alias box uses a resource prompt as a gray
 * placeholder: entering clears it, leaving an empty box restores it, and each text change sets the
 * colour. Toggling the checkbox raises T3SelectionChanged, guarded by a flag shared by all
 * instances.
 */
using System;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Resources;
using System.Drawing;

namespace Projektsoftware
{
    public partial class AvailableT3File : UserControl
    {
        /// <summary>
        /// Shared counter read with post-increment by each constructor, so the first control gets
        /// MyID -1 and the second gets 0.
        /// </summary>
        public static int ID = -1;
        private EventHandler selectionChangedHandler;

        public int MyID;
        /// <summary>
        /// Shared by every instance and true only while a selection handler is running.
        /// </summary>
        public static bool SelectionHandled = false;
        private ResourceManager MyResources;
        private string DeviceNo;

        public event EventHandler T3SelectionChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                selectionChangedHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                selectionChangedHandler -= value;
            }
        }

        public AvailableT3File()
        {
            MyResources = new ResourceManager("Projektsoftware.Properties.Resources", typeof(Properties.Resources).Assembly);
            DeviceNo = "";
            MyID = ID++; // increment ID
            InitializeComponent();
            TBFriendlyName.MaxLength = 20;
        }

        private void TBFriendlyName_Enter(object sender, EventArgs e)
        {
            if (TBFriendlyName.Text == MyResources.GetString("IDS_TRM_ENTER_ALIAS_NAME"))
            {
                TBFriendlyName.ForeColor = Color.Black;
                TBFriendlyName.Text = "";
            }
        }

        private void TBFriendlyName_Leave(object sender, EventArgs e)
        {
            if (TBFriendlyName.Text == "")
            {
                TBFriendlyName.ForeColor = SystemColors.GrayText;
                TBFriendlyName.Text = MyResources.GetString("IDS_TRM_ENTER_ALIAS_NAME");
            }
        }

        private void TBFriendlyName_TextChanged(object sender, EventArgs e)
        {
            // Matching against the prompt keeps the restored placeholder gray and turns any other
            // text black.
            if (TBFriendlyName.Text != MyResources.GetString("IDS_TRM_ENTER_ALIAS_NAME"))
            {
                TBFriendlyName.ForeColor = Color.Black;
            }
            else
            {
                TBFriendlyName.ForeColor = SystemColors.GrayText;
            }
        }

        public void SetDeviceNumber(string InDeviceNo)
        {
            DeviceNo = InDeviceNo;
        }

        public string GetDeviceNumber()
        {
            return DeviceNo;
        }

        private void CBChoose_CheckedChanged(object sender, EventArgs e)
        {
            // A change raised while a handler runs, such as the handler toggling another row's
            // checkbox, is dropped instead of re-entering the handlers.
            if (selectionChangedHandler != null && !SelectionHandled)
            {
                SelectionHandled = true;
                selectionChangedHandler(this, e);
                SelectionHandled = false;
            }
        }
    }
}
