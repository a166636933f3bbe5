// The device library of the layer-thickness measuring device (T3): the table's cell events.
using System;
using System.Windows.Forms;

namespace MIT_SCAN_TX_Lib.Events
{
    public class CellClickEventArgs : EventArgs
    {
        public int RowIndex, ColumnIndex;

        public CellClickEventArgs(int InRowIndex, int InColumnIndex)
        {
            RowIndex = InRowIndex;
            ColumnIndex = InColumnIndex;
        }
    }
}

namespace DALVITIX_SCAN_TX_Lib.Events
{
    /// <summary>The library's older name: the same event data.</summary>
    public class CellClickEventArgs : MIT_SCAN_TX_Lib.Events.CellClickEventArgs
    {
        public CellClickEventArgs(int InRowIndex, int InColumnIndex) : base(InRowIndex, InColumnIndex) { }
    }

    public delegate void CellMouseLeftClickEventHandler(object sender, CellClickEventArgs e);
    public delegate void CellMouseEnterEventHandler(object sender, DataGridViewCellEventArgs e);
    public delegate void CellMouseLeaveEventHandler(object sender, DataGridViewCellEventArgs e);
}
