using System.Text;
using System;
using System.Linq;
using System.Text;

namespace Metrics
{
    class ChartTop10Recipients : ChartInfo
    {
        /// <summary>
        /// Holds the chart's HTML table; when null, nothing is appended.
        /// </summary>
        public string m_exportHtml;

        public ChartTop10Recipients(bool enabled, System.Windows.Forms.DataVisualization.Charting.Chart chart,
          string chartName, string chartTitle, System.Windows.Forms.TabPage tab, InitChart init, ExcelExport excelExport)
            : base(enabled, chart, chartName, chartTitle, tab, init, excelExport)
        {
        }

        /// <summary>
        /// Append the exported HTML of this chart to the report
        /// </summary>
        /// <param name="path">Working directory I'm based on</param>
        public override void SaveChart(String path, System.Text.StringBuilder sbHtml, bool fullImagePath)
        {
            #region Append the exported HTML
            // The report receives the stored HTML table in place of an image, so path and
            // fullImagePath are ignored here.
            sbHtml.Append(m_exportHtml);
            #endregion
        }
    }
}
