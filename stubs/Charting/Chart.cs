// Stand-in for System.Windows.Forms.DataVisualization.Charting (Mono's assembly is an empty shell): the members the metrics window calls, drawing line and column charts with GDI+.
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum SeriesChartType { Column, Line, FastLine }
    public enum MarkerStyle { None, Square, Circle }
    public enum ChartValueType { Auto, Int32 }
    public enum Docking { Top, Right, Bottom }
    public enum DateTimeIntervalType { Auto, Number }
    public enum ChartElementType { Nothing, DataPoint, AxisLabels }
    [Flags]
    public enum LabelAutoFitStyles { IncreaseFont = 1, DecreaseFont = 2, LabelsAngleStep30 = 8, LabelsAngleStep45 = 16, WordWrap = 64 }

    public class ChartNamedElement
    {
        public string Name { get; set; }
    }

    /// <summary>
    /// Looks an element up by name; an unknown name gives null.
    /// </summary>
    public class ChartNamedElementCollection<T> : Collection<T> where T : ChartNamedElement
    {
        internal Chart m_chart;

        public T this[string name] { get { return this.FirstOrDefault(e => e.Name == name); } }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            if (item is Series series)
                series.m_chart = m_chart;
            if (item is ChartArea area)
                area.CursorX.m_chart = m_chart;
        }
    }

    public class ChartAreaCollection : ChartNamedElementCollection<ChartArea> { }
    public class SeriesCollection : ChartNamedElementCollection<Series> { }
    public class TitleCollection : ChartNamedElementCollection<Title> { }
    public class LegendCollection : ChartNamedElementCollection<Legend> { }

    public class ChartArea : ChartNamedElement
    {
        public Axis AxisX { get; } = new Axis();
        public Axis AxisX2 { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
        public Axis AxisY2 { get; } = new Axis();
        public Cursor CursorX { get; } = new Cursor();
    }

    public class Axis
    {
        public bool IsStartedFromZero { get; set; } = true;
        public int LabelAutoFitMinFontSize { get; set; } = 6;
        public bool IsLabelAutoFit { get; set; } = true;
        public LabelAutoFitStyles LabelAutoFitStyle { get; set; }
        public LabelStyle LabelStyle { get; } = new LabelStyle();
        public Grid MajorGrid { get; } = new Grid();
        public TickMark MinorTickMark { get; } = new TickMark();
        public string Title { get; set; } = "";
        public Font TitleFont { get; set; } = SystemFonts.DefaultFont;
        public CustomLabelsCollection CustomLabels { get; } = new CustomLabelsCollection();
    }

    public class LabelStyle
    {
        public Font Font { get; set; } = SystemFonts.DefaultFont;
        public int Angle { get; set; }
        public double Interval { get; set; }
        public double IntervalOffset { get; set; }
        public DateTimeIntervalType IntervalType { get; set; }
        public DateTimeIntervalType IntervalOffsetType { get; set; }
    }

    public class Grid
    {
        public bool Enabled { get; set; } = true;
        public Color LineColor { get; set; } = Color.Black;
    }

    public class TickMark
    {
        public bool Enabled { get; set; }
    }

    public class CustomLabel
    {
        public double FromPosition { get; set; }
        public double ToPosition { get; set; }
        public string Text { get; set; } = "";
    }

    public class CustomLabelsCollection : Collection<CustomLabel> { }

    /// <summary>
    /// The X cursor: a pixel is turned into the nearest whole X value of the plot drawn last.
    /// </summary>
    public class Cursor
    {
        internal Chart m_chart;

        public bool IsUserEnabled { get; set; }
        public bool IsUserSelectionEnabled { get; set; }
        public Color LineColor { get; set; } = Color.Red;
        public double Position { get; set; } = double.NaN;

        public void SetCursorPixelPosition(PointF point, bool roundToBoundary)
        {
            Chart.PlotLayout layout = m_chart.GetLayout(m_chart.ClientRectangle);
            Position = Math.Round(layout.PixelToX(point.X));
            m_chart.Invalidate();
        }
    }

    public class Legend : ChartNamedElement
    {
        public StringAlignment Alignment { get; set; }
        public Color BackColor { get; set; }
        public string DockedToChartArea { get; set; }
        public Docking Docking { get; set; } = Docking.Right;
        public Font Font { get; set; } = SystemFonts.DefaultFont;
        public Font TitleFont { get; set; } = SystemFonts.DefaultFont;
        public bool IsDockedInsideChartArea { get; set; }
        public bool IsTextAutoFit { get; set; }
    }

    public class Title : ChartNamedElement
    {
        public ContentAlignment Alignment { get; set; } = ContentAlignment.MiddleCenter;
        public string DockedToChartArea { get; set; }
        public Docking Docking { get; set; } = Docking.Top;
        public Font Font { get; set; } = SystemFonts.DefaultFont;
        public bool IsDockedInsideChartArea { get; set; }
        public string Text { get; set; } = "";
        public bool Visible { get; set; } = true;
    }

    public class Series : ChartNamedElement
    {
        internal Chart m_chart;

        public Series() { Points = new DataPointCollection(this); }

        public DataPointCollection Points { get; }
        public int BorderWidth { get; set; } = 1;
        public string ChartArea { get; set; }
        public SeriesChartType ChartType { get; set; }
        public Color Color { get; set; } = Color.SteelBlue;
        public Font Font { get; set; }
        public string Legend { get; set; }
        public string LegendText { get; set; }
        public string LabelToolTip { get; set; }
        public string ToolTip { get; set; } = "";
        public int MarkerSize { get; set; } = 5;
        public MarkerStyle MarkerStyle { get; set; }
        public Color ShadowColor { get; set; }
        public ChartValueType YValueType { get; set; }
    }

    public class DataPoint
    {
        public DataPoint(double xValue, double yValue)
        {
            XValue = xValue;
            YValues = new double[] { yValue };
        }

        public double XValue { get; set; }
        public double[] YValues { get; set; }
    }

    public class DataPointCollection : Collection<DataPoint>
    {
        readonly Series m_series;
        int m_suspended;

        internal DataPointCollection(Series series) { m_series = series; }

        public void SuspendUpdates() { m_suspended++; }

        public void ResumeUpdates()
        {
            if (m_suspended > 0)
                m_suspended--;
            Changed();
        }

        protected override void InsertItem(int index, DataPoint item) { base.InsertItem(index, item); Changed(); }
        protected override void ClearItems() { base.ClearItems(); Changed(); }

        void Changed()
        {
            if (m_suspended == 0 && m_series.m_chart != null)
                m_series.m_chart.Invalidate();
        }
    }

    public class FormatNumberEventArgs : EventArgs
    {
        public ChartElementType ElementType { get; set; }
        public double Value { get; set; }
        public string LocalizedValue { get; set; }
    }

    public class HitTestResult
    {
        public ChartElementType ChartElementType { get; set; }
        public Series Series { get; set; }
        public int PointIndex { get; set; } = -1;
    }

    public class ToolTipEventArgs : EventArgs
    {
        public string Text { get; set; }
        public HitTestResult HitTestResult { get; set; }
    }

    public class Chart : Control, ISupportInitialize
    {
        readonly ToolTip m_toolTip = new ToolTip();
        string m_toolTipText;

        public Chart()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            ChartAreas.m_chart = this;
            Series.m_chart = this;
        }

        public ChartAreaCollection ChartAreas { get; } = new ChartAreaCollection();
        public SeriesCollection Series { get; } = new SeriesCollection();
        public TitleCollection Titles { get; } = new TitleCollection();
        public LegendCollection Legends { get; } = new LegendCollection();

        public event EventHandler<ToolTipEventArgs> GetToolTipText;
        public event EventHandler<FormatNumberEventArgs> FormatNumber;

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        public void SaveImage(string imageFileName, ImageFormat format)
        {
            using (Bitmap bitmap = new Bitmap(Math.Max(Width, 1), Math.Max(Height, 1)))
            {
                using (Graphics g = Graphics.FromImage(bitmap))
                    Draw(g, new Rectangle(Point.Empty, bitmap.Size));
                bitmap.Save(imageFileName, format);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Draw(e.Graphics, ClientRectangle);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            HitTestResult hit = HitTest(e.X, e.Y);
            string text = "";
            if (hit.Series != null)
            {
                DataPoint point = hit.Series.Points[hit.PointIndex];
                text = (hit.Series.ToolTip ?? "").Replace("#VALX", point.XValue.ToString())
                    .Replace("#VAL{N2}", point.YValues[0].ToString("N2")).Replace("#VAL", point.YValues[0].ToString());
            }
            ToolTipEventArgs args = new ToolTipEventArgs { Text = text, HitTestResult = hit };
            GetToolTipText?.Invoke(this, args);
            if (args.Text != m_toolTipText)
            {
                m_toolTipText = args.Text;
                m_toolTip.SetToolTip(this, args.Text);
            }
        }

        /// <summary>
        /// The point nearest to a pixel, within 10 pixels, of any series.
        /// </summary>
        public HitTestResult HitTest(int x, int y)
        {
            PlotLayout layout = GetLayout(ClientRectangle);
            HitTestResult result = new HitTestResult();
            double best = 10;
            foreach (Series series in Series)
                for (int i = 0; i < series.Points.Count; i++)
                {
                    PointF p = layout.ToPixel(series.Points[i].XValue, series.Points[i].YValues[0]);
                    double distance = Math.Abs(p.X - x) + (series.ChartType == SeriesChartType.Column ? 0 : Math.Abs(p.Y - y));
                    if (distance <= best)
                    {
                        best = distance;
                        result = new HitTestResult { ChartElementType = ChartElementType.DataPoint, Series = series, PointIndex = i };
                    }
                }
            return result;
        }

        /// <summary>
        /// Where the plot sits for a given size: the titles and legend take their rows first.
        /// </summary>
        internal class PlotLayout
        {
            public RectangleF Plot;
            public double XMin, XMax, YMax;

            public double PixelToX(float x) { return XMin + (x - Plot.Left) / Plot.Width * (XMax - XMin); }

            public PointF ToPixel(double x, double y)
            {
                return new PointF((float)(Plot.Left + (x - XMin) / (XMax - XMin) * Plot.Width),
                    (float)(Plot.Bottom - y / YMax * Plot.Height));
            }
        }

        internal PlotLayout GetLayout(Rectangle bounds)
        {
            PlotLayout layout = new PlotLayout();
            float top = bounds.Top + 5, bottom = bounds.Bottom - 5;
            foreach (Title title in Titles.Where(t => t.Visible && t.Text.Length > 0))
                if (title.Docking == Docking.Bottom)
                    bottom -= title.Font.Height + 2;
                else
                    top += title.Font.Height + 2;
            if (Legends.Count > 0)
                top += Legends[0].Font.Height + 4;
            Axis axisX = ChartAreas.Count > 0 ? ChartAreas[0].AxisX : new Axis();
            if (axisX.Title.Length > 0)
                bottom -= axisX.TitleFont.Height + 2;
            bottom -= axisX.LabelStyle.Angle != 0 ? 45 : axisX.LabelStyle.Font.Height * (axisX.CustomLabels.Count > 0 ? 2 : 1) + 8;
            layout.Plot = new RectangleF(bounds.Left + 70, top, Math.Max(bounds.Width - 90, 10), Math.Max(bottom - top, 10));

            var xs = Series.SelectMany(s => s.Points).Select(p => p.XValue)
                .Concat(axisX.CustomLabels.Select(l => (l.FromPosition + l.ToPosition) / 2)).ToList();
            layout.XMin = xs.Count > 0 ? Math.Floor(xs.Min()) - 1 : 0;
            layout.XMax = xs.Count > 0 ? Math.Ceiling(xs.Max()) + 1 : 1;
            double yMax = Series.SelectMany(s => s.Points).Select(p => p.YValues[0]).DefaultIfEmpty(0).Max();
            double step = NiceStep(yMax / 5);
            layout.YMax = Math.Max(Math.Ceiling(yMax / step), 1) * step;
            return layout;
        }

        static double NiceStep(double raw)
        {
            if (raw <= 0)
                return 1;
            double power = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double[] steps = { 1, 2, 5, 10 };
            return steps.First(s => s * power >= raw) * power;
        }

        string FormatLabel(Axis axis, double value)
        {
            FormatNumberEventArgs args = new FormatNumberEventArgs { ElementType = ChartElementType.AxisLabels, Value = value, LocalizedValue = value.ToString("G") };
            FormatNumber?.Invoke(axis, args);
            return args.LocalizedValue;
        }

        void Draw(Graphics g, Rectangle bounds)
        {
            g.Clear(BackColor);
            if (ChartAreas.Count == 0)
                return;
            ChartArea area = ChartAreas[0];
            PlotLayout layout = GetLayout(bounds);
            RectangleF plot = layout.Plot;

            float top = bounds.Top + 5, bottom = bounds.Bottom - 5;
            foreach (Title title in Titles.Where(t => t.Visible && t.Text.Length > 0))
            {
                bool left = title.Alignment == ContentAlignment.BottomLeft || title.Alignment == ContentAlignment.TopLeft || title.Alignment == ContentAlignment.MiddleLeft;
                StringFormat format = new StringFormat { Alignment = left ? StringAlignment.Near : StringAlignment.Center };
                float y = title.Docking == Docking.Bottom ? (bottom -= title.Font.Height + 2) : top;
                if (title.Docking != Docking.Bottom)
                    top += title.Font.Height + 2;
                g.DrawString(title.Text, title.Font, Brushes.Black, new RectangleF(bounds.Left + 5, y, bounds.Width - 10, title.Font.Height + 2), format);
            }
            if (Legends.Count > 0)
            {
                float x = plot.Right;
                foreach (Series series in Series.Reverse())
                {
                    string text = series.LegendText ?? series.Name;
                    x -= g.MeasureString(text, Legends[0].Font).Width + 20;
                    using (Brush brush = new SolidBrush(series.Color))
                        g.FillRectangle(brush, x, top + 4, 10, 10);
                    g.DrawString(text, Legends[0].Font, Brushes.Black, x + 12, top + 1);
                }
            }

            // Grid lines and labels of the Y axis
            double step = NiceStep(layout.YMax / 5);
            for (double v = 0; v <= layout.YMax + step / 2; v += step)
            {
                float y = layout.ToPixel(layout.XMin, v).Y;
                if (area.AxisY.MajorGrid.Enabled && v > 0)
                    using (Pen pen = new Pen(area.AxisY.MajorGrid.LineColor))
                        g.DrawLine(pen, plot.Left, y, plot.Right, y);
                string text = FormatLabel(area.AxisY, v);
                SizeF size = g.MeasureString(text, area.AxisY.LabelStyle.Font);
                g.DrawString(text, area.AxisY.LabelStyle.Font, Brushes.Black, plot.Left - size.Width - 3, y - size.Height / 2);
            }
            if (area.AxisY.Title.Length > 0)
            {
                var state = g.Save();
                g.TranslateTransform(bounds.Left + 2, plot.Bottom);
                g.RotateTransform(-90);
                g.DrawString(area.AxisY.Title, area.AxisY.TitleFont, Brushes.Black, new RectangleF(0, 0, plot.Height, area.AxisY.TitleFont.Height + 2), new StringFormat { Alignment = StringAlignment.Center });
                g.Restore(state);
            }

            // Labels of the X axis: the custom ones, else whole values at a step that leaves room
            Font labelFont = area.AxisX.LabelStyle.Font;
            var labels = area.AxisX.CustomLabels.Select(l => Tuple.Create((l.FromPosition + l.ToPosition) / 2, l.Text)).ToList();
            if (labels.Count == 0)
            {
                double xStep = Math.Max(1, NiceStep((layout.XMax - layout.XMin) / Math.Max(1, plot.Width / 90)));
                for (double v = Math.Ceiling(layout.XMin / xStep) * xStep; v <= layout.XMax; v += xStep)
                    labels.Add(Tuple.Create(v, FormatLabel(area.AxisX, v)));
            }
            foreach (var label in labels)
            {
                float x = layout.ToPixel(label.Item1, 0).X;
                SizeF size = g.MeasureString(label.Item2, labelFont);
                if (area.AxisX.LabelStyle.Angle != 0)
                {
                    var state = g.Save();
                    g.TranslateTransform(x, plot.Bottom + 4);
                    g.RotateTransform(area.AxisX.LabelStyle.Angle);
                    g.DrawString(label.Item2, labelFont, Brushes.Black, -size.Width, 0);
                    g.Restore(state);
                }
                else
                {
                    // Each label wraps within its own share of the axis
                    float width = labels.Count > 1 ? Math.Abs(layout.ToPixel(labels[1].Item1, 0).X - layout.ToPixel(labels[0].Item1, 0).X) : plot.Width;
                    g.DrawString(label.Item2, labelFont, Brushes.Black, new RectangleF(x - width / 2, plot.Bottom + 4, width, bounds.Bottom - plot.Bottom),
                        new StringFormat { Alignment = StringAlignment.Center });
                }
            }
            if (area.AxisX.Title.Length > 0)
                g.DrawString(area.AxisX.Title, area.AxisX.TitleFont, Brushes.Black, new RectangleF(plot.Left, bottom - area.AxisX.TitleFont.Height - 2, plot.Width, area.AxisX.TitleFont.Height + 2),
                    new StringFormat { Alignment = StringAlignment.Center });
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom);
            g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom);

            // The series: columns side by side around their X value, lines with their markers
            var columns = Series.Where(s => s.ChartType == SeriesChartType.Column).ToList();
            float unit = (float)(plot.Width / (layout.XMax - layout.XMin));
            float barWidth = unit * 0.8f / Math.Max(columns.Count, 1);
            foreach (Series series in Series)
            {
                PointF[] points = series.Points.Select(p => layout.ToPixel(p.XValue, p.YValues[0])).ToArray();
                using (Brush brush = new SolidBrush(series.Color))
                using (Pen pen = new Pen(series.Color, series.BorderWidth))
                {
                    if (series.ChartType == SeriesChartType.Column)
                    {
                        float offset = -unit * 0.4f + columns.IndexOf(series) * barWidth;
                        foreach (PointF p in points)
                            g.FillRectangle(brush, p.X + offset, p.Y, barWidth, plot.Bottom - p.Y);
                        continue;
                    }
                    if (points.Length > 1)
                        g.DrawLines(pen, points);
                    float m = series.MarkerSize;
                    foreach (PointF p in points)
                        if (series.MarkerStyle == MarkerStyle.Square)
                            g.FillRectangle(brush, p.X - m / 2, p.Y - m / 2, m, m);
                        else if (series.MarkerStyle == MarkerStyle.Circle)
                            g.FillEllipse(brush, p.X - m / 2, p.Y - m / 2, m, m);
                }
            }

            Cursor cursor = area.CursorX;
            if ((cursor.IsUserEnabled || cursor.IsUserSelectionEnabled) && !double.IsNaN(cursor.Position))
                using (Pen pen = new Pen(cursor.LineColor))
                {
                    float x = layout.ToPixel(cursor.Position, 0).X;
                    g.DrawLine(pen, x, plot.Top, x, plot.Bottom);
                }
        }
    }
}
