/*
 * Licence dialog: OK derives the expected key for the device number via Crypt and compares it with
 * the entered text; Valid becomes true only on an exact match.
 */
using System;
using System.Windows.Forms;
using MIT_SCAN_TX_Lib;

namespace Projektsoftware
{
    public partial class Validator : Form
    {
        string DeviceNo;
        public bool Valid;

        public Validator( string InDeviceNo )
        {
            InitializeComponent();
            DeviceNo = InDeviceNo;
            LabelDescr.Text = LabelDescr.Text.Replace( "<<DEVICE>>", DeviceNo );
            Valid   = false;
        }

        private void BtnOK_Click( object sender, EventArgs e )
        {
            string DeviceID   = DeviceNo;
            // Pads to ten characters with trailing spaces, e.g. "1234" gets six; longer numbers
            // pass unchanged.
            while ( DeviceID.Length < 10 )
                DeviceID += " "; // auf die richtige Länge auffüllen

            Crypt crypt = new Crypt( DeviceID );   // Verschlüssler instanzieren
            string key = crypt.GetKey();     // Lizenz erzeugen

            if ( key == TBLicenceKey.Text ) // wenn key plausibel war
            {
                Valid   = true;
                Close();
                return;
            }
            // Overrides the button's OK result so the dialog stays open for another try.
            DialogResult = DialogResult.None; // sonst Dialog offenlassen
        }

        private void BtnAbort_Click( object sender, EventArgs e )
        {
            Close();
        }

        private void TBLicenceKey_KeyPress( object sender, KeyPressEventArgs e )
        {
            // Uppercasing keystrokes matters because the key comparison is case-sensitive.
            e.KeyChar = Char.ToUpper( e.KeyChar ); // Immer Großbuchstaben
        }
    }
}
