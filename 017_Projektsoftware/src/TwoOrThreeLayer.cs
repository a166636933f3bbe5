/*
 * Modal choice dialog: both buttons close it with OK, their click handlers first storing the
 * choice in IsThreeLayer for the caller.
 */
using System;
using System.Windows.Forms;

namespace Projektsoftware
{
    public partial class TwoOrThreeLayer : Form
    {
        public bool IsThreeLayer;

        public TwoOrThreeLayer()
        {
            InitializeComponent();
            // Default if no button is clicked.
            IsThreeLayer = true;
        }

        private void BtnTwoLayer_Click( object sender, EventArgs e ) => IsThreeLayer = false;

        private void BtnThreeLayer_Click( object sender, EventArgs e ) => IsThreeLayer = true;

        private void TwoOrThreeLayer_Shown( object sender, EventArgs e ) => BtnThreeLayer.Focus();
    }
}
