// The maker's table control with merged cells (the form sheet's table) and its drawing helpers.
using System;
using System.Drawing;
using System.Windows.Forms;
using GeneralHelpers;

namespace SelfMadeControls
{
    public enum CellSizeUnit { DistancePixels }

    /// <summary>Paper format, orientation and margins of the printed table.</summary>
    public class PagePorperties
    {
        public enum Orientation { PORTRAIT, LANDSCAPE }
        public enum Format { A4, LETTER }

        public Format MyFormat = Format.A4;
        public Orientation MyOrientation = Orientation.PORTRAIT;
        public int LeftMargin_mm = 10, RightMargin_mm = 10, TopMargin_mm = 10, BottomMargin_mm = 10;

        public void GetParams_mm(ref int Left, ref int Right, ref int Top, ref int Bottom)
        {
            Left = LeftMargin_mm;
            Right = RightMargin_mm;
            Top = TopMargin_mm;
            Bottom = BottomMargin_mm;
        }
    }

    /// <summary>One cell: its text, colours, alignment, picture and the merged area it belongs to.</summary>
    public class dgvSmartCell
    {
        public string Content = "";
        private SmartTableControl Owner;
        private Color bkg = Color.Empty, txt = Color.Empty;
        public StringAlignment HorzAlign = StringAlignment.Near, VertAlign = StringAlignment.Center;
        public Font TxtFont;
        public Bitmap ImgBitmap;
        public bool ReadOnly = true;
        public int MergedFirstRow, MergedFirstCol, MergedLastRow, MergedLastCol;
        private int Row, Col;

        public dgvSmartCell(SmartTableControl InOwner, int InRow, int InCol)
        {
            Owner = InOwner;
            Row = MergedFirstRow = MergedLastRow = InRow;
            Col = MergedFirstCol = MergedLastCol = InCol;
        }

        /// <summary>The cell's colours; unset, the table's.</summary>
        public Color BkgColor
        {
            get { return bkg.IsEmpty ? Owner.BkgColor : bkg; }
            set { bkg = value; }
        }

        public Color TxtColor
        {
            get { return txt.IsEmpty ? Owner.TxtColor : txt; }
            set { txt = value; }
        }

        /// <summary>True for the upper left cell of a merged area.</summary>
        public bool IsMergedAnchor()
        {
            return Row == MergedFirstRow && Col == MergedFirstCol && (MergedLastRow > MergedFirstRow || MergedLastCol > MergedFirstCol);
        }
    }

    /// <summary>A table of cells with pixel sizes, merged areas, colours and pictures, drawn by itself.</summary>
    public class SmartTableControl : Panel
    {
        public event DALVITIX_SCAN_TX_Lib.Events.CellMouseLeftClickEventHandler MyCellLeftMouseClick;
        public event DALVITIX_SCAN_TX_Lib.Events.CellMouseEnterEventHandler MyCellMouseEnter;
        public event DALVITIX_SCAN_TX_Lib.Events.CellMouseLeaveEventHandler MyCellMouseLeave;

        public Color CaptionBkgColor = Color.Black, GridColor = Color.Black, HeaderBkgColor = Color.White, HeaderTxtColor = Color.Black, SelectionColor = Color.Transparent;
        public DrawingHelpers.ThreeDStyle CellBorderThreeDStyle = DrawingHelpers.ThreeDStyle.ThreeDLine;
        public bool ColHeadersVisible, RowHeadersVisible, EnableMoveHorzPageBreaks, EnableMoveVertPageBreaks, ShowCaption, ShowCellToolTip, ShowLeftRuler, ShowTopRuler;
        public int HorizontalScrollingOffset;
        public ScrollBars ScrollBars = ScrollBars.None;
        public string TableName = "";

        private dgvSmartCell[,] Cells = new dgvSmartCell[0, 0];
        private float[] ColWidths = new float[0], RowHeights = new float[0];
        private PagePorperties Page = new PagePorperties();
        private Point HotCell = new Point(-1, -1);

        public SmartTableControl()
        {
            DoubleBuffered = true;
        }

        /// <summary>The table's background, the control's BackColor.</summary>
        public Color BkgColor
        {
            get { return BackColor; }
            set { BackColor = value; }
        }

        /// <summary>The cells' default text colour, the control's ForeColor.</summary>
        public Color TxtColor
        {
            get { return ForeColor; }
            set { ForeColor = value; }
        }

        public bool MyDoubleBuffered
        {
            get { return DoubleBuffered; }
            set { DoubleBuffered = value; }
        }

        public int RowCount
        {
            get { return Cells.GetLength(0); }
            set { Resize(value, ColCount); }
        }

        public int ColCount
        {
            get { return Cells.GetLength(1); }
            set { Resize(RowCount, value); }
        }

        private void Resize(int Rows, int Cols)
        {
            dgvSmartCell[,] n = new dgvSmartCell[Rows, Cols];
            for (int r = 0; r < Rows; r++)
                for (int c = 0; c < Cols; c++)
                    n[r, c] = r < RowCount && c < ColCount ? Cells[r, c] : new dgvSmartCell(this, r, c);
            Cells = n;
            Array.Resize(ref RowHeights, Rows);
            Array.Resize(ref ColWidths, Cols);
            Invalidate();
        }

        public string this[int Row, int Col]
        {
            get { return GetCellContent(Row, Col); }
            set
            {
                Cells[Row, Col].Content = value;
                Invalidate();
            }
        }

        public dgvSmartCell GetCell(int Row, int Col)
        {
            return Row < RowCount && Col < ColCount ? Cells[Row, Col] : null;
        }

        public string GetCellContent(int Row, int Col) { return Cells[Row, Col].Content; }
        public string GetColHeaderValue(int Col) { return ((char)('A' + Col)).ToString(); }
        public void SetCellTxtColor(int Row, int Col, Color C) { Cells[Row, Col].TxtColor = C; Invalidate(); }
        public void SetCellBkgColor(int Row, int Col, Color C) { Cells[Row, Col].BkgColor = C; Invalidate(); }
        public void SetCellBitmap(int Row, int Col, Bitmap B) { Cells[Row, Col].ImgBitmap = B; Invalidate(); }
        public void SetCellReadOnlyState(bool ReadOnly, int Row, int Col) { Cells[Row, Col].ReadOnly = ReadOnly; }
        public void SetColumnWidth(int Col, float Width, CellSizeUnit Unit) { ColWidths[Col] = Width; Invalidate(); }
        public void SetRowHeight(int Row, float Height, CellSizeUnit Unit) { RowHeights[Row] = Height; Invalidate(); }
        public PagePorperties GetPageFormatAndOrientation() { return Page; }

        public void SetPageFormatAndOrientation(PagePorperties.Format F, PagePorperties.Orientation O)
        {
            Page.MyFormat = F;
            Page.MyOrientation = O;
        }

        public void SetCellContentAlignment(DataGridViewContentAlignment A, int Row, int Col)
        {
            int a = (int)Math.Log((int)A, 2);
            Cells[Row, Col].HorzAlign = (StringAlignment)(a % 4);
            Cells[Row, Col].VertAlign = (StringAlignment)(a / 4);
            Invalidate();
        }

        public void SetMergeAreaTxtFont(int FirstRow, int FirstCol, int LastRow, int LastCol, Font F)
        {
            for (int r = FirstRow; r <= LastRow; r++)
                for (int c = FirstCol; c <= LastCol; c++)
                    Cells[r, c].TxtFont = F;
            Invalidate();
        }

        public void MergeCells(int FirstRow, int FirstCol, int LastRow, int LastCol)
        {
            for (int r = FirstRow; r <= LastRow; r++)
                for (int c = FirstCol; c <= LastCol; c++)
                {
                    dgvSmartCell cell = Cells[r, c];
                    cell.MergedFirstRow = FirstRow;
                    cell.MergedFirstCol = FirstCol;
                    cell.MergedLastRow = LastRow;
                    cell.MergedLastCol = LastCol;
                }
            Invalidate();
        }

        public void DeleteAllCells()
        {
            Cells = new dgvSmartCell[0, 0];
            RowHeights = new float[0];
            ColWidths = new float[0];
            Invalidate();
        }

        public int GetRangeHeight(int FirstRow, int LastRow)
        {
            float h = 0;
            for (int r = FirstRow; r <= LastRow && r < RowCount; r++) h += RowHeights[r];
            return (int)h;
        }

        public int GetRangeWidth(int FirstCol, int LastCol)
        {
            float w = 0;
            for (int c = FirstCol; c <= LastCol && c < ColCount; c++) w += ColWidths[c];
            return (int)w;
        }

        private Rectangle CellBounds(dgvSmartCell C)
        {
            return new Rectangle(GetRangeWidth(0, C.MergedFirstCol - 1), GetRangeHeight(0, C.MergedFirstRow - 1),
                GetRangeWidth(C.MergedFirstCol, C.MergedLastCol), GetRangeHeight(C.MergedFirstRow, C.MergedLastRow));
        }

        private Point CellAt(Point P)
        {
            int row = -1, col = -1;
            for (float y = 0; row + 1 < RowCount && y <= P.Y; y += RowHeights[row]) row++;
            for (float x = 0; col + 1 < ColCount && x <= P.X; x += ColWidths[col]) col++;
            if (row < 0 || col < 0 || P.X >= GetRangeWidth(0, ColCount - 1) || P.Y >= GetRangeHeight(0, RowCount - 1)) return new Point(-1, -1);
            return new Point(Cells[row, col].MergedFirstCol, Cells[row, col].MergedFirstRow);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.Clear(BkgColor);
            using (Pen grid = new Pen(GridColor))
                for (int r = 0; r < RowCount; r++)
                    for (int c = 0; c < ColCount; c++)
                    {
                        dgvSmartCell cell = Cells[r, c];
                        if (cell.MergedFirstRow != r || cell.MergedFirstCol != c) continue;
                        Rectangle b = CellBounds(cell);
                        if (b.Width <= 0 || b.Height <= 0) continue;
                        using (SolidBrush bb = new SolidBrush(cell.BkgColor)) e.Graphics.FillRectangle(bb, b);
                        if (cell.ImgBitmap != null) e.Graphics.DrawImage(cell.ImgBitmap, b.Location);
                        using (SolidBrush tb = new SolidBrush(cell.TxtColor))
                        using (StringFormat f = new StringFormat { Alignment = cell.HorzAlign, LineAlignment = cell.VertAlign })
                            e.Graphics.DrawString(cell.Content, cell.TxtFont ?? Font, tb, b, f);
                        e.Graphics.DrawRectangle(grid, b);
                    }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Point p = CellAt(e.Location);
            if (p == HotCell) return;
            if (HotCell.X >= 0 && MyCellMouseLeave != null) MyCellMouseLeave(this, new DataGridViewCellEventArgs(HotCell.X, HotCell.Y));
            HotCell = p;
            if (p.X >= 0 && MyCellMouseEnter != null) MyCellMouseEnter(this, new DataGridViewCellEventArgs(p.X, p.Y));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (HotCell.X >= 0 && MyCellMouseLeave != null) MyCellMouseLeave(this, new DataGridViewCellEventArgs(HotCell.X, HotCell.Y));
            HotCell = new Point(-1, -1);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            Point p = CellAt(e.Location);
            if (e.Button == MouseButtons.Left && p.X >= 0 && MyCellLeftMouseClick != null)
                MyCellLeftMouseClick(this, new DALVITIX_SCAN_TX_Lib.Events.CellClickEventArgs(p.Y, p.X));
        }
    }
}

namespace GeneralHelpers
{
    public class DrawingHelpers
    {
        public enum ThreeDStyle { Flat, Raised, Sunken, ThreeDLine }

        /// <summary>A filled rectangle with a light and a dark edge (Raised: light top left).</summary>
        public void DrawSmartRectangle(Graphics G, Rectangle R, Color C, ThreeDStyle Style)
        {
            using (SolidBrush b = new SolidBrush(C)) G.FillRectangle(b, R);
            if (Style == ThreeDStyle.Flat) return;
            Color light = ControlPaint.LightLight(C), dark = ControlPaint.Dark(C);
            if (Style == ThreeDStyle.Sunken) { Color t = light; light = dark; dark = t; }
            using (Pen l = new Pen(light)) using (Pen d = new Pen(dark))
            {
                G.DrawLine(l, R.Left, R.Top, R.Right - 1, R.Top);
                G.DrawLine(l, R.Left, R.Top, R.Left, R.Bottom - 1);
                G.DrawLine(d, R.Right - 1, R.Top, R.Right - 1, R.Bottom - 1);
                G.DrawLine(d, R.Left, R.Bottom - 1, R.Right - 1, R.Bottom - 1);
            }
        }
    }
}

// Only imported by the form sheet and the main form.
namespace DrawLib { }
namespace Ctl { }
namespace CtlTable { }
