/*
 * Wraps each chart on a tab with what the program needs to export it: a PNG file plus HTML table
 * rows, and a hook for Excel export. SaveChart picks an unused file name in the target folder,
 * renders the chart at a fixed size through SaveChartImage, and appends a title row and an image
 * row to the caller's StringBuilder. PrepareExcelExport runs before the ExcelExport delegate: the
 * subclasses copy their option controls and chart data into fields, and some can stop the export
 * with an error box. The two top-list charts skip the image and append ready-made HTML instead.
 */
using System.ComponentModel;
using NetOffice.ExcelApi;
using System.IO;
using System.Windows.Forms.DataVisualization.Charting;
using System.Drawing;
using System.Drawing.Imaging;
using NetOffice.ExcelApi.Tools;
using System.Windows.Forms;
using NetOffice.OfficeApi;

namespace Metrics
{
    using System.Text;

    /// <summary>
    /// Holds a chart, its host tab, an init callback and an Excel export callback, plus three state
    /// flags, of which the constructor sets only m_enabled and m_shareable.
    /// </summary>
    class ChartInfo
    {
        public delegate void InitChart();
        /// <summary>
        /// The export step gets the target worksheet, the BackgroundWorker running it, and this
        /// ChartInfo, whose fields carry the values PrepareExcelExport stored.
        /// </summary>
        public delegate void ExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci);

        public bool m_enabled;
        public bool m_shareable;
        /// <summary>
        /// Not set by the constructor, so it starts out false.
        /// </summary>
        public bool m_initialized;

        public System.Windows.Forms.DataVisualization.Charting.Chart m_chart;
        public TabPage m_tabHost;
        public InitChart m_init;
        /// <summary>
        /// Base of the exported file name; SaveChart derives m_chartFileName from it.
        /// </summary>
        public string m_chartName;
        /// <summary>
        /// Set by SaveChart to the name actually written, which may carry a numeric suffix; it is a
        /// bare file name, not a path.
        /// </summary>
        public string m_chartFileName;
        public string m_chartTitle;
        public ExcelExport m_excelExport;

        /// <summary>
        /// Pixel size every chart is rendered at by SaveChartImage, whatever its size on screen;
        /// being static, it is shared by all charts.
        /// </summary>
        public static Size ExportChartSize = new Size(942, 470);

        public ChartInfo(bool enabled, System.Windows.Forms.DataVisualization.Charting.Chart chart,
          string chartName, string chartTitle, TabPage tab, InitChart init, ExcelExport excelExport)
        {
            // Every chart starts out shareable; only the enabled state comes from the caller.
            m_shareable = true;
            m_enabled = enabled;
            m_chart = chart;
            m_chartName = chartName;
            m_chartTitle = chartTitle;
            m_tabHost = tab;
            m_init = init;
            m_excelExport = excelExport;
        }

        /// <summary>
        /// Writes the chart image into the folder path and appends two table rows to sbHtml. With
        /// fullImagePath false, the img src is the bare file name, which a browser resolves
        /// relative to the HTML document, so the page then has to sit in the same folder as the
        /// image.
        /// </summary>
        public virtual void SaveChart(string path, StringBuilder sbHtml, bool fullImagePath)
        {
            m_chartFileName = $"{m_chartName}.png";

            // There is no upper bound: i counts up until a free name turns up, so existing files
            // are never overwritten. Example with name Traffic: if Traffic.png and Traffic_1.png
            // exist, the first pass finds Traffic.png taken, the second finds Traffic_1.png taken,
            // and Traffic_2.png is written.
            for (int i = 1; ; i++)
            {
                string filename = Path.Combine(path, m_chartFileName);

                if (!File.Exists(filename))
                {
                    SaveChartImage(filename);
                    break;
                }

                // Name for the next pass; the first pass used the unsuffixed name, so suffixes
                // start at 1.
                m_chartFileName = $"{m_chartName}_{i}.png";
            }

            // The title goes into its own centered cell above the image.
            sbHtml.Append("<tr><td style='font-family:Trebuchet MS;font-size:1.5em;text-align:center;padding:20px 0 20px 0'>");
            sbHtml.Append(m_chartTitle);
            sbHtml.Append("</td></tr>");
            sbHtml.Append("<tr><td><img src=\"");
            // Example: folder out and file Traffic_2.png give out\Traffic_2.png on Windows.
            if (fullImagePath)
                sbHtml.Append(path + Path.DirectorySeparatorChar);
            sbHtml.Append(m_chartFileName);
            sbHtml.Append("\"></td></tr>");
        }

        /// <summary>
        /// Renders the chart to a PNG at ExportChartSize and then puts the chart back as it was.
        /// </summary>
        public void SaveChartImage(string filename)
        {
            const string helpFilterName = "helpFilter";

            // Looked up by name; only when a title comes back is it hidden here and shown again in
            // the finally block.
            var helpFilter = m_chart.Titles[helpFilterName];
            if (helpFilter != null)
                helpFilter.Visible = false;

            // First set the size and docking so the output will be of uniform size
            var chartSize = m_chart.Size;
            // Size and Dock are saved so that the finally block can restore them.
            var dockStyle = m_chart.Dock;
            // A docked control takes its size from the parent's layout, so docking is cleared
            // first; otherwise the Size set next would not hold.
            m_chart.Dock = DockStyle.None;
            m_chart.Size = ExportChartSize;
            // The restore steps below run even if SaveImage throws, so the chart returns to its
            // on-screen size and the help title is shown again.
            try
            {
                m_chart.SaveImage(filename, ImageFormat.Png);
            }
            finally
            {
                // Size is restored before Dock, so an undocked chart gets its exact old size, and
                // a docked one is sized by layout again once Dock is back.
                m_chart.Size = chartSize;
                m_chart.Dock = dockStyle;

                if (helpFilter != null)
                    helpFilter.Visible = true;
            }
        }

        /// <summary>
        /// A false result tells the caller not to go ahead; the subclasses return it after showing
        /// an error. The base has nothing to collect or check.
        /// </summary>
        public virtual bool PrepareExcelExport()
        { return true; }
    }

    /// <summary>
    /// Traffic chart that also keeps a time-unit combo box and a checkbox, whose states
    /// PrepareExcelExport copies.
    /// </summary>
    class ChartTraffic : ChartInfo
    {
        public ComboBox m_cbTrafficTimeUnit;
        /// <summary>
        /// Copy of the combo box SelectedIndex, which is -1 when nothing is selected.
        /// </summary>
        public int m_timeUnit;

        public CheckBox m_cbUseTimeUnitExport;
        public bool m_bUseTimeUnitExport;

        public DataPointCollection m_sent;
        public DataPointCollection m_received;

        public ChartTraffic(bool enabled, System.Windows.Forms.DataVisualization.Charting.Chart chart,
          string chartName, string chartTitle, TabPage tab, InitChart init, ExcelExport excelExport,
          ComboBox cbTrafficTimeUnit, CheckBox cbUseTimeUnitExport)
            : base(enabled, chart, chartName, chartTitle, tab, init, excelExport)
        {
            m_cbTrafficTimeUnit = cbTrafficTimeUnit;
            m_cbUseTimeUnitExport = cbUseTimeUnitExport;
        }

        /// <summary>
        /// Copies both control states and the point collections of the series named Sent and
        /// Received. Nothing is validated, so it always returns true.
        /// </summary>
        public override bool PrepareExcelExport()
        {
            m_timeUnit = m_cbTrafficTimeUnit.SelectedIndex;
            m_bUseTimeUnitExport = m_cbUseTimeUnitExport.Checked;

            const string sent = "Sent";

            m_sent = m_chart.Series[sent].Points;

            const string received = "Received";

            m_received = m_chart.Series[received].Points;

            return true;
        }
    }

    /// <summary>
    /// Reply statistics chart with four option controls whose values PrepareExcelExport copies and
    /// partly checks.
    /// </summary>
    class ChartReplyStats : ChartInfo
    {
        public CheckBox m_cbExcelProcessedReplyStats;
        public bool m_excelProcessedReplyStats;

        public ComboBox m_cbReplyStatsTimeUnit;
        public int m_replyStatsTimeUnit;

        public TextBox m_txtReplyStatsIncrement;
        public string m_replyStatsIncrement;

        public ComboBox m_cbReplyStatsTotalsType;
        public int m_replyStatsTotalsType;

        public CustomLabelsCollection m_labels;

        public ChartReplyStats(bool enabled, System.Windows.Forms.DataVisualization.Charting.Chart chart,
          string chartName, string chartTitle, TabPage tab, InitChart init, ExcelExport excelExport,
          CheckBox cbExcelProcessedReplyStats, ComboBox cbReplyStatsTimeUnit, TextBox txtReplyStatsIncrement,
          ComboBox cbReplyStatsTotalsType)
            : base(enabled, chart, chartName, chartTitle, tab, init, excelExport)
        {
            m_cbExcelProcessedReplyStats = cbExcelProcessedReplyStats;
            m_cbReplyStatsTimeUnit = cbReplyStatsTimeUnit;
            m_txtReplyStatsIncrement = txtReplyStatsIncrement;
            m_cbReplyStatsTotalsType = cbReplyStatsTotalsType;
        }

        /// <summary>
        /// All four values and the axis labels are stored before validation, so the fields hold the
        /// new values even when false is returned.
        /// </summary>
        public override bool PrepareExcelExport()
        {
            m_excelProcessedReplyStats = m_cbExcelProcessedReplyStats.Checked;
            m_replyStatsTimeUnit = m_cbReplyStatsTimeUnit.SelectedIndex;
            m_replyStatsIncrement = m_txtReplyStatsIncrement.Text;
            m_replyStatsTotalsType = m_cbReplyStatsTotalsType.SelectedIndex;

            // Custom labels of the X axis of the first chart area.
            m_labels = m_chart.ChartAreas[0].AxisX.CustomLabels;

            // The increment is checked only when the processed-export checkbox is ticked;
            // otherwise any text passes. Examples: 5 passes, while 0, -3 and abc fail either
            // int.TryParse or the greater-than-zero test and bring up the error box.
            if (m_excelProcessedReplyStats)
            {
                if (!int.TryParse(m_replyStatsIncrement, out int increment) || increment <= 0)
                {
                    MessageBox.Show("Reply stats increment must be an integer number greater than 0.",
                        "Export to Excel", MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return false;
                }
            }

            return true;
        }
    }

    /// <summary>
    /// Top recipients chart whose HTML export is the ready-made markup in m_exportHtml, not an
    /// image.
    /// </summary>
    class ChartTopRecipients : ChartInfo
    {
        public string m_exportHtml;

        public ChartTopRecipients(bool enabled, System.Windows.Forms.DataVisualization.Charting.Chart chart,
          string chartName, string chartTitle, TabPage tab, InitChart init, ExcelExport excelExport)
            : base(enabled, chart, chartName, chartTitle, tab, init, excelExport)
        {
        }

        /// <summary>
        /// Ignores path and fullImagePath and writes no file, so this method leaves m_chartFileName
        /// untouched. A null m_exportHtml appends nothing.
        /// </summary>
        public override void SaveChart(string path, StringBuilder sbHtml, bool fullImagePath)
        { sbHtml.Append(m_exportHtml); }
    }

    class ChartTopCategories : ChartInfo
    {
        public string m_exportHtml;

        public ChartTopCategories(bool enabled, System.Windows.Forms.DataVisualization.Charting.Chart chart,
          string chartName, string chartTitle, TabPage tab, InitChart init, ExcelExport excelExport)
            : base(enabled, chart, chartName, chartTitle, tab, init, excelExport)
        {
        }

        /// <summary>
        /// Works like the top recipients chart: the ready-made markup takes the place of the title
        /// and image rows.
        /// </summary>
        public override void SaveChart(string path, StringBuilder sbHtml, bool fullImagePath)
        { sbHtml.Append(m_exportHtml); }
    }

    /// <summary>
    /// Email age chart; unlike ChartReplyStats, it always checks its increment.
    /// </summary>
    class ChartEmailsAge : ChartInfo
    {
        public ComboBox m_cbEmailsAgeTimeUnit;
        public int m_emailsAgeTimeUnit;

        public TextBox m_txtEmailsAgeIncrement;
        public string m_emailsAgeIncrement;

        public CustomLabelsCollection m_labels;

        public ChartEmailsAge(bool enabled, System.Windows.Forms.DataVisualization.Charting.Chart chart,
          string chartName, string chartTitle, TabPage tab, InitChart init, ExcelExport excelExport,
          ComboBox cbEmailsAgeTimeUnit, TextBox txtEmailsAgeIncrement)
            : base(enabled, chart, chartName, chartTitle, tab, init, excelExport)
        {
            m_cbEmailsAgeTimeUnit = cbEmailsAgeTimeUnit;
            m_txtEmailsAgeIncrement = txtEmailsAgeIncrement;
        }

        /// <summary>
        /// Same steps as ChartReplyStats, but the increment check does not depend on any checkbox:
        /// empty text, 0 or a negative number stops the export with an error box.
        /// </summary>
        public override bool PrepareExcelExport()
        {
            m_emailsAgeTimeUnit = m_cbEmailsAgeTimeUnit.SelectedIndex;
            m_emailsAgeIncrement = m_txtEmailsAgeIncrement.Text;

            m_labels = m_chart.ChartAreas[0].AxisX.CustomLabels;

            if (!int.TryParse(m_emailsAgeIncrement, out int increment) || increment <= 0)
            {
                MessageBox.Show("Email age increment must be an integer number greater than 0.",
                    "Export to Excel", MessageBoxButtons.OK, MessageBoxIcon.Error);

                return false;
            }

            return true;
        }
    }

}
