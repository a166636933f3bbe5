// Stand-in for Excel building a new workbook as NetOffice drives it: sheets, cells and their formats are written with ClosedXML; a chart is drawn as a picture on its sheet.
using ClosedXML.Excel;
using NetOffice.ExcelApi.Enums;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace NetOffice.ExcelApi.Enums
{
    public enum XlChartType { xlLine = 4, xlColumnClustered = 51 }
}

namespace NetOffice.ExcelApi
{
    public partial class Workbooks
    {
        /// <summary>
        /// A new workbook of one empty sheet.
        /// </summary>
        public Workbook Add(object Template = null)
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            using (XLWorkbook book = new XLWorkbook())
            {
                book.AddWorksheet("Sheet1");
                book.SaveAs(file);
            }
            Workbook workbook = Open(file);
            File.Delete(file);
            workbook.NewBook();
            return workbook;
        }
    }

    public partial class Workbook
    {
        /// <summary>
        /// Kept in memory: ClosedXML saves a workbook read from a file as a copy of that file.
        /// </summary>
        internal void NewBook()
        {
            book = new XLWorkbook();
            book.AddWorksheet("Sheet1");
        }

        public void SaveAs(object Filename)
        {
            Book.SaveAs((string)Filename);
        }
    }

    public partial class Sheets
    {
        /// <summary>
        /// Adds Count sheets after the last one and returns the last added.
        /// </summary>
        public object Add(object Before = null, object After = null, object Count = null, object Type = null)
        {
            Worksheet sheet = null;
            for (int i = 0; i < (Count == null ? 1 : Convert.ToInt32(Count)); i++)
            {
                string name = "Sheet" + (this.Count + 1);
                Workbook.Package.SheetNames.Add(name);
                sheet = new Worksheet { Name = name, Sheet = Workbook.Book.AddWorksheet(name) };
            }
            return sheet;
        }
    }

    public interface _Worksheet
    {
        string Name { get; set; }
        Range Cells { get; }
        Range Range(object Cell1, object Cell2 = null);
        ChartObjects ChartObjects(object Index = null);
    }

    public partial class Worksheet : _Worksheet
    {
        string _Worksheet.Name
        {
            get { return Sheet.Name; }
            set { Name = Sheet.Name = value; }
        }

        /// <summary>
        /// A range by its address, e.g. "A1:C25".
        /// </summary>
        public Range Range(object Cell1, object Cell2 = null)
        {
            IXLRangeAddress address = Sheet.Range((string)Cell1).RangeAddress;
            return new Range
            {
                Sheet = Sheet, Row = address.FirstAddress.RowNumber, Column = address.FirstAddress.ColumnNumber,
                RowCount = address.LastAddress.RowNumber - address.FirstAddress.RowNumber + 1,
                ColumnCount = address.LastAddress.ColumnNumber - address.FirstAddress.ColumnNumber + 1
            };
        }

        public ChartObjects ChartObjects(object Index = null)
        {
            return new ChartObjects { Sheet = Sheet };
        }
    }

    public partial class Range
    {
        public object NumberFormat
        {
            get { return Sheet.Cell(Row, Column).Style.NumberFormat.Format; }
            set { Sheet.Cell(Row, Column).Style.NumberFormat.Format = (string)value; }
        }

        public Characters Characters { get { return new Characters { Range = this }; } }

        /// <summary>
        /// Widens the columns of the range to their contents.
        /// </summary>
        public object AutoFit()
        {
            Sheet.Columns(Column, Column + Math.Max(ColumnCount, 1) - 1).AdjustToContents();
            return true;
        }
    }

    public partial class Characters
    {
        internal Range Range;

        public Font Font { get { return new Font { Range = Range }; } }
    }

    public partial class Font
    {
        internal Range Range;

        public object Bold
        {
            get { return Range.Sheet.Cell(Range.Row, Range.Column).Style.Font.Bold; }
            set { Range.Sheet.Cell(Range.Row, Range.Column).Style.Font.Bold = Convert.ToBoolean(value); }
        }

        public object Size
        {
            get { return Range.Sheet.Cell(Range.Row, Range.Column).Style.Font.FontSize; }
            set { Range.Sheet.Cell(Range.Row, Range.Column).Style.Font.FontSize = Convert.ToDouble(value); }
        }
    }

    public partial class ChartObjects
    {
        internal IXLWorksheet Sheet;

        public ChartObject Add(double Left, double Top, double Width, double Height)
        {
            return new ChartObject { Chart = new Chart { Sheet = Sheet, Left = Left, Top = Top, Width = Width, Height = Height } };
        }
    }

    public partial class ChartObject
    {
        public Chart Chart { get; internal set; }
    }

    /// <summary>
    /// A chart of the columns of its source range: the first column names the categories, each
    /// further column is a series whose name is in the row above the range.
    /// </summary>
    public partial class Chart
    {
        internal IXLWorksheet Sheet;
        internal double Left, Top, Width, Height;

        public void ChartWizard(object Source = null, object Gallery = null, object Format = null, object PlotBy = null, object CategoryLabels = null,
            object SeriesLabels = null, object HasLegend = null, object Title = null, object CategoryTitle = null, object ValueTitle = null, object ExtraTitle = null)
        {
            Range source = (Range)Source;
            Color[] colors = { Color.FromArgb(220, 57, 18), Color.FromArgb(51, 102, 204), Color.ForestGreen };
            int points = source.RowCount, series = source.ColumnCount - 1;
            List<double[]> values = Enumerable.Range(1, series).Select(c => Enumerable.Range(0, points)
                .Select(r => { double v; return double.TryParse(Convert.ToString(Sheet.Cell(source.Row + r, source.Column + c).Value), out v) ? v : 0; }).ToArray()).ToList();
            double max = Math.Max(values.SelectMany(v => v).DefaultIfEmpty(0).Max(), 1);
            using (Bitmap bitmap = new Bitmap((int)Width, (int)Height))
            using (Graphics g = Graphics.FromImage(bitmap))
            using (System.Drawing.Font font = new System.Drawing.Font(FontFamily.GenericSansSerif, 9))
            {
                g.Clear(Color.White);
                g.DrawString(Convert.ToString(Title), font, Brushes.Black, 10, 5);
                g.DrawString(Convert.ToString(ValueTitle), font, Brushes.Black, 10, 22);
                RectangleF plot = new RectangleF(50, 45, (float)Width - 70, (float)Height - 90);
                g.DrawRectangle(Pens.Gray, plot.X, plot.Y, plot.Width, plot.Height);
                g.DrawString(max.ToString("G4"), font, Brushes.Black, 5, plot.Top);
                float step = plot.Width / Math.Max(points, 1);
                for (int s = 0; s < series; s++)
                {
                    PointF[] line = values[s].Select((v, i) => new PointF(plot.Left + step * (i + 0.5f), plot.Bottom - (float)(v / max) * plot.Height)).ToArray();
                    using (Pen pen = new Pen(colors[s % colors.Length], 2))
                    using (Brush brush = new SolidBrush(colors[s % colors.Length]))
                    {
                        if ((XlChartType)Gallery == XlChartType.xlLine && points > 1)
                            g.DrawLines(pen, line);
                        else if ((XlChartType)Gallery != XlChartType.xlLine)
                            foreach (PointF p in line)
                                g.FillRectangle(brush, p.X - step * 0.4f + s * step * 0.8f / series, p.Y, step * 0.8f / series, plot.Bottom - p.Y);
                        g.DrawString(Convert.ToString(Sheet.Cell(source.Row - 1, source.Column + 1 + s).Value), font, brush, plot.Right - 160 * (series - s), 22);
                    }
                }
                int labelStep = (int)Math.Ceiling(points * 110 / plot.Width);
                for (int i = 0; i < points; i += Math.Max(1, labelStep))
                    g.DrawString(Sheet.Cell(source.Row + i, source.Column).GetFormattedString(), font, Brushes.Black, new RectangleF(plot.Left + step * i, plot.Bottom + 4, 105, 40));
                MemoryStream image = new MemoryStream();
                bitmap.Save(image, ImageFormat.Png);
                image.Position = 0;
                Sheet.AddPicture(image).MoveTo((int)Left, (int)Top);
            }
        }
    }
}
