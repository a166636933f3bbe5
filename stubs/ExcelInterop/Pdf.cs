// Stand-in for Microsoft Excel's interop: the PDF export of a sheet (ExportAsFixedFormat), drawn with PDFsharp.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using ClosedXML.Excel;
using ClosedXML.Excel.Drawings;
using PdfSharp.Drawing;
using PdfSharp.Drawing.Layout;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Snippets.Font;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>One page: the sheet's used cells, their merges, fills, borders, texts and pictures, scaled to the page width.</summary>
    internal static class Pdf
    {
        public static void Write(Worksheet Sheet, string Filename)
        {
            if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new FailsafeFontResolver();
            IXLWorksheet ws = Sheet.Sheet;
            IXLRange used = ws.RangeUsed() ?? ws.Range(1, 1, 1, 1);
            int rows = used.LastRow().RowNumber(), cols = used.LastColumn().ColumnNumber();
            // a merged cell's text reaches down to the merge's last row, below the last row with a value
            rows = Math.Max(rows, ws.MergedRanges.Select(m => m.LastRow().RowNumber()).DefaultIfEmpty(0).Max());
            double[] x = new double[cols + 1], y = new double[rows + 1];
            for (int c = 1; c <= cols; c++) x[c] = x[c - 1] + ws.Column(c).Width * 7 * 0.75;
            for (int r = 1; r <= rows; r++) y[r] = y[r - 1] + ws.Row(r).Height;

            PdfDocument doc = new PdfDocument();
            PdfPage page = doc.AddPage();
            page.Size = ws.PageSetup.PaperSize == XLPaperSize.LetterPaper ? PdfSharp.PageSize.Letter : PdfSharp.PageSize.A4;
            page.Orientation = ws.PageSetup.PageOrientation == XLPageOrientation.Landscape ? PdfSharp.PageOrientation.Landscape : PdfSharp.PageOrientation.Portrait;
            double left = ws.PageSetup.Margins.Left * 72, top = ws.PageSetup.Margins.Top * 72;
            double scale = Math.Min(1, (page.Width.Point - left - ws.PageSetup.Margins.Right * 72) / Math.Max(1, x[cols]));
            using (XGraphics g = XGraphics.FromPdfPage(page))
            {
                g.TranslateTransform(left, top);
                g.ScaleTransform(scale);
                HashSet<string> done = new HashSet<string>();
                for (int r = 1; r <= rows; r++)
                    for (int c = 1; c <= cols; c++)
                    {
                        IXLCell cell = ws.Cell(r, c);
                        IXLRange area = cell.IsMerged() ? cell.MergedRange() : cell.AsRange();
                        if (!done.Add(area.RangeAddress.ToString())) continue;
                        int r2 = area.LastRow().RowNumber(), c2 = area.LastColumn().ColumnNumber();
                        XRect box = new XRect(x[c - 1], y[r - 1], x[Math.Min(c2, cols)] - x[c - 1], y[Math.Min(r2, rows)] - y[r - 1]);
                        IXLStyle st = cell.Style;
                        if (st.Fill.BackgroundColor.ColorType == XLColorType.Color && st.Fill.BackgroundColor.Color.A > 0)
                            g.DrawRectangle(new XSolidBrush(XColor.FromArgb(st.Fill.BackgroundColor.Color.ToArgb())), box);
                        if (st.Border.TopBorder != XLBorderStyleValues.None || st.Border.LeftBorder != XLBorderStyleValues.None)
                            g.DrawRectangle(new XPen(XColors.Black, 0.5), box);
                        string text = cell.GetFormattedString();
                        if (text.Length == 0) continue;
                        XFont font = new XFont("Arial", st.Font.FontSize > 0 ? st.Font.FontSize : 8, st.Font.Bold ? XFontStyleEx.Bold : XFontStyleEx.Regular);
                        XBrush brush = st.Font.FontColor.ColorType == XLColorType.Color ? (XBrush)new XSolidBrush(XColor.FromArgb(st.Font.FontColor.Color.ToArgb())) : XBrushes.Black;
                        XTextFormatter tf = new XTextFormatter(g);
                        tf.Alignment = st.Alignment.Horizontal == XLAlignmentHorizontalValues.Center ? XParagraphAlignment.Center
                            : st.Alignment.Horizontal == XLAlignmentHorizontalValues.Right ? XParagraphAlignment.Right : XParagraphAlignment.Left;
                        double h = Math.Min(box.Height, font.GetHeight() * Math.Max(1, text.Split('\n').Length));
                        tf.DrawString(text, font, brush, new XRect(box.X + 1, box.Y + (box.Height - h) / 2, Math.Max(1, box.Width - 2), h), XStringFormats.TopLeft);
                    }
                foreach (IXLPicture p in ws.Pictures)
                {
                    p.ImageStream.Position = 0;
                    MemoryStream s = new MemoryStream();
                    p.ImageStream.CopyTo(s);
                    s.Position = 0;
                    XImage img = XImage.FromStream(s);
                    g.DrawImage(img, x[p.TopLeftCell.Address.ColumnNumber - 1], y[p.TopLeftCell.Address.RowNumber - 1], p.Width * 0.75, p.Height * 0.75);
                }
            }
            doc.Save(Filename);
        }
    }
}
