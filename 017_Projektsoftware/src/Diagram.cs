/*
 * Draws line charts of integer measurement tables into a bitmap shown in a picture box, with a
 * grid, axis labels, a sensor legend and a drag-to-zoom view. Callers pass a table to AddData or
 * AddCompareData, where rows are samples and columns are sensor channels, and then call
 * DrawPicture. The combo box picks which block of four columns is plotted. AnalizeData derives the
 * value range, grid step and horizontal scale, which DrawLines, DrawUnits and the plotting loops
 * share through the per-window arrays and SkalH. Any resize or grid change clears the bitmap, so
 * plots must be drawn again afterwards.
 */
#region using
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
#endregion

namespace Projektsoftware
{
    public partial class Diagram : UserControl
    {
        /// <summary>
        /// The seven combo entries map to indices 0 to 6, and Count sizes the per-window arrays.
        /// Window n plots columns 4n to 4n+3 of the table.
        /// </summary>
        private enum SelWindow { AkkData, Window1, Window2, Window3, Window4, Window5, Window6, Count };
        /// <summary>
        /// Indexes MyColor and the legend entries for the four sensor positions inside a window.
        /// </summary>
        private enum SenCol { Sensor1, Sensor2, Sensor3, Sensor4};

        #region Fields
        /// <summary>
        /// Visibility for each sensor position 0 to 3 inside the current window, applied to every
        /// window alike.
        /// </summary>
        public bool[] ShowSensors;
        /// <summary>
        /// When set, comparison data is drawn as one continuous white line instead of a dashed line
        /// in the sensor colours.
        /// </summary>
        public bool WhiteLine;
        private Bitmap BmpDiagram, BmpLegend;
        private Graphics GDiagram, GLegend;
        /// <summary>
        /// Sample tables indexed [sample, channel]. CompareData is drawn after Data, so it lies on
        /// top.
        /// </summary>
        private int[,] Data, CompareData;
        private Color[] MyColor;
        private Font myFont;
        /// <summary>
        /// Per-window arrays indexed by SelectedWindow. MaxVal and MinVal hold the data extremes,
        /// Unit the value step between horizontal grid lines, Min the value at the bottom edge, and
        /// DeltaProPixel the value units per pixel.
        /// </summary>
        private int[] MaxVal, MinVal, Delta, DeltaProPixel, Unit, Min, Max;
        private int LastX, LastY;
        private int SelectedWindow;
        public int GlobalMax;
        /// <summary>
        /// Used in place of the scanned extremes while the combo box is disabled; see
        /// EnableGlobalValue.
        /// </summary>
        public int GlobalMin = 999999;
        /// <summary>
        /// True while the DrawNull placeholder is shown, which suppresses the redraw on a window
        /// change.
        /// </summary>
        private bool Null;
        /// <summary>
        /// Horizontal pixels per sample, set by AnalizeData as the image width divided by the row
        /// count.
        /// </summary>
        private double SkalH = 1;
        private int hLineSpace = 50;
        private int vLineSpace = 50;
        private bool showLegend = true;
        private bool showComboWindow = true;
        // Zoom
        private int StartX, StartY, EndX, EndY;
        /// <summary>
        /// The bitmap shown before zooming, kept so zooming out can restore it. FormResize and the
        /// window change do not dispose it.
        /// </summary>
        private Image Pre;
        private bool Zoomed;
        /// <summary>
        /// Magnification of the current zoom. The tooltip divides by it to map the cursor back to
        /// unzoomed positions.
        /// </summary>
        private float MyZoom;
        #endregion

        #region Properties
        public int HLineSpace
        { 
            get { return hLineSpace; } 
            set
            {
                hLineSpace = value;
                // Redrawing the grid clears the bitmap, so any plotted data has to be drawn again
                // with DrawPicture.
                DrawLines();
            }
        }

        public int VLineSpace
        {
            get { return vLineSpace; }
            set
            {
                vLineSpace = value;
                DrawLines();
            }
        }

        public string Title
        {
            get { return title.Text; }
            set { title.Text = value; }
        }

        public bool ShowLegend
        {
            get { return showLegend; }
            set
            {
                showLegend = value;
                ChangeLegendMode();
            }
        }

        public bool ShowComboWindow
        {
            get { return showComboWindow; }
            set
            {
                showComboWindow = value;
                comboWindow.Visible = value;
            }
        }
        #endregion

        #region Constructor
        public Diagram()
        {
            // Init fills the arrays before the controls exist. FormResize must come after
            // InitializeComponent because it sizes those controls and builds the first bitmaps.
            Init();
            InitializeComponent();
            FormResize();
        }

        private void Init()
        {
            MyColor = new Color[4] {Color.Black, Color.Blue, Color.Red, Color.Yellow};
            myFont = new Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Pixel);
            MaxVal = new int[(int)SelWindow.Count];
            MinVal = new int[(int)SelWindow.Count];
            Delta = new int[(int)SelWindow.Count];
            DeltaProPixel = new int[(int)SelWindow.Count];
            Unit = new int[(int)SelWindow.Count];
            Min = new int[(int)SelWindow.Count];
            Max = new int[(int)SelWindow.Count];
            ShowSensors = new bool[4] { true, true, true, true};

            for (int i = 0; i < (int)SelWindow.Count; i++)
            {
                MaxVal[i] = 0;
                MinVal[i] = 99999999;
                Delta[i] = 0;
                DeltaProPixel[i] = 0;
                Unit[i] = 1;
                Min[i] = 99999999;
                Max[i] = 0;
            }
        }
        #endregion

        #region FormResize
        /// <summary>
        /// Sizes the panel and picture box to the control. It leaves 120 px at the bottom for the
        /// legend and combo box when the combo box is enabled, and 40 px otherwise. It then
        /// replaces both bitmaps and redraws the empty grid.
        /// </summary>
        private void FormResize()
        {
            PicturePanel.Width = this.Width - 20;
            if (comboWindow.Enabled)
                PicturePanel.Height = this.Height - 120;
            else
                PicturePanel.Height = this.Height - 40;

            image.Width = this.Width - 20;
            if (comboWindow.Enabled)
                image.Height = this.Height - 120;
            else
                image.Height = this.Height - 40;
            // The old bitmap is disposed only after the picture box points at the new one, and
            // never when it is the zoom backup Pre.
            Bitmap oldDiagram = BmpDiagram;
            BmpDiagram = new Bitmap(image.Width, image.Height);
            image.Image = BmpDiagram;
            if (GDiagram != null)
                GDiagram.Dispose();
            GDiagram = Graphics.FromImage(image.Image);
            if (oldDiagram != null && oldDiagram != Pre)
                oldDiagram.Dispose();

            legend.Location = new Point(this.Width - legend.Width - 10, this.Height - legend.Height - 10);
            Bitmap oldLegend = BmpLegend;
            BmpLegend = new Bitmap(legend.Width, legend.Height);
            legend.Image = BmpLegend;
            if (GLegend != null)
                GLegend.Dispose();
            GLegend = Graphics.FromImage(legend.Image);
            if (oldLegend != null)
                oldLegend.Dispose();
            // Legend layout: two rows of two entries, each a label followed by a 70×2 bar in that
            // sensor's colour.
            GLegend.DrawString("Sensor 1", myFont, new SolidBrush(Color.Black), new Point(10, 15));
            GLegend.FillRectangle(new SolidBrush(MyColor[(int)SenCol.Sensor1]), 60, 20, 70, 2);
            GLegend.DrawString("Sensor 2", myFont, new SolidBrush(Color.Black), new Point(150, 15));
            GLegend.FillRectangle(new SolidBrush(MyColor[(int)SenCol.Sensor2]), 200, 20, 70, 2);
            GLegend.DrawString("Sensor 3", myFont, new SolidBrush(Color.Black), new Point(10, 45));
            GLegend.FillRectangle(new SolidBrush(MyColor[(int)SenCol.Sensor3]), 60, 50, 70, 2);
            GLegend.DrawString("Sensor 4", myFont, new SolidBrush(Color.Black), new Point(150, 45));
            GLegend.FillRectangle(new SolidBrush(MyColor[(int)SenCol.Sensor4]), 200, 50, 70, 2);

            // Resets the view to the first window. If the index actually changes,
            // comboWindow_SelectedIndexChanged runs at this point.
            comboWindow.SelectedIndex = 0;
            comboWindow.Location = new Point(this.Width - legend.Width - comboWindow.Width - 10, PicturePanel.Location.Y + PicturePanel.Height + 10);
            title.Location = new Point(this.Width / 2 - title.Width / 2, 10);
            
            DrawLines();
        }
        #endregion

        #region Picture
        private void DrawLines()
        {
            // Vertical lines are placed every vLineSpace pixels from the left, and horizontal
            // lines every hLineSpace pixels upward from the bottom edge. Example: height 300 and
            // spacing 50 give horizontal lines at y = 300, 250, … 0.
            GDiagram.Clear(SystemColors.ControlDarkDark);
            int lineHeight = image.Height / hLineSpace;
            int startY = image.Height;

            for (int i = 1; i <= image.Width / vLineSpace; i++)
            {
                Point p = new Point(i * vLineSpace, 0);
                Point p1 = new Point(i * vLineSpace, image.Height);
                GDiagram.DrawLine(new Pen(SystemColors.ControlDark), p, p1);
            }

            for (int i = 0; i <= lineHeight; i++)
            {
                Point p = new Point(0, startY - i * hLineSpace);
                Point p1 = new Point(image.Width, startY - i * hLineSpace);
                GDiagram.DrawLine(new Pen(SystemColors.ControlDark), p, p1);
            }

            this.Refresh();
        }

        private void DrawUnits()
        {
            int lineHeight = image.Height / hLineSpace;
            // Rounds MinVal minus one Unit to a multiple of Unit, truncating toward zero, so the
            // bottom label stays below the minimum. Example: MinVal 1234 and Unit 500 give 734,
            // then 500.
            Min[SelectedWindow] = MinVal[SelectedWindow] - Unit[SelectedWindow];
            Min[SelectedWindow] /= Unit[SelectedWindow];
            Min[SelectedWindow] *= Unit[SelectedWindow];
            int[] Values = new int[lineHeight + 1];
            Max[SelectedWindow] = (1 + MaxVal[SelectedWindow] / Unit[SelectedWindow]) * Unit[SelectedWindow];
            // Integer division: with Unit 500 and hLineSpace 50, one pixel stands for 10 value
            // units. A Unit smaller than hLineSpace yields 0, which the plotting code catches as a
            // DivideByZeroException.
            DeltaProPixel[SelectedWindow] = Unit[SelectedWindow] / hLineSpace;
            int startY = image.Height;

            for (int i = 1; i <= image.Width / vLineSpace; i++)
            {
                // X labels show the sample index at each vertical grid line, converted back from
                // pixels through SkalH.
                GDiagram.DrawString(@"" + (int)(i * vLineSpace / SkalH), myFont, Brushes.Black, new Point(vLineSpace * i - 10, image.Height - 15));
            }

            for (int i = 0; i <= lineHeight; i++)
            {
                // Y labels show the value at each horizontal grid line, starting with Min on the
                // bottom edge.
                Values[i] = Min[SelectedWindow] + i * Unit[SelectedWindow];
                GDiagram.DrawString(@"" + Values[i], myFont, Brushes.Black, new Point(5, startY - i * hLineSpace));
            }
        }

        public void DrawPicture()
        {
            // Each call re-derives the scale, clears the bitmap and redraws the grid and labels
            // before plotting.
            if (Data != null)
            {
                AnalizeData();
                DrawLines();
                DrawUnits();

                // Connects each sample to the next, so n rows give n − 1 segments per channel.
                // Columns beyond the table width are skipped.
                for (int i = 0; i < Data.GetLength(0) - 1; i++)
                {
                    for (int j = SelectedWindow * 4; j < (SelectedWindow + 1) * 4; j++)
                    {
                        if (j < Data.GetLength(1) && ShowSensors[j - SelectedWindow * 4])
                        {
                            int val = Data[i, j];
                            int val1 = Data[i + 1, j];
                            Point start, end;
                            try
                            {
                                // The height above the bottom edge is the distance from Min
                                // divided by DeltaProPixel. Example: Min 500, DeltaProPixel 10 and
                                // value 1500 give 100 px.
                                start = new Point((int)(i    * SkalH), image.Height - Math.Abs((Min[SelectedWindow] - val)  / DeltaProPixel[SelectedWindow]));
                                end   = new Point((int)((i + 1) * SkalH), image.Height - Math.Abs((Min[SelectedWindow] - val1) / DeltaProPixel[SelectedWindow]));
                            }
                            catch (DivideByZeroException)
                            {
                                // When DeltaProPixel is zero, the segment is pinned to the top
                                // edge.
                                start = new Point((int)( i    * SkalH), 0);
                                end   = new Point((int)((i + 1) * SkalH), 0);
                            }
                            using (Pen pen = new Pen(MyColor[j - SelectedWindow * 4]))
                                GDiagram.DrawLine(pen, start, end);
                        }
                    }
                }
                image.Refresh();
            }

            if (CompareData != null)
            {
                if (Data == null)
                {
                    // Without main data, the axes are scaled from the comparison table alone.
                    AnalizeData();
                    DrawLines();
                    DrawUnits();
                }

                // Drawing only every third segment gives the comparison line a dashed look.
                // WhiteLine draws every segment.
                int StepWidth = 3;
                if(WhiteLine)
                    StepWidth = 1;
                for (int i = 0; i < CompareData.GetLength(0) - 1; i += StepWidth)
                {
                    for (int j = SelectedWindow * 4; j < (SelectedWindow + 1) * 4; j++)
                    {
                        if (j < CompareData.GetLength(1) && ShowSensors[j % 4])
                        {
                            int val = CompareData[i, j];
                            int val1 = CompareData[i + 1, j];
                            Point start, end;
                            try
                            {
                                start = new Point((int)(i * SkalH), image.Height - Math.Abs((Min[SelectedWindow] - val) / DeltaProPixel[SelectedWindow]));
                                end = new Point((int)((i + 1) * SkalH), image.Height - Math.Abs((Min[SelectedWindow] - val1) / DeltaProPixel[SelectedWindow]));
                            }
                            catch (DivideByZeroException)
                            {
                                start = new Point((int)(i * SkalH), 0);
                                end = new Point((int)((i + 1) * SkalH), 0);
                            }
                            using (Pen pen = new Pen(WhiteLine ? Color.White : MyColor[j - SelectedWindow * 4]))
                                GDiagram.DrawLine(pen, start, end);
                        }
                    }
                }
                image.Refresh();
            }
        }

        /// <summary>
        /// Draws one horizontal line across the data width for each value in Max, coloured by index
        /// modulo 4 and placed with the same Min and DeltaProPixel as DrawPicture. Nothing is drawn
        /// without main data. The parameter hides the Max field.
        /// </summary>
        public void DrawMaxLines(int[] Max)
        {
            if(Data != null)
            {
                for (int i = 0; i < Max.GetLength(0); i++)
                {
                    if (ShowSensors[i % 4])
                    {
                        Point start, end;
                        try
                        {
                            start = new Point((int)(0 * SkalH), image.Height - Math.Abs((Min[SelectedWindow] - Max[i]) / DeltaProPixel[SelectedWindow]));
                            end = new Point((int)(Data.GetLength(0) * SkalH), image.Height - Math.Abs((Min[SelectedWindow] - Max[i]) / DeltaProPixel[SelectedWindow]));
                        }
                        catch (DivideByZeroException)
                        {
                            start = new Point((int)(0 * SkalH), 0);
                            end = new Point((int)(Data.GetLength(0) * SkalH), 0);
                        }
                        GDiagram.DrawLine(new Pen(MyColor[i % 4]), start, end);
                    }
                }
                image.Refresh();
            }
        }

        /// <summary>
        /// Draws a placeholder: the grid and labels from the current scale, plus flat lines for a
        /// fixed range of −1000 to 100000, over 200 steps at a scale of image width / 150.
        /// </summary>
        public void DrawNull()
        {
            Null = true;
            AnalizeData();
            DrawLines();
            DrawUnits();

            int min = -1000;
            int max = 100000;
            int delta = max - min;
            SkalH = (double)image.Width / 150;
            int unit = delta / (image.Height / hLineSpace);
            int unitLength = (int)Math.Pow(10, Convert.ToString(unit).Length - 1);
            int DeltaProPixel = unitLength / hLineSpace;
            for (int i = 0; i < 200; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    Point start = new Point((int)(i * SkalH), image.Height - Math.Abs(min / DeltaProPixel));
                    Point end = new Point((int)((i + 1) * SkalH), image.Height - Math.Abs(min / DeltaProPixel));
                    // All four colours share one y position, so the last one drawn (yellow) is the
                    // one that stays visible.
                    GDiagram.DrawLine(new Pen(MyColor[j]), start, end);
                }
            }
            image.Refresh();
        }
        #endregion

        #region Events
        private void Diagram_Resize(object sender, EventArgs e)
        {
            FormResize();
        }

        /// <summary>
        /// Derives the scale from Data, or from CompareData only when Data is null. The extremes
        /// only widen between calls until AddData or AddCompareData resets them through Init.
        /// MaxVal starts at 0, so it never falls below 0.
        /// </summary>
        private void AnalizeData()
        {
            if (Data != null)
            {
                if (comboWindow.Enabled)
                {
                    for (int i = 0; i < Data.GetLength(0); i++)
                    {
                        for (int j = SelectedWindow * 4; j < (SelectedWindow + 1) * 4; j++)
                        {
                            if (j < Data.GetLength(1))
                            {
                                if (Data[i, j] > MaxVal[SelectedWindow])
                                    MaxVal[SelectedWindow] = Data[i, j];
                                if (Data[i, j] < MinVal[SelectedWindow])
                                    MinVal[SelectedWindow] = Data[i, j];
                            }
                        }
                    }
                }
                else
                {
                    MaxVal[SelectedWindow] = GlobalMax;
                    MinVal[SelectedWindow] = GlobalMin;
                }

                // Adds headroom above the maximum: 15% when the minimum lies between −1000 and 0,
                // otherwise 10%. Example: MaxVal 2000 and MinVal 0 give Delta 2200.
                if (MinVal[SelectedWindow] < 0 && MinVal[SelectedWindow] > -1000)
                    Delta[SelectedWindow] = (int)(1.15 * MaxVal[SelectedWindow]) - MinVal[SelectedWindow];
                else
                    Delta[SelectedWindow] = (int)(1.10 * MaxVal[SelectedWindow]) - MinVal[SelectedWindow];

                SkalH = (double)image.Width / Data.GetLength(0);

                // This is the raw step per grid row, and it requires an image height of at least
                // hLineSpace. Unit starts at the power of ten below that step, then grows by that
                // power divided by (digits − 1) until it exceeds the step. Example: Delta 2300
                // over 6 rows gives 383; Unit starts at 100, grows by 50 and ends at 400.
                int unit = Delta[SelectedWindow] / (image.Height / hLineSpace);
                Unit[SelectedWindow] = (int)Math.Pow(10, Convert.ToString(unit).Length - 1);
                while (unit % Unit[SelectedWindow] != unit)
                {
                    Unit[SelectedWindow] += (int)(Math.Pow(10, Convert.ToString(unit).Length - 1) / Math.Max(1, Convert.ToString(unit).Length - 1));
                }
                // Comparison data is never analysed while main data is set.
                return;
            }

            if (CompareData != null)
            {
                if (comboWindow.Enabled)
                {
                    for (int i = 0; i < CompareData.GetLength(0); i++)
                    {
                        for (int j = SelectedWindow * 4; j < (SelectedWindow + 1) * 4; j++)
                        {
                            if (j < CompareData.GetLength(1))
                            {
                                if (CompareData[i, j] > MaxVal[SelectedWindow])
                                    MaxVal[SelectedWindow] = CompareData[i, j];
                                if (CompareData[i, j] < MinVal[SelectedWindow])
                                    MinVal[SelectedWindow] = CompareData[i, j];
                            }
                        }
                    }
                }
                else
                {
                    MaxVal[SelectedWindow] = GlobalMax;
                    MinVal[SelectedWindow] = GlobalMin;
                }

                if (MinVal[SelectedWindow] < 0 && MinVal[SelectedWindow] > -1000)
                    Delta[SelectedWindow] = (int)(1.15 * MaxVal[SelectedWindow]) - MinVal[SelectedWindow];
                else
                    Delta[SelectedWindow] = (int)(1.10 * MaxVal[SelectedWindow]) - MinVal[SelectedWindow];

                SkalH = (double)image.Width / CompareData.GetLength(0);

                int unit = Delta[SelectedWindow] / (image.Height / hLineSpace);
                Unit[SelectedWindow] = (int)Math.Pow(10, Convert.ToString(unit).Length - 1);
                while (unit % Unit[SelectedWindow] != unit)
                {
                    Unit[SelectedWindow] += (int)(Math.Pow(10, Convert.ToString(unit).Length - 1) / Math.Max(1, Convert.ToString(unit).Length - 1));
                }
            }
        }
        #endregion

        #region Methodes
        /// <summary>
        /// Resets all per-window statistics before taking the table. The array is kept by
        /// reference, not copied, and nothing is drawn until DrawPicture is called.
        /// </summary>
        public void AddData(int[,] data)
        {
            Init();
            Null = false;
            Data = data;
        }

        public void AddCompareData(int[,] InCompareData)
        {
            Init();
            Null = false;
            CompareData = InCompareData;
        }

        /// <summary>
        /// Sets both spacings and redraws only the grid, which clears any plot.
        /// </summary>
        public void SetLineSpace(int LineSpace)
        {
            hLineSpace = LineSpace;
            vLineSpace = LineSpace;
            DrawLines();
        }

        public void ChangeLegendMode()
        {
            // The combo box and legend are shown and hidden together. The Enabled flag also
            // decides whether AnalizeData scans the data or uses GlobalMax and GlobalMin, and how
            // much room FormResize leaves.
            comboWindow.Enabled = showLegend;
            comboWindow.Visible = showLegend;
            legend.Visible = showLegend;
            FormResize();
        }

        /// <summary>
        /// These values take effect only while the legend is hidden, and are read at the next
        /// AnalizeData call.
        /// </summary>
        public void EnableGlobalValue(int globalMax, int globalMin)
        {
            GlobalMax = globalMax;
            GlobalMin = globalMin;
        }
        #endregion

        #region EventsDiagram
        /// <summary>
        /// Shows the sample index and value under the cursor by inverting the plotting formulas.
        /// The tooltip updates only after the pointer has moved at least 2 px on either axis.
        /// </summary>
        private void image_MouseMove(object sender, MouseEventArgs e)
        {
            if (Unit[SelectedWindow] != -1)
            {
                if (Math.Abs(LastX - e.X) >= 2 || Math.Abs(LastY - e.Y) >= 2)
                {
                    if (Zoomed)
                        toolTipDiagram.Show((int)(e.X / SkalH / MyZoom) + " , " + (Min[SelectedWindow] + DeltaProPixel[SelectedWindow] * (image.Height - e.Y) / MyZoom), this, new Point(image.Left + e.X + 1, image.Top + e.Y - 20), int.MaxValue);
                    else
                        toolTipDiagram.Show((int)(e.X / SkalH)  + " , " + (Min[SelectedWindow] + DeltaProPixel[SelectedWindow] * (image.Height - e.Y)), this, new Point(image.Left + e.X + 1, image.Top + e.Y - 20), int.MaxValue);
               
                    LastX = e.X;
                    LastY = e.Y;
                }
                else if (Math.Abs(LastX - e.X) > 10 || Math.Abs(LastY - e.Y) > 10)
                {
                    toolTipDiagram.Hide(this);
                }
            }
        }

        private void image_MouseLeave(object sender, EventArgs e)
        {
            toolTipDiagram.Hide(this);
        }

        private void comboWindow_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Switching windows rebuilds the bitmap and replots, unless no main data is set or the
            // placeholder is shown.
            SelectedWindow = comboWindow.SelectedIndex;            

            if (Data != null && !Null)
            {
                Bitmap oldDiagram = BmpDiagram;
                BmpDiagram = new Bitmap(image.Width, image.Height);
                image.Image = BmpDiagram;
                if (GDiagram != null)
                    GDiagram.Dispose();
                GDiagram = Graphics.FromImage(image.Image);
                if (oldDiagram != null && oldDiagram != Pre)
                    oldDiagram.Dispose();
                DrawPicture();
            }
        }

        private void image_MouseDown(object sender, MouseEventArgs e)
        {
            StartX = e.X;
            StartY = e.Y;
        }

        /// <summary>
        /// A drag of more than 10 px to the right or down zooms once, and no further zoom happens
        /// while zoomed. A drag that ends left of or above its start restores the unzoomed view.
        /// </summary>
        private void image_MouseUp(object sender, MouseEventArgs e)
        {
            EndX = e.X;
            EndY = e.Y;

            if (EndX - StartX > 10 || EndY - StartY > 10)
            {
                if (!Zoomed)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    // The factor makes the dragged rectangle fill the picture on its tighter axis.
                    // Example: a 600×300 picture and a 150×50 drag give min(4, 6) = 4.
                    MyZoom = Math.Min((float)image.Width / Math.Max(1, EndX - StartX), (float)image.Height / Math.Max(1, EndY - StartY));
                    Pre = image.Image;

                    image.Size = new Size((int)(PicturePanel.Width * MyZoom), (int)(PicturePanel.Height * MyZoom));
                    // Shifts the enlarged box so the drag start lands at the panel's top-left
                    // corner.
                    image.Location = new Point((int)(-StartX * MyZoom), (int)(-StartY * MyZoom));

                    image.Refresh();
                    Zoomed = true;
                    Cursor.Current = Cursors.Default;
                    return;
                }
            }

            if (EndX < StartX || EndY < StartY)
            {
                if (Pre != null)
                {
                    // Restores the size, bitmap and position that were in place before zooming.
                    image.Size = new Size(PicturePanel.Width, PicturePanel.Height);
                    image.Image = Pre;
                    image.Location = new Point(0, 0);

                    image.Refresh();
                    Zoomed = false;
                }
            }
        }
        #endregion
    }
}
