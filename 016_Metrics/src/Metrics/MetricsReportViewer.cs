/*
 * Displays mail statistics from a native statistics block as nine tabbed charts and lists, and
 * exports them to an HTML page or an Excel workbook. SetMetricsStats stores the block pointer,
 * fills the summary labels and builds m_charts, one ChartInfo per tab, with the tab's index kept
 * in its Tag. A chart is built by its init delegate the first time its tab is selected, or before
 * an export. All figures except the emails-age ones are read by byte offset from the block, so the
 * block must outlive every read. Clicking a data point or selecting a list item turns it into a
 * filter object and raises FilterChanged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Microsoft.Win32;
using System.IO;
using System.Globalization;
using System.Linq;
using System.Net;
using Range = NetOffice.ExcelApi.Range;
using Sheets = NetOffice.ExcelApi.Sheets;
using _Worksheet = NetOffice.ExcelApi._Worksheet;
using XlChartType = NetOffice.ExcelApi.Enums.XlChartType;

namespace Metrics
{
    public partial class MetricsReportViewer : UserControl
    {
        /// <summary>
        /// Follows the order of the items in cbTrafficTimeUnit, so its SelectedIndex is cast
        /// straight to this type; any value past Weeks takes the month branch in
        /// GetTrafficBucketStart and GetTrafficLabel.
        /// </summary>
        private enum TrafficTimeUnit
        {
            Hours,
            Days,
            Weeks,
            Months,
        }

        /// <summary>
        /// Backing delegate for FilterChanged; the add and remove accessors are synchronized on
        /// this instance.
        /// </summary>
        private EventHandler<MetricsFilterChangedEventArgs> filterChanged;
        /// <summary>
        /// Native statistics block set by SetMetricsStats and not owned by this control; every
        /// GetStatsValue and list read dereferences it, so nothing that reads statistics may run
        /// before that call.
        /// </summary>
        private unsafe CMetricsStats* m_pStats;
        /// <summary>
        /// Optional source for the emails-age chart and sheet; while it is null both stay without
        /// data.
        /// </summary>
        private EmailsDataSource m_emailsDataSource;
        /// <summary>
        /// One entry per tab in tab order; SaveInterfaceSettings reads indices 0, 6 and 8, and the
        /// top-list initializers cast indices 3 and 4 to their subclasses, so the order has to stay
        /// as SetMetricsStats builds it.
        /// </summary>
        private ChartInfo[] m_charts;
        /// <summary>
        /// First hour with traffic, in hours counted from the same origin as GetTrafficHour; the
        /// last hour is this plus the hourly list's count minus one.
        /// </summary>
        private int m_trafficMinHour;
        private int m_trafficMaxHour;
        private unsafe char* m_trafficTooltipFormat;
        private unsafe char* m_trafficLabelFormat;
        /// <summary>
        /// Hours from the first traffic hour to the following midnight, the length of the first day
        /// bucket.
        /// </summary>
        private int m_trafficFirstDayHours;
        /// <summary>
        /// Hours from the first traffic hour to the start of the following Sunday, the length of
        /// the first week bucket.
        /// </summary>
        private int m_trafficFirstWeekHours;
        /// <summary>
        /// Length in hours of each calendar month the traffic spans, the first one counted from the
        /// first traffic hour.
        /// </summary>
        private int[] m_trafficMonths;
        /// <summary>
        /// Point index whose tooltip text is cached in m_lastTrafficTooltip; -1 means none, and it
        /// is reset whenever the traffic points are rebuilt.
        /// </summary>
        private int m_lastTrafficDataPointTooltip;
        private string m_lastTrafficTooltip;
        /// <summary>
        /// Total progress units of an Excel export, 100 per sheet including the summary; set in
        /// SetMetricsStats.
        /// </summary>
        private int m_maxExcelExportProgress;
        private TabPage tabTopCategories;
        private ListView topCategories;
        private TabPage tabEmailsAge;
        private TextBox txtEmailsAgeIncrement;
        private ComboBox cbEmailsAgeTimeUnit;
        private Chart emailsAge;
        /// <summary>
        /// Progress units completed so far; ResetExportProgress must zero it before each export so
        /// the reported percentage starts from zero.
        /// </summary>
        private int m_crtExcelExportProgress;
        private Label lblFilters;
        private Label lblBusiestDay;
        private Label lblBusiestHour;
        private Label lblTotalEmailsReceived;
        private Label lblTotalEmailsSent;
        private TabControl tabs;
        private TabPage tabTraffic;
        private CheckBox cbUseTimeUnitExport;
        private ComboBox cbTrafficTimeUnit;
        private Chart traffic;
        private TabPage tabDailyTraffic;
        private Chart dailyTraffic;
        private TabPage tabWeeklyTraffic;
        private Chart weeklyTraffic;
        private TabPage tabTopPeople;
        private ListView topRecipients;
        private TabPage tabConvesationStats;
        private Chart conversationStats;
        private TabPage tabReplyStats;
        private CheckBox cbExcelProcessedReplyStats;
        private ComboBox cbReplyStatsTotalsType;
        private TextBox txtReplyStatsIncrement;
        private ComboBox cbReplyStatsTimeUnit;
        private Chart replyStats;
        private TabPage tabWordStats;
        private Chart wordStats;
        private Label period;
        private Container components;

        /// <summary>
        /// Raised synchronously from the chart click handlers and the top-recipients selection
        /// handler, carrying a filter built from the clicked bucket or the selected address.
        /// </summary>
        [Browsable(true)]
        [Category("Action")]
        [Description("Invoked after the users selects a data point in a chart")]
        public event EventHandler<MetricsFilterChangedEventArgs> FilterChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                // Delegate.Combine with a null current value returns the added handler itself, so
                // the first subscriber needs no special case.
                this.filterChanged = (EventHandler<MetricsFilterChangedEventArgs>)Delegate.Combine(this.filterChanged, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.filterChanged = (EventHandler<MetricsFilterChangedEventArgs>)Delegate.Remove(this.filterChanged, value);
            }
        }

        [SpecialName]
        protected void raise_FilterChanged(object value0, MetricsFilterChangedEventArgs value1)
        {
            EventHandler<MetricsFilterChangedEventArgs> val = this.filterChanged;
            // The delegate is copied to a local first, so a handler removed between the null check
            // and the call cannot cause a null invoke; with no subscribers nothing is called.
            val?.Invoke(value0, value1);
        }

        /// <summary>
        /// Managed resources are released first; base.Dispose runs in a finally block, so the
        /// control is torn down even if disposing the container throws.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                try
                {
                    this.DisposeManagedResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        /// <summary>
        /// If InitializeComponent throws, the finally block disposes the partly built control
        /// before the exception propagates, since flag is set only after it returns.
        /// </summary>
        public MetricsReportViewer()
        {
            bool flag = false;
            try
            {
                // The tooltip cache starts with no point index, so the first hover over a traffic
                // point builds its text.
                this.m_lastTrafficTooltip = string.Empty;
                this.m_lastTrafficDataPointTooltip = -1;
                this.InitializeComponent();
                flag = true;
            }
            finally
            {
                if (!flag)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// The source is read each time the emails-age chart is redrawn or exported, so a source
        /// set after the chart was drawn appears only on the next redraw.
        /// </summary>
        public void SetEmailsDataSource(EmailsDataSource emailsDataSource)
        {
            this.m_emailsDataSource = emailsDataSource;
        }

        /// <summary>
        /// Call this before each ExportReportAsExcel, so the units that ReportExcelExportProgress
        /// adds start from zero.
        /// </summary>
        public void ResetExportProgress()
        {
            this.m_crtExcelExportProgress = 0;
        }

        /// <summary>
        /// Lets each enabled chart prepare for the Excel export in table order. At the first chart
        /// whose preparation returns false, that chart's tab is selected so the user sees it, and
        /// false is returned without checking later charts.
        /// </summary>
        [return : MarshalAs(UnmanagedType.U1)]
        public bool PrepareExcelExport()
        {
            int num = 0;
            ChartInfo[] array = this.m_charts;
            while (num < array.Length)
            {
                ChartInfo chartInfo = array[num];
                // As for the HTML export, a chart whose tab was never selected is built first,
                // here on the window's thread, so its controls hold their values.
                if (chartInfo.m_enabled && !chartInfo.m_initialized)
                {
                    chartInfo.m_init();
                    chartInfo.m_initialized = true;
                }
                if (chartInfo.m_enabled && !chartInfo.PrepareExcelExport())
                {
                    this.tabs.SelectTab(chartInfo.m_tabHost);
                    return false;
                }
                num++;
                array = this.m_charts;
            }
            return true;
        }

        /// <summary>
        /// Stores the traffic, reply-stats and emails-age control values under the current user's
        /// registry key, under the same names the Initialize methods pass to
        /// Utils.GetInterfaceSetting. A chart that was never built is skipped, because its combo
        /// boxes have no items yet and would report an index of -1.
        /// </summary>
        public void SaveInterfaceSettings()
        {
            if (this.m_charts[0].m_initialized)
            {
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\BeldaTo\\BellsAndWhistlesAddin", "MetricsTrafficUnit", (object)this.cbTrafficTimeUnit.SelectedIndex, RegistryValueKind.DWord);
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\BeldaTo\\BellsAndWhistlesAddin", "MetricsTrafficUnitExcelExport", (object)this.cbUseTimeUnitExport.Checked, RegistryValueKind.DWord);
            }
            if (this.m_charts[6].m_initialized)
            {
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\BeldaTo\\BellsAndWhistlesAddin", "MetricsReplyStatsUnit", (object)this.cbReplyStatsTimeUnit.SelectedIndex, RegistryValueKind.DWord);
                string value = this.txtReplyStatsIncrement.Text;
                // The increment is stored as the typed text; when it is read back,
                // InitializeReplyStats checks it again and replaces a value that is not a positive
                // integer.
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\BeldaTo\\BellsAndWhistlesAddin", "MetricsReplyStatsIncrement", value, RegistryValueKind.String);
                object value2 = this.cbReplyStatsTotalsType.SelectedIndex;
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\BeldaTo\\BellsAndWhistlesAddin", "MetricsReplyStatsTotalsType", value2, RegistryValueKind.DWord);
            }
            if (this.m_charts[8].m_initialized)
            {
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\BeldaTo\\BellsAndWhistlesAddin", "EmailsAgeTimeUnit", (object)this.cbEmailsAgeTimeUnit.SelectedIndex, RegistryValueKind.DWord);
                string value4 = this.txtEmailsAgeIncrement.Text;
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\BeldaTo\\BellsAndWhistlesAddin", "EmailsAgeIncrement", value4, RegistryValueKind.String);
            }
        }

        /// <summary>
        /// Fills the ReportTemplate resource with the summary labels, a table built from every
        /// enabled chart and the filter text, then writes it as UTF-8 to file. Charts that were
        /// never shown are built first. Any exception is logged with its stack trace, shown in a
        /// message box, and turned into a false result.
        /// </summary>
        [return : MarshalAs(UnmanagedType.U1)]
        public unsafe bool ExportReportAsHtml(string file, [MarshalAs(UnmanagedType.U1)] bool fullImagePath, CMetricsReportImpl* pReport)
        {
            // Chart images are saved into the report's directory; fullImagePath is passed on to
            // SaveChart.
            string directoryName = Path.GetDirectoryName(file);
            Module1.LogMessage(pReport, LogLevel.LOGLEVEL_DETAILED, string.Format("Export report to {0}, directory {1}", file, directoryName));
            StreamWriter streamWriter = null;
            try
            {
                // The template is a composite format string: {0} is the period, {1} to {4} the
                // summary labels, {5} the chart table and {6} the filters, so literal braces in it
                // must be doubled.
                string arg = (string)new ResourceManager("Metrics.Metrics", Assembly.GetExecutingAssembly()).GetObject("ReportTemplate");
                StringBuilder stringBuilder = new StringBuilder(1024);
                stringBuilder.Append("<table style='border-spacing:0;border-collapse:collapse'>");
                ChartInfo[] array = this.m_charts;
                foreach (ChartInfo chartInfo in array)
                {
                    if (chartInfo.m_enabled)
                    {
                        if (!chartInfo.m_initialized)
                        {
                            chartInfo.m_init();
                            chartInfo.m_initialized = true;
                        }
                        Module1.LogMessage(pReport, LogLevel.LOGLEVEL_DETAILED, string.Format("Save chart {0}", chartInfo.m_chartTitle));
                        chartInfo.SaveChart(directoryName, stringBuilder, fullImagePath);
                    }
                }
                stringBuilder.Append("</table>");
                Module1.LogMessage(pReport, LogLevel.LOGLEVEL_DETAILED, "Save report content");
                // Append is false, so an existing report is overwritten.
                streamWriter = new StreamWriter(file, false, Encoding.UTF8, 2048);
                streamWriter.Write(string.Format(arg, this.period.Text, this.lblTotalEmailsSent.Text, this.lblTotalEmailsReceived.Text, this.lblBusiestHour.Text, this.lblBusiestDay.Text, stringBuilder.ToString(), this.lblFilters.Text));
                return true;
            }
            catch (Exception ex)
            {
                string arg2 = ex.Message;
                string text = "Failed to export report to HTML. Error message: {0}";
                Module1.LogMessage(pReport, LogLevel.LOGLEVEL_ERROR, string.Format(text, arg2));
                Module1.LogMessage(pReport, LogLevel.LOGLEVEL_ERROR, ex.StackTrace);
                string caption = "Error";
                string text2 = ex.Message;
                text = string.Format("Failed to export report. Error message: {0}", text2);
                MessageBox.Show(this, text, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            finally
            {
                // Closed in finally, so the file is released on failure too; if the exception came
                // before the writer was created there is nothing to close.
                if (streamWriter != null)
                {
                    streamWriter.Close();
                }
            }
        }

        /// <summary>
        /// Throws ExcelNotInstalled, before starting Excel, when the Excel.Application class has no
        /// CLSID entry. Otherwise it creates a workbook with a summary sheet and one sheet per
        /// enabled chart, lets each chart's export delegate fill its sheet, and saves over any
        /// existing file. Call PrepareExcelExport first: it builds charts never shown, and the
        /// reply-stats and emails-age sheets read settings kept in their ChartInfo objects.
        /// </summary>
        public void ExportReportAsExcel(string file, BackgroundWorker worker)
        {
            if (Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\Classes\\Excel.Application\\CLSID", null, null) == null)
            {
                throw new ExcelNotInstalled();
            }
            // The using block disposes the NetOffice application proxy whether the export finishes
            // or throws.
            using (NetOffice.ExcelApi.Application application = new NetOffice.ExcelApi.Application())
            {
                var workbook = application.Workbooks.Add();
                Sheets sheets = workbook.Sheets;
                // Starts at 1 for the summary sheet; with all nine charts enabled, ten sheets are
                // needed.
                int num = 1;
                ChartInfo[] array = this.m_charts;
                foreach (ChartInfo chartInfo in array)
                {
                    if (chartInfo.m_enabled)
                    {
                        num++;
                    }
                }
                int count = sheets.Count;
                // Only the shortfall is added; any extra sheets the new workbook already has are
                // left empty.
                if (count < num)
                {
                    sheets.Add(null, null, num - count);
                }
                this.ExcelExportMetricsStats((_Worksheet)sheets[1], worker);
                // Chart sheets follow the summary in m_charts order, numbered over the enabled
                // charts only.
                int num2 = 2;
                ChartInfo[] array2 = this.m_charts;
                foreach (ChartInfo chartInfo2 in array2)
                {
                    if (chartInfo2.m_enabled)
                    {
                        _Worksheet sheet = (_Worksheet)sheets[num2];
                        num2++;
                        chartInfo2.m_excelExport(sheet, worker, chartInfo2);
                    }
                }
                // The old file is deleted first, so SaveAs does not meet an existing file of that
                // name.
                if (File.Exists(file))
                {
                    File.Delete(file);
                }
                workbook.SaveAs(file);
                workbook.Close();
            }
        }

        private void DisposeManagedResources()
        {
            Container container = this.components;
            if (container != null)
            {
                container.Dispose();
            }
        }

        /// <summary>
        /// Reads a 32-bit int at a byte offset into the statistics block. For example, offset 8 + 3
        /// * 4 = 20 is the sent count for 3 AM. Nothing checks the offset, so callers must match
        /// the native layout.
        /// </summary>
        private unsafe int GetStatsValue(int offset)
        {
            return *(int*)((byte*)this.m_pStats + offset);
        }

        /// <summary>
        /// Reads the pointer stored at offset, the start of a native list. The element size depends
        /// on the list: 28-byte items for the top lists, ints for the reply minutes, and sent and
        /// received int pairs for the hourly traffic.
        /// </summary>
        private unsafe byte* GetTopItemsBegin(int offset)
        {
            return *(byte**)((byte*)this.m_pStats + offset);
        }

        /// <summary>
        /// The item count sits 8 bytes after the begin pointer, so the end is found the same way
        /// whether a pointer is 4 or 8 bytes wide.
        /// </summary>
        private unsafe byte* GetTopItemsEnd(int offset)
        {
            // For example, a list of 3 items that begins at B ends at B + 84.
            return this.GetTopItemsBegin(offset) + 28 * this.GetListCount(offset);
        }

        /// <summary>
        /// The list's element count, stored 8 bytes after its begin pointer.
        /// </summary>
        private unsafe int GetListCount(int offset)
        {
            return *(int*)((byte*)this.m_pStats + offset + 8);
        }

        /// <summary>
        /// An item keeps its name in its first 24 bytes. When the value at byte 20 is below 8, the
        /// text is inline; otherwise the first bytes hold a pointer to it. new string(char*) reads
        /// up to the first null, so the text must be zero-terminated.
        /// </summary>
        private static unsafe string GetTopItemName(byte* item)
        {
            char* text = (char*)item;
            if (*(uint*)(item + 20) >= 8u)
            {
                text = *(char**)item;
            }
            return new string(text);
        }

        /// <summary>
        /// The item's count follows the name, at byte 24.
        /// </summary>
        private static unsafe int GetTopItemCount(byte* item)
        {
            return *(int*)(item + 24);
        }

        /// <summary>
        /// Labels the x axis in 12-hour form and plots one received point and one sent point per
        /// hour from the hourly counters, then shows per-day averages in the dailyAverages title.
        /// Sent counts start at offset 8 and received counts at 104, four bytes per hour.
        /// </summary>
        private void InitializeDailyTraffic()
        {
            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();
            // Each label spans from hour - 0.5 to hour + 0.4 around the point at x = hour; for
            // example, hour 13 gets 12.5 to 13.4 and the text '1 PM'.
            double num = -0.5;
            double num2 = 0.4;
            ChartArea chartArea = this.dailyTraffic.ChartAreas["dailyTraffic"];
            for (int hour = 0; hour < 24; hour++)
            {
                CustomLabel customLabel = new CustomLabel();
                if (hour == 0)
                {
                    customLabel.Text = "12 AM";
                }
                else if (hour == 12)
                {
                    customLabel.Text = "12 PM";
                }
                else if (hour > 12)
                {
                    customLabel.Text = string.Format("{0} PM", hour - 12);
                }
                else
                {
                    customLabel.Text = string.Format("{0} AM", hour);
                }
                customLabel.FromPosition = num;
                customLabel.ToPosition = num2;
                chartArea.AxisX.CustomLabels.Add(customLabel);
                num += 1.0;
                num2 += 1.0;
            }
            DataPointCollection received = this.dailyTraffic.Series["Received"].Points;
            // SuspendUpdates defers redrawing until ResumeUpdates, so the 24 additions cause a
            // single redraw.
            received.SuspendUpdates();
            DataPointCollection sent = this.dailyTraffic.Series["Sent"].Points;
            sent.SuspendUpdates();
            int totalSent = 0;
            int totalReceived = 0;
            for (int hour = 0; hour < 24; hour++)
            {
                double xValue = hour;
                int receivedCount = this.GetStatsValue(104 + hour * 4);
                int sentCount = this.GetStatsValue(8 + hour * 4);
                received.Add(new DataPoint(xValue, receivedCount));
                sent.Add(new DataPoint(xValue, sentCount));
                totalReceived += receivedCount;
                totalSent += sentCount;
            }
            // Offset 400 holds the day count that both per-day averages divide by.
            double days = this.GetStatsValue(400);
            string text = string.Format("Average emails sent per day: {0:N2}     Average emails received per day: {1:N2}", totalSent / days, totalReceived / days);
            this.dailyTraffic.Titles["dailyAverages"].Text = text;
            received.ResumeUpdates();
            sent.ResumeUpdates();
            stopwatch.Stop();
            Debug.WriteLine("Daily traffic initialized in {0} ms", new object[] { stopwatch.ElapsedMilliseconds });
        }

        /// <summary>
        /// Writes the same 24 hourly rows as the chart into rows 2-25 as label, received and sent,
        /// the two averages in F27:G28, and a line chart over A2:C25, then adds one sheet's worth
        /// of progress.
        /// </summary>
        private void DailyTrafficExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            sheet.Name = "Day Hours Traffic";
            Range cells = sheet.Cells;
            cells[1, 2].Value = "Received";
            cells[1, 3].Value = "Sent";
            int totalReceived = 0;
            int totalSent = 0;
            int row = 2;
            for (int hour = 0; hour < 24; hour++)
            {
                if (hour == 0)
                {
                    cells[row, 1].Value = "12 AM";
                }
                else if (hour == 12)
                {
                    cells[row, 1].Value = "12 PM";
                }
                else if (hour > 12)
                {
                    cells[row, 1].Value = string.Format("{0} PM", hour - 12);
                }
                else
                {
                    cells[row, 1].Value = string.Format("{0} AM", hour);
                }
                cells[row, 2].Value = this.GetStatsValue(hour * 4 + 104);
                cells[row, 3].Value = this.GetStatsValue(hour * 4 + 8);
                totalReceived += this.GetStatsValue(hour * 4 + 104);
                totalSent += this.GetStatsValue(hour * 4 + 8);
                row++;
            }
            // The averages sit outside A2:C25, so the chart's data range does not take them in.
            Range range = cells[27, 6];
            range.Value = "Average emails received per day";
            range.Columns.AutoFit();
            Range range2 = cells[27, 7];
            range2.NumberFormat = "0.00";
            range2.Value = (double)totalReceived / (double)this.GetStatsValue(400);
            cells[28, 6].Value = "Average emails sent per day";
            Range range3 = cells[28, 7];
            range3.NumberFormat = "0.00";
            range3.Value = (double)totalSent / (double)this.GetStatsValue(400);
            Range dataRange = sheet.Range("A2:C25");
            Utils.CreateExcelChart(sheet, XlChartType.xlLine, "Day Hours Traffic", dataRange, "Received", "Sent", "Number of messages", null);
            // Same step as ReportExcelExportProgress: with ten sheets, the second one reports 200
            // * 100 / 1000 = 20 percent.
            int progress = this.m_crtExcelExportProgress + 100;
            this.m_crtExcelExportProgress = progress;
            worker.ReportProgress(progress * 100 / this.m_maxExcelExportProgress);
        }

        /// <summary>
        /// Plots the seven weekday counters at x = 1..7, under the Sun to Sat labels set in
        /// InitializeComponent. Received counts are at 300..324, and sent counts are 96 bytes
        /// earlier, at 204..228.
        /// </summary>
        private void InitializeWeeklyTraffic()
        {
            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();
            DataPointCollection received = this.weeklyTraffic.Series["Received"].Points;
            received.SuspendUpdates();
            DataPointCollection sent = this.weeklyTraffic.Series["Sent"].Points;
            sent.SuspendUpdates();
            int totalSent = 0;
            int totalReceived = 0;
            int day = 1;
            for (int offset = 300; offset < 328; offset += 4)
            {
                double xValue = day;
                received.Add(new DataPoint(xValue, this.GetStatsValue(offset)));
                sent.Add(new DataPoint(xValue, this.GetStatsValue(offset - 96)));
                totalSent += this.GetStatsValue(offset - 96);
                totalReceived += this.GetStatsValue(offset);
                day++;
            }
            double num5 = 0.0;
            double num6 = 0.0;
            // The week count at offset 404 is checked first, so with no weeks both averages show
            // 0.00.
            int weeks = this.GetStatsValue(404);
            if (weeks > 0)
            {
                double num8 = weeks;
                num5 = totalSent / num8;
                num6 = totalReceived / num8;
            }
            string text = string.Format("Average emails sent per week: {0:N2}     Average emails received per week: {1:N2}", num5, num6);
            this.weeklyTraffic.Titles["averages"].Text = text;
            received.ResumeUpdates();
            sent.ResumeUpdates();
            stopwatch.Stop();
            Debug.WriteLine("Weekly traffic updated in {0} ms", new object[] { stopwatch.ElapsedMilliseconds });
        }

        /// <summary>
        /// Lists the received top list (offset 636) and then the sent one (offset 624), each in its
        /// own group. The same lists are kept as HTML in the chart's m_exportHtml for the HTML
        /// report. The group name later tells topRecipients_SelectedIndexChanged whether an address
        /// was sent to.
        /// </summary>
        private unsafe void InitializeTopRecipients()
        {
            ListViewGroup receivedGroup = this.topRecipients.Groups["groupReceived"];
            byte* end = this.GetTopItemsEnd(636);
            // Steps through 28-byte items from begin to end; an empty list has begin equal to end
            // and adds nothing.
            for (byte* item = this.GetTopItemsBegin(636); item != end; item += 28)
            {
                ListViewItem listViewItem = new ListViewItem(GetTopItemName(item), receivedGroup);
                listViewItem.SubItems.Add(string.Format("{0}", GetTopItemCount(item)));
                this.topRecipients.Items.Add(listViewItem);
            }
            ListViewGroup sentGroup = this.topRecipients.Groups["groupSent"];
            byte* end2 = this.GetTopItemsEnd(624);
            for (byte* item = this.GetTopItemsBegin(624); item != end2; item += 28)
            {
                ListViewItem listViewItem2 = new ListViewItem(GetTopItemName(item), sentGroup);
                listViewItem2.SubItems.Add(string.Format("{0}", GetTopItemCount(item)));
                this.topRecipients.Items.Add(listViewItem2);
            }
            StringBuilder html = new StringBuilder();
            this.AppendTopItemsHtml(html, "Top Email Addresses - Received", 636);
            this.AppendTopItemsHtml(html, "Top Email Addresses - Sent", 624);
            ((ChartTopRecipients)this.m_charts[3]).m_exportHtml = html.ToString();
        }

        /// <summary>
        /// Writes the received list below a heading in row 1 and column headers in row 2, leaves
        /// one blank row, then writes the sent list the same way. For example, 5 received items
        /// fill rows 3-7, the Sent heading lands on row 9, its headers on row 10 and its items from
        /// row 11.
        /// </summary>
        private unsafe void TopRecipientsExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            sheet.Name = "Top Recipients";
            Range cells = sheet.Cells;
            Range receivedHeader = cells[1, 1];
            receivedHeader.Value = "Received";
            receivedHeader.Characters.Font.Bold = true;
            receivedHeader.Characters.Font.Size = 14;
            Range addressHeader = cells[2, 1];
            addressHeader.Value = "Address";
            addressHeader.Characters.Font.Bold = true;
            Range emailsHeader = cells[2, 2];
            emailsHeader.Value = "Emails";
            emailsHeader.Characters.Font.Bold = true;
            int i = 3;
            byte* end = this.GetTopItemsEnd(636);
            for (byte* item = this.GetTopItemsBegin(636); item != end; item += 28)
            {
                cells[i, 1].Value = GetTopItemName(item);
                cells[i, 2].Value = GetTopItemCount(item);
                i++;
            }
            i++;
            Range sentHeader = cells[i, 1];
            sentHeader.Value = "Sent";
            sentHeader.Characters.Font.Bold = true;
            sentHeader.Characters.Font.Size = 14;
            i++;
            Range addressHeader2 = cells[i, 1];
            addressHeader2.Value = "Address";
            addressHeader2.Characters.Font.Bold = true;
            Range emailsHeader2 = cells[i, 2];
            emailsHeader2.Value = "Emails";
            emailsHeader2.Characters.Font.Bold = true;
            i++;
            byte* end2 = this.GetTopItemsEnd(624);
            for (byte* item = this.GetTopItemsBegin(624); item != end2; item += 28)
            {
                cells[i, 1].Value = GetTopItemName(item);
                cells[i, 2].Value = GetTopItemCount(item);
                i++;
            }
            sheet.Range("A1:A25").Columns.AutoFit();
            int progress = this.m_crtExcelExportProgress + 100;
            this.m_crtExcelExportProgress = progress;
            worker.ReportProgress(progress * 100 / this.m_maxExcelExportProgress);
        }

        /// <summary>
        /// Lists the categories of the top list at offset 612 and keeps an HTML copy for the
        /// report, as the recipients tab does.
        /// </summary>
        private unsafe void InitializeTopCategories()
        {
            ListView.ListViewItemCollection items = this.topCategories.Items;
            byte* end = this.GetTopItemsEnd(612);
            for (byte* item = this.GetTopItemsBegin(612); item != end; item += 28)
            {
                items.Add(GetTopItemName(item)).SubItems.Add(string.Format("{0}", GetTopItemCount(item)));
            }
            StringBuilder html = new StringBuilder();
            this.AppendTopItemsHtml(html, "Top Categories", 612);
            ((ChartTopCategories)this.m_charts[4]).m_exportHtml = html.ToString();
        }

        /// <summary>
        /// Headers go in row 1 and items from row 2; i ends one past the last written row, so
        /// A1:B{i} covers every row when the columns are fitted.
        /// </summary>
        private unsafe void TopCategoriesExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            sheet.Name = "Top Categories";
            Range cells = sheet.Cells;
            Range range = cells[1, 1];
            range.Value = "Category";
            range.Characters.Font.Bold = true;
            Range range3 = cells[1, 2];
            range3.Value = "Emails";
            range3.Characters.Font.Bold = true;
            int i = 2;
            byte* end = this.GetTopItemsEnd(612);
            for (byte* item = this.GetTopItemsBegin(612); item != end; item += 28)
            {
                cells[i, 1].Value = GetTopItemName(item);
                cells[i, 2].Value = GetTopItemCount(item);
                i++;
            }
            sheet.Range(string.Format("A1:B{0}", i)).Columns.AutoFit();
            int progress = this.m_crtExcelExportProgress + 100;
            this.m_crtExcelExportProgress = progress;
            worker.ReportProgress(progress * 100 / this.m_maxExcelExportProgress);
        }

        /// <summary>
        /// Fills both combo boxes, then restores the stored unit, increment and totals choice. The
        /// fallbacks are minutes; 15 for minutes or 1 otherwise; and replied threads only. Neither
        /// combo has a change handler, so the chart is drawn by the explicit UpdateReplyStats call
        /// at the end, after the items exist.
        /// </summary>
        private void InitializeReplyStats()
        {
            this.cbReplyStatsTimeUnit.Items.Add("minutes");
            this.cbReplyStatsTimeUnit.Items.Add("hours");
            this.cbReplyStatsTimeUnit.Items.Add("days");
            int timeUnit = (int)Utils.GetInterfaceSetting("MetricsReplyStatsUnit", 0);
            if (timeUnit < 0 || timeUnit >= this.cbReplyStatsTimeUnit.Items.Count)
            {
                this.cbReplyStatsTimeUnit.SelectedIndex = 0;
            }
            else
            {
                this.cbReplyStatsTimeUnit.SelectedIndex = timeUnit;
            }
            int num;
            // The stored text goes into the box first; if it is not a positive integer, it is
            // replaced according to the unit already selected.
            if (!int.TryParse(this.txtReplyStatsIncrement.Text = (string)Utils.GetInterfaceSetting("MetricsReplyStatsIncrement", "15"), out num) || num <= 0)
            {
                if (this.cbReplyStatsTimeUnit.SelectedIndex == 0)
                {
                    this.txtReplyStatsIncrement.Text = "15";
                }
                else
                {
                    this.txtReplyStatsIncrement.Text = "1";
                }
            }
            this.cbReplyStatsTotalsType.Items.Add("include all threads");
            this.cbReplyStatsTotalsType.Items.Add("include only replied threads");
            int totalsType = (int)Utils.GetInterfaceSetting("MetricsReplyStatsTotalsType", 1);
            if (totalsType < 0 || totalsType >= this.cbReplyStatsTotalsType.Items.Count)
            {
                this.cbReplyStatsTotalsType.SelectedIndex = 1;
            }
            else
            {
                this.cbReplyStatsTotalsType.SelectedIndex = totalsType;
            }
            this.UpdateReplyStats();
        }

        /// <summary>
        /// Formats v units of timeUnit as a duration. Minutes (0) split into days, hours and
        /// minutes; hours (1) split into days and hours; other units are not split. A zero
        /// remainder after a larger part is dropped. For example, 1500 minutes gives '1d 1h' in
        /// compact form and '1 day 1 hour' in long form, while 0 gives '0m'.
        /// </summary>
        private static string GetTimeUnitChartXLabel(int v, int timeUnit, string strUnit, string strUnits, [MarshalAs(UnmanagedType.U1)] bool compact)
        {
            string result = null;
            if (timeUnit == 0)
            {
                int num = v / 1440;
                if (num > 0)
                {
                    if (compact)
                    {
                        result = string.Format("{0}d", num);
                    }
                    else
                    {
                        string arg;
                        if (num == 1)
                        {
                            arg = "day";
                        }
                        else
                        {
                            arg = "days";
                        }
                        result = string.Format("{0} {1}", num, arg);
                    }
                    v -= num * 1440;
                }
                int num2 = v / 60;
                if (num2 > 0)
                {
                    string text;
                    if (compact)
                    {
                        text = string.Format("{0}h", num2);
                    }
                    else
                    {
                        string arg;
                        if (num2 == 1)
                        {
                            arg = "hour";
                        }
                        else
                        {
                            arg = "hours";
                        }
                        text = string.Format("{0} {1}", num2, arg);
                    }
                    if (result == null)
                    {
                        result = text;
                    }
                    else
                    {
                        result = result + " " + text;
                    }
                    v -= num2 * 60;
                }
            }
            else if (timeUnit == 1)
            {
                int num3 = v / 24;
                if (num3 > 0)
                {
                    if (compact)
                    {
                        result = string.Format("{0}d", num3);
                    }
                    else
                    {
                        string arg;
                        if (num3 == 1)
                        {
                            arg = "day";
                        }
                        else
                        {
                            arg = "days";
                        }
                        result = string.Format("{0} {1}", num3, arg);
                    }
                    v -= num3 * 24;
                }
            }
            if (v == 0 && result != null)
            {
                return result;
            }
            string text2;
            if (compact)
            {
                // Compact form uses just the unit's first letter, for example 'm' for 'minute'.
                text2 = string.Format("{0}{1}", v, strUnit[0]);
            }
            else
            {
                string arg;
                if (v == 1)
                {
                    arg = strUnit;
                }
                else
                {
                    arg = strUnits;
                }
                text2 = string.Format("{0} {1}", v, arg);
            }
            if (result == null)
            {
                return text2;
            }
            return result + " " + text2;
        }

        /// <summary>
        /// Plots, for each of eight word-count buckets, the share of received and sent mails as a
        /// percentage of the totals at offsets 392 and 396. Sent counters are at 760..788 and
        /// received ones 36 bytes later, at 796..824. For example, 30 received mails in the second
        /// bucket out of 200 give 15.00.
        /// </summary>
        private void InitializeWordStats()
        {
            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();
            DataPointCollection received = this.wordStats.Series["Received"].Points;
            received.SuspendUpdates();
            DataPointCollection sent = this.wordStats.Series["Sent"].Points;
            sent.SuspendUpdates();
            double totalReceived = this.GetStatsValue(392);
            double totalSent = this.GetStatsValue(396);
            double num5 = 1.0;
            for (int offset = 760; offset < 792; offset += 4)
            {
                double num7;
                // A zero total plots 0 instead of dividing by it.
                if (totalReceived != 0.0)
                {
                    num7 = this.GetStatsValue(offset + 36) * 100.0 / totalReceived;
                }
                else
                {
                    num7 = 0.0;
                }
                double xValue = num5;
                received.Add(new DataPoint(xValue, num7));
                double num8;
                if (totalSent != 0.0)
                {
                    num8 = this.GetStatsValue(offset) * 100.0 / totalSent;
                }
                else
                {
                    num8 = 0.0;
                }
                sent.Add(new DataPoint(xValue, num8));
                num5 += 1.0;
            }
            received.ResumeUpdates();
            sent.ResumeUpdates();
            stopwatch.Stop();
            Debug.WriteLine("Word stats initialized in {0} ms", new object[] { stopwatch.ElapsedMilliseconds });
        }

        /// <summary>
        /// Builds the summary labels, the tab control with its nine pages in the same order as
        /// m_charts, and each chart's area, series, legend and titles. It then wires the mouse,
        /// tooltip, format and selection handlers. Series and title names set here, such as
        /// Received, Sent, averages, dailyAverages, average and refDate, are looked up by name
        /// elsewhere. tabs.Selecting drives the lazy chart building.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblFilters = new Label();
            this.lblBusiestDay = new Label();
            this.lblBusiestHour = new Label();
            Label label7 = new Label();
            Label label11 = new Label();
            this.lblTotalEmailsReceived = new Label();
            this.lblTotalEmailsSent = new Label();
            this.tabs = new TabControl();
            this.tabTraffic = new TabPage();
            this.cbUseTimeUnitExport = new CheckBox();
            this.cbTrafficTimeUnit = new ComboBox();
            Label label4 = new Label();
            this.traffic = new Chart();
            this.tabDailyTraffic = new TabPage();
            this.dailyTraffic = new Chart();
            this.tabWeeklyTraffic = new TabPage();
            this.weeklyTraffic = new Chart();
            this.tabTopPeople = new TabPage();
            this.topRecipients = new ListView();
            ColumnHeader columnHeader1 = new ColumnHeader();
            ColumnHeader columnHeader2 = new ColumnHeader();
            this.tabTopCategories = new TabPage();
            this.topCategories = new ListView();
            ColumnHeader columnHeader3 = new ColumnHeader();
            ColumnHeader columnHeader4 = new ColumnHeader();
            this.tabConvesationStats = new TabPage();
            this.conversationStats = new Chart();
            this.tabReplyStats = new TabPage();
            this.cbExcelProcessedReplyStats = new CheckBox();
            this.cbReplyStatsTotalsType = new ComboBox();
            Label label8 = new Label();
            Button btnUpdateReplyStats = new Button();
            this.txtReplyStatsIncrement = new TextBox();
            Label label3 = new Label();
            Label label2 = new Label();
            this.cbReplyStatsTimeUnit = new ComboBox();
            this.replyStats = new Chart();
            this.tabWordStats = new TabPage();
            this.wordStats = new Chart();
            this.tabEmailsAge = new TabPage();
            this.emailsAge = new Chart();
            this.period = new Label();
            Label label6 = new Label();
            Button btnUpdateEmailsAge = new Button();
            this.txtEmailsAgeIncrement = new TextBox();
            Label label1 = new Label();
            this.cbEmailsAgeTimeUnit = new ComboBox();
            this.tabs.SuspendLayout();
            this.tabTraffic.SuspendLayout();
            this.traffic.BeginInit();
            this.tabDailyTraffic.SuspendLayout();
            this.dailyTraffic.BeginInit();
            this.tabWeeklyTraffic.SuspendLayout();
            this.weeklyTraffic.BeginInit();
            this.tabTopPeople.SuspendLayout();
            this.tabTopCategories.SuspendLayout();
            this.tabConvesationStats.SuspendLayout();
            this.conversationStats.BeginInit();
            this.tabReplyStats.SuspendLayout();
            this.replyStats.BeginInit();
            this.tabWordStats.SuspendLayout();
            this.wordStats.BeginInit();
            this.tabEmailsAge.SuspendLayout();
            this.emailsAge.BeginInit();
            base.SuspendLayout();
            this.lblFilters.AutoSize = true;
            this.lblFilters.Location = new Point(0, 20);
            this.lblFilters.Margin = new Padding(2, 0, 2, 0);
            this.lblFilters.Name = "lblFilters";
            this.lblFilters.Size = new Size(36, 15);
            this.lblFilters.TabIndex = 31;
            this.lblFilters.Text = "filters";
            this.lblBusiestDay.AutoSize = true;
            this.lblBusiestDay.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblBusiestDay.Location = new Point(388, 64);
            this.lblBusiestDay.Margin = new Padding(2, 0, 2, 0);
            this.lblBusiestDay.Name = "lblBusiestDay";
            this.lblBusiestDay.Size = new Size(41, 16);
            this.lblBusiestDay.TabIndex = 30;
            this.lblBusiestDay.Text = "label9";
            this.lblBusiestHour.AutoSize = true;
            this.lblBusiestHour.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblBusiestHour.Location = new Point(388, 44);
            this.lblBusiestHour.Margin = new Padding(2, 0, 2, 0);
            this.lblBusiestHour.Name = "lblBusiestHour";
            this.lblBusiestHour.Size = new Size(28, 16);
            this.lblBusiestHour.TabIndex = 29;
            this.lblBusiestHour.Text = "N/A";
            label7.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            label7.Location = new Point(301, 64);
            label7.Margin = new Padding(2, 0, 2, 0);
            label7.Name = "lblDay";
            label7.Size = new Size(81, 17);
            label7.TabIndex = 27;
            label7.Text = "Busiest day:";
            label11.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            label11.Location = new Point(301, 44);
            label11.Margin = new Padding(2, 0, 2, 0);
            label11.Name = "lblHour";
            label11.Size = new Size(86, 17);
            label11.TabIndex = 26;
            label11.Text = "Busiest hour:";
            this.lblTotalEmailsReceived.AutoSize = true;
            this.lblTotalEmailsReceived.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblTotalEmailsReceived.Location = new Point(0, 64);
            this.lblTotalEmailsReceived.Margin = new Padding(2, 0, 2, 0);
            this.lblTotalEmailsReceived.Name = "lblTotalEmailsReceived";
            this.lblTotalEmailsReceived.Size = new Size(55, 16);
            this.lblTotalEmailsReceived.TabIndex = 25;
            this.lblTotalEmailsReceived.Text = "received";
            this.lblTotalEmailsSent.AutoSize = true;
            this.lblTotalEmailsSent.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblTotalEmailsSent.Location = new Point(0, 44);
            this.lblTotalEmailsSent.Margin = new Padding(2, 0, 2, 0);
            this.lblTotalEmailsSent.Name = "lblTotalEmailsSent";
            this.lblTotalEmailsSent.Size = new Size(31, 16);
            this.lblTotalEmailsSent.TabIndex = 24;
            this.lblTotalEmailsSent.Text = "sent";
            this.tabs.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.tabs.Controls.Add(this.tabTraffic);
            this.tabs.Controls.Add(this.tabDailyTraffic);
            this.tabs.Controls.Add(this.tabWeeklyTraffic);
            this.tabs.Controls.Add(this.tabTopPeople);
            this.tabs.Controls.Add(this.tabTopCategories);
            this.tabs.Controls.Add(this.tabConvesationStats);
            this.tabs.Controls.Add(this.tabReplyStats);
            this.tabs.Controls.Add(this.tabWordStats);
            this.tabs.Controls.Add(this.tabEmailsAge);
            this.tabs.Location = new Point(0, 93);
            this.tabs.Margin = new Padding(2);
            this.tabs.Name = "tabs";
            this.tabs.SelectedIndex = 0;
            this.tabs.Size = new Size(858, 438);
            this.tabs.TabIndex = 23;
            this.tabs.Selecting += new TabControlCancelEventHandler(this.tabs_Selecting);
            this.tabTraffic.Controls.Add(this.cbUseTimeUnitExport);
            this.tabTraffic.Controls.Add(this.cbTrafficTimeUnit);
            this.tabTraffic.Controls.Add(label4);
            this.tabTraffic.Controls.Add(this.traffic);
            this.tabTraffic.Location = new Point(4, 24);
            this.tabTraffic.Margin = new Padding(2);
            this.tabTraffic.Name = "tabTraffic";
            this.tabTraffic.Size = new Size(850, 410);
            this.tabTraffic.TabIndex = 6;
            this.tabTraffic.Text = "Traffic";
            this.tabTraffic.UseVisualStyleBackColor = true;
            this.cbUseTimeUnitExport.AutoSize = true;
            this.cbUseTimeUnitExport.Checked = true;
            this.cbUseTimeUnitExport.CheckState = CheckState.Checked;
            this.cbUseTimeUnitExport.Location = new Point(176, 21);
            this.cbUseTimeUnitExport.Margin = new Padding(2);
            this.cbUseTimeUnitExport.Name = "cbUseTimeUnitExport";
            this.cbUseTimeUnitExport.Size = new Size(273, 19);
            this.cbUseTimeUnitExport.TabIndex = 3;
            this.cbUseTimeUnitExport.Text = "Use this time unit when exporting data in Excel";
            this.cbUseTimeUnitExport.UseVisualStyleBackColor = true;
            this.cbTrafficTimeUnit.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbTrafficTimeUnit.FormattingEnabled = true;
            this.cbTrafficTimeUnit.Location = new Point(73, 18);
            this.cbTrafficTimeUnit.Margin = new Padding(2);
            this.cbTrafficTimeUnit.Name = "cbTrafficTimeUnit";
            this.cbTrafficTimeUnit.Size = new Size(92, 23);
            this.cbTrafficTimeUnit.TabIndex = 2;
            this.cbTrafficTimeUnit.SelectedIndexChanged += new EventHandler(this.cbTrafficTimeUnit_SelectedIndexChanged);
            this.traffic.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            ChartArea chartArea = new ChartArea();
            chartArea.AxisX.IsStartedFromZero = false;
            chartArea.AxisX.LabelAutoFitMinFontSize = 9;
            chartArea.AxisX.LabelStyle.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea.AxisX.MajorGrid.Enabled = false;
            chartArea.AxisY.IsLabelAutoFit = false;
            chartArea.AxisY.LabelStyle.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea.AxisY.MajorGrid.LineColor = Color.LightGray;
            chartArea.AxisY.Title = "Number of messages";
            chartArea.AxisY.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea.CursorX.IsUserSelectionEnabled = true;
            chartArea.CursorX.LineColor = Color.DarkGray;
            chartArea.Name = "traffic";
            this.traffic.ChartAreas.Add(chartArea);
            Legend legend = new Legend();
            legend.Alignment = StringAlignment.Far;
            legend.BackColor = Color.Transparent;
            legend.DockedToChartArea = "traffic";
            legend.Docking = Docking.Top;
            legend.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            legend.IsDockedInsideChartArea = false;
            legend.IsTextAutoFit = false;
            legend.Name = "traffic";
            this.traffic.Legends.Add(legend);
            this.traffic.Location = new Point(0, 46);
            this.traffic.Margin = new Padding(2);
            this.traffic.Name = "traffic";
            Series series = new Series();
            series.BorderWidth = 2;
            series.ChartArea = "traffic";
            series.ChartType = SeriesChartType.FastLine;
            series.Color = Color.FromArgb(220, 57, 18);
            series.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series.LabelToolTip = "#VAL";
            series.Legend = "traffic";
            series.MarkerSize = 9;
            series.Name = "Received";
            series.ShadowColor = Color.DimGray;
            series.YValueType = ChartValueType.Int32;
            Series series2 = new Series();
            series2.BorderWidth = 2;
            series2.ChartArea = "traffic";
            series2.ChartType = SeriesChartType.FastLine;
            series2.Color = Color.FromArgb(51, 102, 204);
            series2.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series2.Legend = "traffic";
            series2.MarkerSize = 9;
            series2.Name = "Sent";
            series2.YValueType = ChartValueType.Int32;
            this.traffic.Series.Add(series);
            this.traffic.Series.Add(series2);
            this.traffic.Size = new Size(850, 358);
            this.traffic.TabIndex = 0;
            this.traffic.Text = "Traffic";
            Title title = new Title();
            title.Alignment = ContentAlignment.BottomLeft;
            title.DockedToChartArea = "traffic";
            title.Docking = Docking.Bottom;
            title.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title.IsDockedInsideChartArea = false;
            title.Name = "helpFilter";
            title.Text = "Click on the chart to view the emails behind each data point.";
            Title title2 = new Title();
            title2.Alignment = ContentAlignment.BottomLeft;
            title2.DockedToChartArea = "traffic";
            title2.Docking = Docking.Bottom;
            title2.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title2.IsDockedInsideChartArea = false;
            title2.Name = "help-zoom";
            title2.Text = "To zoom in click and drag on the chart area. To zoom out click on the button on the lower left corner of the chart area.";
            this.traffic.Titles.Add(title);
            this.traffic.Titles.Add(title2);
            this.traffic.GetToolTipText += new EventHandler<ToolTipEventArgs>(this.traffic_GetToolTipText);
            this.traffic.FormatNumber += new EventHandler<FormatNumberEventArgs>(this.traffic_FormatNumber);
            this.traffic.MouseClick += new MouseEventHandler(this.traffic_MouseClick);
            this.traffic.MouseMove += new MouseEventHandler(this.traffic_MouseMove);
            this.tabDailyTraffic.Controls.Add(this.dailyTraffic);
            this.tabDailyTraffic.Location = new Point(4, 22);
            this.tabDailyTraffic.Margin = new Padding(2);
            this.tabDailyTraffic.Name = "tabDailyTraffic";
            this.tabDailyTraffic.Size = new Size(850, 412);
            this.tabDailyTraffic.TabIndex = 0;
            this.tabDailyTraffic.Text = "Day Hours Traffic";
            this.tabDailyTraffic.UseVisualStyleBackColor = true;
            ChartArea chartArea2 = new ChartArea();
            chartArea2.AxisX.IsLabelAutoFit = false;
            chartArea2.AxisX.LabelStyle.Angle = -45;
            chartArea2.AxisX.LabelStyle.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea2.AxisX.MajorGrid.Enabled = false;
            chartArea2.AxisX.MinorTickMark.Enabled = true;
            chartArea2.AxisX.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea2.AxisX2.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea2.AxisY.MajorGrid.LineColor = Color.LightGray;
            chartArea2.AxisY.Title = "Number of messages";
            chartArea2.AxisY.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea2.AxisY2.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea2.CursorX.IsUserEnabled = true;
            chartArea2.CursorX.LineColor = Color.DarkGray;
            chartArea2.Name = "dailyTraffic";
            this.dailyTraffic.ChartAreas.Add(chartArea2);
            this.dailyTraffic.Dock = DockStyle.Fill;
            Legend legend2 = new Legend();
            legend2.Alignment = StringAlignment.Far;
            legend2.DockedToChartArea = "dailyTraffic";
            legend2.Docking = Docking.Top;
            legend2.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            legend2.IsDockedInsideChartArea = false;
            legend2.IsTextAutoFit = false;
            legend2.Name = "dailyTraffic";
            this.dailyTraffic.Legends.Add(legend2);
            this.dailyTraffic.Location = new Point(0, 0);
            this.dailyTraffic.Margin = new Padding(0);
            this.dailyTraffic.Name = "dailyTraffic";
            Series series3 = new Series();
            series3.BorderWidth = 3;
            series3.ChartArea = "dailyTraffic";
            series3.ChartType = SeriesChartType.Line;
            series3.Color = Color.FromArgb(220, 57, 18);
            series3.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series3.Legend = "dailyTraffic";
            series3.MarkerSize = 9;
            series3.MarkerStyle = MarkerStyle.Square;
            series3.Name = "Received";
            series3.ShadowColor = Color.DimGray;
            series3.ToolTip = "#VAL";
            Series series4 = new Series();
            series4.BorderWidth = 3;
            series4.ChartArea = "dailyTraffic";
            series4.ChartType = SeriesChartType.Line;
            series4.Color = Color.FromArgb(51, 102, 204);
            series4.Legend = "dailyTraffic";
            series4.MarkerSize = 9;
            series4.MarkerStyle = MarkerStyle.Circle;
            series4.Name = "Sent";
            series4.ToolTip = "#VAL";
            this.dailyTraffic.Series.Add(series3);
            this.dailyTraffic.Series.Add(series4);
            this.dailyTraffic.Size = new Size(850, 412);
            this.dailyTraffic.TabIndex = 0;
            this.dailyTraffic.Text = "Day Hours Traffic";
            Title title3 = new Title();
            title3.Alignment = ContentAlignment.BottomLeft;
            title3.DockedToChartArea = "dailyTraffic";
            title3.Docking = Docking.Bottom;
            title3.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title3.IsDockedInsideChartArea = false;
            title3.Name = "helpFilter";
            title3.Text = "Click on the chart to view the emails behind each data point.";
            Title title4 = new Title();
            title4.Alignment = ContentAlignment.BottomLeft;
            title4.DockedToChartArea = "dailyTraffic";
            title4.Docking = Docking.Bottom;
            title4.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title4.IsDockedInsideChartArea = false;
            title4.Name = "dailyAverages";
            title4.Text = "averages";
            this.dailyTraffic.Titles.Add(title3);
            this.dailyTraffic.Titles.Add(title4);
            this.dailyTraffic.MouseClick += new MouseEventHandler(this.dailyTraffic_MouseClick);
            this.dailyTraffic.MouseMove += new MouseEventHandler(this.dailyTraffic_MouseMove);
            this.tabWeeklyTraffic.Controls.Add(this.weeklyTraffic);
            this.tabWeeklyTraffic.Location = new Point(4, 22);
            this.tabWeeklyTraffic.Margin = new Padding(2);
            this.tabWeeklyTraffic.Name = "tabWeeklyTraffic";
            this.tabWeeklyTraffic.Size = new Size(850, 412);
            this.tabWeeklyTraffic.TabIndex = 1;
            this.tabWeeklyTraffic.Text = "Week Days Traffic";
            this.tabWeeklyTraffic.UseVisualStyleBackColor = true;
            ChartArea chartArea3 = new ChartArea();
            CustomLabel customLabel = new CustomLabel();
            customLabel.FromPosition = 0.5;
            customLabel.Text = "Sun";
            customLabel.ToPosition = 1.4;
            CustomLabel customLabel2 = new CustomLabel();
            customLabel2.FromPosition = 1.5;
            customLabel2.Text = "Mon";
            customLabel2.ToPosition = 2.4;
            CustomLabel customLabel3 = new CustomLabel();
            customLabel3.FromPosition = 2.5;
            customLabel3.Text = "Tue";
            customLabel3.ToPosition = 3.4;
            CustomLabel customLabel4 = new CustomLabel();
            customLabel4.FromPosition = 3.5;
            customLabel4.Text = "Wed";
            customLabel4.ToPosition = 4.4;
            CustomLabel customLabel5 = new CustomLabel();
            customLabel5.FromPosition = 4.5;
            customLabel5.Text = "Thu";
            customLabel5.ToPosition = 5.5;
            CustomLabel customLabel6 = new CustomLabel();
            customLabel6.FromPosition = 5.5;
            customLabel6.Text = "Fri";
            customLabel6.ToPosition = 6.4;
            CustomLabel customLabel7 = new CustomLabel();
            customLabel7.FromPosition = 6.5;
            customLabel7.Text = "Sat";
            customLabel7.ToPosition = 7.4;
            chartArea3.AxisX.CustomLabels.Add(customLabel);
            chartArea3.AxisX.CustomLabels.Add(customLabel2);
            chartArea3.AxisX.CustomLabels.Add(customLabel3);
            chartArea3.AxisX.CustomLabels.Add(customLabel4);
            chartArea3.AxisX.CustomLabels.Add(customLabel5);
            chartArea3.AxisX.CustomLabels.Add(customLabel6);
            chartArea3.AxisX.CustomLabels.Add(customLabel7);
            chartArea3.AxisX.MajorGrid.Enabled = false;
            chartArea3.AxisY.MajorGrid.LineColor = Color.LightGray;
            chartArea3.AxisY.Title = "Number of messages";
            chartArea3.AxisY.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea3.CursorX.IsUserEnabled = true;
            chartArea3.CursorX.LineColor = Color.DarkGray;
            chartArea3.Name = "weeklyTraffic";
            this.weeklyTraffic.ChartAreas.Add(chartArea3);
            this.weeklyTraffic.Dock = DockStyle.Fill;
            Legend legend3 = new Legend();
            legend3.Alignment = StringAlignment.Far;
            legend3.BackColor = Color.Transparent;
            legend3.DockedToChartArea = "weeklyTraffic";
            legend3.Docking = Docking.Top;
            legend3.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            legend3.IsDockedInsideChartArea = false;
            legend3.IsTextAutoFit = false;
            legend3.Name = "weeklyLegend";
            this.weeklyTraffic.Legends.Add(legend3);
            this.weeklyTraffic.Location = new Point(0, 0);
            this.weeklyTraffic.Margin = new Padding(3, 4, 3, 4);
            this.weeklyTraffic.Name = "weeklyTraffic";
            Series series5 = new Series();
            series5.ChartArea = "weeklyTraffic";
            series5.Color = Color.FromArgb(220, 57, 18);
            series5.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series5.Legend = "weeklyLegend";
            series5.Name = "Received";
            series5.ToolTip = "#VAL";
            Series series6 = new Series();
            series6.ChartArea = "weeklyTraffic";
            series6.Color = Color.FromArgb(51, 102, 204);
            series6.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series6.Legend = "weeklyLegend";
            series6.Name = "Sent";
            series6.ToolTip = "#VAL";
            this.weeklyTraffic.Series.Add(series5);
            this.weeklyTraffic.Series.Add(series6);
            this.weeklyTraffic.Size = new Size(850, 412);
            this.weeklyTraffic.TabIndex = 1;
            this.weeklyTraffic.Text = "Week Days Traffic";
            Title title5 = new Title();
            title5.Alignment = ContentAlignment.BottomLeft;
            title5.DockedToChartArea = "weeklyTraffic";
            title5.Docking = Docking.Bottom;
            title5.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title5.IsDockedInsideChartArea = false;
            title5.Name = "helpFilter";
            title5.Text = "Click on the chart to view the emails behind each data point.";
            Title title6 = new Title();
            title6.Alignment = ContentAlignment.BottomLeft;
            title6.DockedToChartArea = "weeklyTraffic";
            title6.Docking = Docking.Bottom;
            title6.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title6.IsDockedInsideChartArea = false;
            title6.Name = "averages";
            title6.Text = "averages";
            this.weeklyTraffic.Titles.Add(title5);
            this.weeklyTraffic.Titles.Add(title6);
            this.weeklyTraffic.MouseClick += new MouseEventHandler(this.weeklyTraffic_MouseClick);
            this.weeklyTraffic.MouseMove += new MouseEventHandler(this.weeklyTraffic_MouseMove);
            this.tabTopPeople.Controls.Add(this.topRecipients);
            this.tabTopPeople.Location = new Point(4, 22);
            this.tabTopPeople.Margin = new Padding(2);
            this.tabTopPeople.Name = "tabTopPeople";
            this.tabTopPeople.Size = new Size(850, 412);
            this.tabTopPeople.TabIndex = 2;
            this.tabTopPeople.Text = "Top Email Addresses";
            this.tabTopPeople.UseVisualStyleBackColor = true;
            this.topRecipients.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.topRecipients.Columns.AddRange(new ColumnHeader[]
            {
                columnHeader1,
                columnHeader2
            });
            this.topRecipients.FullRowSelect = true;
            ListViewGroup listViewGroup = new ListViewGroup("Received", HorizontalAlignment.Left);
            listViewGroup.Header = "Received";
            listViewGroup.Name = "groupReceived";
            ListViewGroup listViewGroup2 = new ListViewGroup("Sent", HorizontalAlignment.Left);
            listViewGroup2.Header = "Sent";
            listViewGroup2.Name = "groupSent";
            this.topRecipients.Groups.AddRange(new ListViewGroup[]
            {
                listViewGroup,
                listViewGroup2
            });
            this.topRecipients.HideSelection = false;
            this.topRecipients.Location = new Point(10, 12);
            this.topRecipients.Margin = new Padding(10, 12, 10, 12);
            this.topRecipients.MultiSelect = false;
            this.topRecipients.Name = "topRecipients";
            this.topRecipients.Size = new Size(834, 387);
            this.topRecipients.TabIndex = 0;
            this.topRecipients.UseCompatibleStateImageBehavior = false;
            this.topRecipients.View = View.Details;
            this.topRecipients.SelectedIndexChanged += new EventHandler(this.topRecipients_SelectedIndexChanged);
            columnHeader1.Text = "Address";
            columnHeader1.Width = 450;
            columnHeader2.Text = "Emails";
            columnHeader2.TextAlign = HorizontalAlignment.Right;
            columnHeader2.Width = 100;
            this.tabTopCategories.Controls.Add(this.topCategories);
            this.tabTopCategories.Location = new Point(4, 24);
            this.tabTopCategories.Margin = new Padding(2);
            this.tabTopCategories.Name = "tabTopCategories";
            this.tabTopCategories.Size = new Size(850, 410);
            this.tabTopCategories.TabIndex = 7;
            this.tabTopCategories.Text = "Top Categories";
            this.tabTopCategories.UseVisualStyleBackColor = true;
            this.topCategories.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.topCategories.Columns.AddRange(new ColumnHeader[]
            {
                columnHeader3,
                columnHeader4
            });
            this.topCategories.FullRowSelect = true;
            this.topCategories.HideSelection = false;
            this.topCategories.Location = new Point(10, 12);
            this.topCategories.Margin = new Padding(2);
            this.topCategories.Name = "topCategories";
            this.topCategories.Size = new Size(834, 385);
            this.topCategories.TabIndex = 0;
            this.topCategories.UseCompatibleStateImageBehavior = false;
            this.topCategories.View = View.Details;
            columnHeader3.Text = "Category";
            columnHeader3.Width = 450;
            columnHeader4.Text = "Emails";
            columnHeader4.TextAlign = HorizontalAlignment.Right;
            columnHeader4.Width = 100;
            this.tabConvesationStats.Controls.Add(this.conversationStats);
            this.tabConvesationStats.Location = new Point(4, 22);
            this.tabConvesationStats.Margin = new Padding(2);
            this.tabConvesationStats.Name = "tabConvesationStats";
            this.tabConvesationStats.Size = new Size(850, 412);
            this.tabConvesationStats.TabIndex = 3;
            this.tabConvesationStats.Text = "Conversation Stats";
            this.tabConvesationStats.UseVisualStyleBackColor = true;
            ChartArea chartArea4 = new ChartArea();
            chartArea4.AxisX.LabelStyle.Interval = 0.0;
            chartArea4.AxisX.LabelStyle.IntervalOffset = 0.0;
            chartArea4.AxisX.LabelStyle.IntervalOffsetType = DateTimeIntervalType.Number;
            chartArea4.AxisX.LabelStyle.IntervalType = DateTimeIntervalType.Number;
            chartArea4.AxisX.MajorGrid.Enabled = false;
            chartArea4.AxisX.Title = "Conversation length";
            chartArea4.AxisX.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea4.AxisX2.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea4.AxisY.MajorGrid.LineColor = Color.LightGray;
            chartArea4.AxisY.Title = "Number of conversations";
            chartArea4.AxisY.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea4.AxisY2.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea4.CursorX.IsUserEnabled = true;
            chartArea4.CursorX.LineColor = Color.DarkGray;
            chartArea4.Name = "conversationStats";
            this.conversationStats.ChartAreas.Add(chartArea4);
            this.conversationStats.Dock = DockStyle.Fill;
            this.conversationStats.Location = new Point(0, 0);
            this.conversationStats.Margin = new Padding(3, 4, 3, 4);
            this.conversationStats.Name = "conversationStats";
            Series series7 = new Series();
            series7.ChartArea = "conversationStats";
            series7.Color = Color.FromArgb(220, 57, 18);
            series7.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series7.LegendText = "Conversations";
            series7.Name = "Conversation Length";
            series7.ToolTip = "#VAL conversation(s) with length #VALX";
            this.conversationStats.Series.Add(series7);
            this.conversationStats.Size = new Size(850, 412);
            this.conversationStats.TabIndex = 0;
            this.conversationStats.Text = "Conversation Stats";
            Title title7 = new Title();
            title7.Alignment = ContentAlignment.BottomLeft;
            title7.DockedToChartArea = "conversationStats";
            title7.Docking = Docking.Bottom;
            title7.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title7.IsDockedInsideChartArea = false;
            title7.Name = "helpFilter";
            title7.Text = "Click on the chart to view the emails behind each data point.";
            Title title8 = new Title();
            title8.Alignment = ContentAlignment.BottomLeft;
            title8.DockedToChartArea = "conversationStats";
            title8.Docking = Docking.Bottom;
            title8.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title8.IsDockedInsideChartArea = false;
            title8.Name = "average";
            title8.Text = "average";
            this.conversationStats.Titles.Add(title7);
            this.conversationStats.Titles.Add(title8);
            this.conversationStats.MouseClick += new MouseEventHandler(this.conversationStats_MouseClick);
            this.conversationStats.MouseMove += new MouseEventHandler(this.conversationStats_MouseMove);
            this.tabReplyStats.Controls.Add(this.cbExcelProcessedReplyStats);
            this.tabReplyStats.Controls.Add(label8);
            this.tabReplyStats.Controls.Add(this.cbReplyStatsTotalsType);
            this.tabReplyStats.Controls.Add(btnUpdateReplyStats);
            this.tabReplyStats.Controls.Add(this.txtReplyStatsIncrement);
            this.tabReplyStats.Controls.Add(label3);
            this.tabReplyStats.Controls.Add(this.cbReplyStatsTimeUnit);
            this.tabReplyStats.Controls.Add(label2);
            this.tabReplyStats.Controls.Add(this.replyStats);
            this.tabReplyStats.Location = new Point(4, 22);
            this.tabReplyStats.Margin = new Padding(2);
            this.tabReplyStats.Name = "tabReplyStats";
            this.tabReplyStats.Size = new Size(850, 412);
            this.tabReplyStats.TabIndex = 4;
            this.tabReplyStats.Text = "Reply Stats";
            this.tabReplyStats.UseVisualStyleBackColor = true;
            this.cbExcelProcessedReplyStats.AutoSize = true;
            this.cbExcelProcessedReplyStats.Checked = true;
            this.cbExcelProcessedReplyStats.CheckState = CheckState.Checked;
            this.cbExcelProcessedReplyStats.Location = new Point(12, 46);
            this.cbExcelProcessedReplyStats.Margin = new Padding(2);
            this.cbExcelProcessedReplyStats.Name = "cbExcelProcessedReplyStats";
            this.cbExcelProcessedReplyStats.Size = new Size(256, 19);
            this.cbExcelProcessedReplyStats.TabIndex = 8;
            this.cbExcelProcessedReplyStats.Text = "Export to Excel processed data for this chart";
            this.cbExcelProcessedReplyStats.UseVisualStyleBackColor = true;
            this.cbReplyStatsTotalsType.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbReplyStatsTotalsType.FormattingEnabled = true;
            this.cbReplyStatsTotalsType.Location = new Point(365, 18);
            this.cbReplyStatsTotalsType.Margin = new Padding(2);
            this.cbReplyStatsTotalsType.Name = "cbReplyStatsTotalsType";
            this.cbReplyStatsTotalsType.Size = new Size(178, 23);
            this.cbReplyStatsTotalsType.TabIndex = 5;
            label8.AutoSize = true;
            label8.Location = new Point(290, 21);
            label8.Margin = new Padding(2, 0, 2, 0);
            label8.Name = "label5";
            label8.Size = new Size(71, 15);
            label8.TabIndex = 7;
            label8.Text = "Percentages";
            btnUpdateReplyStats.AutoSize = true;
            btnUpdateReplyStats.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            btnUpdateReplyStats.Location = new Point(546, 17);
            btnUpdateReplyStats.Margin = new Padding(2);
            btnUpdateReplyStats.MinimumSize = new Size(45, 0);
            btnUpdateReplyStats.Name = "btnUpdateReplyStats";
            btnUpdateReplyStats.Size = new Size(48, 25);
            btnUpdateReplyStats.TabIndex = 6;
            btnUpdateReplyStats.Text = "Apply";
            btnUpdateReplyStats.UseVisualStyleBackColor = true;
            btnUpdateReplyStats.Click += new EventHandler(this.btnUpdateReplyStats_Click);
            this.txtReplyStatsIncrement.Location = new Point(231, 18);
            this.txtReplyStatsIncrement.Margin = new Padding(2);
            this.txtReplyStatsIncrement.Name = "txtReplyStatsIncrement";
            this.txtReplyStatsIncrement.Size = new Size(52, 23);
            this.txtReplyStatsIncrement.TabIndex = 4;
            label3.AutoSize = true;
            label3.Location = new Point(166, 21);
            label3.Margin = new Padding(2, 0, 2, 0);
            label3.Name = "label3";
            label3.Size = new Size(61, 15);
            label3.TabIndex = 3;
            label3.Text = "Increment";
            label2.Location = new Point(9, 21);
            label2.Margin = new Padding(2, 0, 2, 0);
            label2.Name = "label2";
            label2.Size = new Size(57, 16);
            label2.TabIndex = 1;
            label2.Text = "Time unit";
            this.cbReplyStatsTimeUnit.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbReplyStatsTimeUnit.FormattingEnabled = true;
            this.cbReplyStatsTimeUnit.Location = new Point(70, 18);
            this.cbReplyStatsTimeUnit.Margin = new Padding(2);
            this.cbReplyStatsTimeUnit.Name = "cbReplyStatsTimeUnit";
            this.cbReplyStatsTimeUnit.Size = new Size(92, 23);
            this.cbReplyStatsTimeUnit.TabIndex = 2;
            this.replyStats.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            ChartArea chartArea5 = new ChartArea();
            CustomLabel customLabel8 = new CustomLabel();
            customLabel8.FromPosition = 0.5;
            customLabel8.Text = "5 min";
            customLabel8.ToPosition = 1.4;
            CustomLabel customLabel9 = new CustomLabel();
            customLabel9.FromPosition = 1.5;
            customLabel9.Text = "15 min";
            customLabel9.ToPosition = 2.4;
            CustomLabel customLabel10 = new CustomLabel();
            customLabel10.FromPosition = 2.5;
            customLabel10.Text = "30 min";
            customLabel10.ToPosition = 3.4;
            CustomLabel customLabel11 = new CustomLabel();
            customLabel11.FromPosition = 3.5;
            customLabel11.Text = "1 hour";
            customLabel11.ToPosition = 4.4;
            CustomLabel customLabel12 = new CustomLabel();
            customLabel12.FromPosition = 4.5;
            customLabel12.Text = "2 hours";
            customLabel12.ToPosition = 5.4;
            CustomLabel customLabel13 = new CustomLabel();
            customLabel13.FromPosition = 5.5;
            customLabel13.Text = "4 hours";
            customLabel13.ToPosition = 6.4;
            CustomLabel customLabel14 = new CustomLabel();
            customLabel14.FromPosition = 6.5;
            customLabel14.Text = "1 day";
            customLabel14.ToPosition = 7.4;
            CustomLabel customLabel15 = new CustomLabel();
            customLabel15.FromPosition = 7.5;
            customLabel15.Text = "more";
            customLabel15.ToPosition = 8.4;
            chartArea5.AxisX.CustomLabels.Add(customLabel8);
            chartArea5.AxisX.CustomLabels.Add(customLabel9);
            chartArea5.AxisX.CustomLabels.Add(customLabel10);
            chartArea5.AxisX.CustomLabels.Add(customLabel11);
            chartArea5.AxisX.CustomLabels.Add(customLabel12);
            chartArea5.AxisX.CustomLabels.Add(customLabel13);
            chartArea5.AxisX.CustomLabels.Add(customLabel14);
            chartArea5.AxisX.CustomLabels.Add(customLabel15);
            chartArea5.AxisX.LabelAutoFitStyle = (LabelAutoFitStyles.IncreaseFont | LabelAutoFitStyles.DecreaseFont | LabelAutoFitStyles.LabelsAngleStep30 | LabelAutoFitStyles.LabelsAngleStep45 | LabelAutoFitStyles.WordWrap);
            chartArea5.AxisX.LabelStyle.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea5.AxisX.MajorGrid.Enabled = false;
            chartArea5.AxisX.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea5.AxisY.MajorGrid.LineColor = Color.LightGray;
            chartArea5.AxisY.Title = "% of conversations";
            chartArea5.AxisY.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea5.CursorX.IsUserEnabled = true;
            chartArea5.CursorX.LineColor = Color.DarkGray;
            chartArea5.Name = "replyStats";
            this.replyStats.ChartAreas.Add(chartArea5);
            Legend legend4 = new Legend();
            legend4.Alignment = StringAlignment.Far;
            legend4.DockedToChartArea = "replyStats";
            legend4.Docking = Docking.Top;
            legend4.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            legend4.IsDockedInsideChartArea = false;
            legend4.IsTextAutoFit = false;
            legend4.Name = "replyStats";
            this.replyStats.Legends.Add(legend4);
            this.replyStats.Location = new Point(0, 70);
            this.replyStats.Margin = new Padding(2);
            this.replyStats.Name = "replyStats";
            Series series8 = new Series();
            series8.ChartArea = "replyStats";
            series8.Color = Color.FromArgb(220, 57, 18);
            series8.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series8.Legend = "replyStats";
            series8.LegendText = "When people respond to you";
            series8.Name = "Received";
            series8.ToolTip = "#VAL{N2}%";
            Series series9 = new Series();
            series9.ChartArea = "replyStats";
            series9.Color = Color.FromArgb(51, 102, 204);
            series9.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series9.Legend = "replyStats";
            series9.LegendText = "When you respond";
            series9.Name = "Sent";
            series9.ToolTip = "#VAL{N2}%";
            this.replyStats.Series.Add(series8);
            this.replyStats.Series.Add(series9);
            this.replyStats.Size = new Size(854, 340);
            this.replyStats.TabIndex = 0;
            this.replyStats.Text = "Reply Stats";
            Title title9 = new Title();
            title9.Alignment = ContentAlignment.BottomLeft;
            title9.DockedToChartArea = "replyStats";
            title9.Docking = Docking.Bottom;
            title9.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title9.IsDockedInsideChartArea = false;
            title9.Name = "helpFilter";
            title9.Text = "Click on the chart to view the emails behind each data point.";
            this.replyStats.Titles.Add(title9);
            this.replyStats.MouseClick += new MouseEventHandler(this.replyStats_MouseClick);
            this.replyStats.MouseMove += new MouseEventHandler(this.replyStats_MouseMove);
            this.tabWordStats.Controls.Add(this.wordStats);
            this.tabWordStats.Location = new Point(4, 22);
            this.tabWordStats.Margin = new Padding(2);
            this.tabWordStats.Name = "tabWordStats";
            this.tabWordStats.Size = new Size(850, 412);
            this.tabWordStats.TabIndex = 5;
            this.tabWordStats.Text = "Word Stats";
            this.tabWordStats.UseVisualStyleBackColor = true;
            ChartArea chartArea6 = new ChartArea();
            CustomLabel customLabel16 = new CustomLabel();
            customLabel16.FromPosition = 0.5;
            customLabel16.Text = "up to 10 words";
            customLabel16.ToPosition = 1.4;
            CustomLabel customLabel17 = new CustomLabel();
            customLabel17.FromPosition = 1.5;
            customLabel17.Text = "11 - 30 words";
            customLabel17.ToPosition = 2.4;
            CustomLabel customLabel18 = new CustomLabel();
            customLabel18.FromPosition = 2.5;
            customLabel18.Text = "31 - 50 words";
            customLabel18.ToPosition = 3.4;
            CustomLabel customLabel19 = new CustomLabel();
            customLabel19.FromPosition = 3.5;
            customLabel19.Text = "51 - 75 words";
            customLabel19.ToPosition = 4.4;
            CustomLabel customLabel20 = new CustomLabel();
            customLabel20.FromPosition = 4.5;
            customLabel20.Text = "76 - 100 words";
            customLabel20.ToPosition = 5.4;
            CustomLabel customLabel21 = new CustomLabel();
            customLabel21.FromPosition = 5.5;
            customLabel21.Text = "101 - 200 words";
            customLabel21.ToPosition = 6.4;
            CustomLabel customLabel22 = new CustomLabel();
            customLabel22.FromPosition = 6.5;
            customLabel22.Text = "201 - 400 words";
            customLabel22.ToPosition = 7.4;
            CustomLabel customLabel23 = new CustomLabel();
            customLabel23.FromPosition = 7.5;
            customLabel23.Text = "more than 400 words";
            customLabel23.ToPosition = 8.4;
            chartArea6.AxisX.CustomLabels.Add(customLabel16);
            chartArea6.AxisX.CustomLabels.Add(customLabel17);
            chartArea6.AxisX.CustomLabels.Add(customLabel18);
            chartArea6.AxisX.CustomLabels.Add(customLabel19);
            chartArea6.AxisX.CustomLabels.Add(customLabel20);
            chartArea6.AxisX.CustomLabels.Add(customLabel21);
            chartArea6.AxisX.CustomLabels.Add(customLabel22);
            chartArea6.AxisX.CustomLabels.Add(customLabel23);
            chartArea6.AxisX.LabelAutoFitStyle = (LabelAutoFitStyles.IncreaseFont | LabelAutoFitStyles.DecreaseFont | LabelAutoFitStyles.LabelsAngleStep30 | LabelAutoFitStyles.WordWrap);
            chartArea6.AxisX.MajorGrid.Enabled = false;
            chartArea6.AxisX.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea6.AxisY.MajorGrid.LineColor = Color.LightGray;
            chartArea6.AxisY.Title = "% of messages";
            chartArea6.AxisY.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea6.CursorX.IsUserEnabled = true;
            chartArea6.CursorX.LineColor = Color.DarkGray;
            chartArea6.Name = "wordStats";
            this.wordStats.ChartAreas.Add(chartArea6);
            this.wordStats.Dock = DockStyle.Fill;
            Legend legend5 = new Legend();
            legend5.Alignment = StringAlignment.Far;
            legend5.DockedToChartArea = "wordStats";
            legend5.Docking = Docking.Top;
            legend5.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            legend5.IsDockedInsideChartArea = false;
            legend5.IsTextAutoFit = false;
            legend5.Name = "wordStats";
            legend5.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.wordStats.Legends.Add(legend5);
            this.wordStats.Location = new Point(0, 0);
            this.wordStats.Margin = new Padding(3, 4, 3, 4);
            this.wordStats.Name = "wordStats";
            Series series10 = new Series();
            series10.ChartArea = "wordStats";
            series10.Color = Color.FromArgb(220, 57, 18);
            series10.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series10.Legend = "wordStats";
            series10.LegendText = "In emails received";
            series10.Name = "Received";
            series10.ToolTip = "#VAL{N2}%";
            Series series11 = new Series();
            series11.ChartArea = "wordStats";
            series11.Color = Color.FromArgb(51, 102, 204);
            series11.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            series11.Legend = "wordStats";
            series11.LegendText = "In emails sent";
            series11.Name = "Sent";
            series11.ToolTip = "#VAL{N2}%";
            this.wordStats.Series.Add(series10);
            this.wordStats.Series.Add(series11);
            this.wordStats.Size = new Size(850, 412);
            this.wordStats.TabIndex = 0;
            this.wordStats.Text = "Word Stats";
            Title title10 = new Title();
            title10.Alignment = ContentAlignment.BottomLeft;
            title10.DockedToChartArea = "wordStats";
            title10.Docking = Docking.Bottom;
            title10.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title10.IsDockedInsideChartArea = false;
            title10.Name = "helpFilter";
            title10.Text = "Click on the chart to view the emails behind each data point.";
            this.wordStats.Titles.Add(title10);
            this.wordStats.MouseClick += new MouseEventHandler(this.wordStats_MouseClick);
            this.wordStats.MouseMove += new MouseEventHandler(this.wordStats_MouseMove);
            this.tabEmailsAge.Controls.Add(this.emailsAge);
            this.tabEmailsAge.Controls.Add(btnUpdateEmailsAge);
            this.tabEmailsAge.Controls.Add(this.txtEmailsAgeIncrement);
            this.tabEmailsAge.Controls.Add(label1);
            this.tabEmailsAge.Controls.Add(this.cbEmailsAgeTimeUnit);
            this.tabEmailsAge.Controls.Add(label6);
            this.tabEmailsAge.Location = new Point(4, 22);
            this.tabEmailsAge.Margin = new Padding(2);
            this.tabEmailsAge.Name = "tabEmailsAge";
            this.tabEmailsAge.Size = new Size(850, 412);
            this.tabEmailsAge.TabIndex = 8;
            this.tabEmailsAge.Text = "Emails Age";
            this.tabEmailsAge.UseVisualStyleBackColor = true;
            this.emailsAge.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            ChartArea chartArea7 = new ChartArea();
            chartArea7.AxisX.LabelAutoFitStyle = (LabelAutoFitStyles.IncreaseFont | LabelAutoFitStyles.DecreaseFont | LabelAutoFitStyles.LabelsAngleStep30 | LabelAutoFitStyles.LabelsAngleStep45 | LabelAutoFitStyles.WordWrap);
            chartArea7.AxisX.MajorGrid.Enabled = false;
            chartArea7.AxisX.Title = "Age";
            chartArea7.AxisX.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea7.AxisY.MajorGrid.LineColor = Color.LightGray;
            chartArea7.AxisY.Title = "% emails";
            chartArea7.AxisY.TitleFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            chartArea7.CursorX.IsUserEnabled = true;
            chartArea7.CursorX.LineColor = Color.DarkGray;
            chartArea7.Name = "emailsAge";
            this.emailsAge.ChartAreas.Add(chartArea7);
            this.emailsAge.Location = new Point(2, 46);
            this.emailsAge.Margin = new Padding(2);
            this.emailsAge.Name = "emailsAge";
            Series series12 = new Series();
            series12.ChartArea = "emailsAge";
            series12.Name = "emailsAge";
            series12.ToolTip = "#VAL{N2}%";
            this.emailsAge.Series.Add(series12);
            this.emailsAge.Size = new Size(849, 364);
            this.emailsAge.TabIndex = 10;
            this.emailsAge.Text = "Emails Age";
            Title title11 = new Title();
            title11.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title11.Name = "refDate";
            title11.Text = "Emails age at 9/8/2021 12:23:24";
            Title title12 = new Title();
            title12.Alignment = ContentAlignment.BottomLeft;
            title12.DockedToChartArea = "emailsAge";
            title12.Docking = Docking.Bottom;
            title12.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            title12.IsDockedInsideChartArea = false;
            title12.Name = "helpFilter";
            title12.Text = "Click on the chart to view the emails behind each data point.";
            this.emailsAge.Titles.Add(title11);
            this.emailsAge.Titles.Add(title12);
            this.emailsAge.MouseClick += new MouseEventHandler(this.emailsAge_MouseClick);
            this.emailsAge.MouseMove += new MouseEventHandler(this.emailsAge_MouseMove);
            this.period.AutoSize = true;
            this.period.Font = new Font("Tahoma", 12f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.period.Location = new Point(0, 0);
            this.period.Margin = new Padding(2, 0, 2, 0);
            this.period.Name = "period";
            this.period.Size = new Size(73, 19);
            this.period.TabIndex = 22;
            this.period.Text = "from - to";
            label4.Location = new Point(11, 22);
            label4.Margin = new Padding(2, 0, 2, 0);
            label4.Name = "label4";
            label4.Size = new Size(57, 16);
            label4.TabIndex = 1;
            label4.Text = "Time unit";
            label6.Location = new Point(9, 21);
            label6.Margin = new Padding(2, 0, 2, 0);
            label6.Name = "label6";
            label6.Size = new Size(57, 16);
            label6.TabIndex = 5;
            label6.Text = "Time unit";
            btnUpdateEmailsAge.AutoSize = true;
            btnUpdateEmailsAge.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            btnUpdateEmailsAge.Location = new Point(287, 17);
            btnUpdateEmailsAge.Margin = new Padding(2);
            btnUpdateEmailsAge.MinimumSize = new Size(45, 0);
            btnUpdateEmailsAge.Name = "btnUpdateEmailsAge";
            btnUpdateEmailsAge.Size = new Size(48, 25);
            btnUpdateEmailsAge.TabIndex = 9;
            btnUpdateEmailsAge.Text = "Apply";
            btnUpdateEmailsAge.UseVisualStyleBackColor = true;
            btnUpdateEmailsAge.Click += new EventHandler(this.btnUpdateEmailsAge_Click);
            this.txtEmailsAgeIncrement.Location = new Point(231, 18);
            this.txtEmailsAgeIncrement.Margin = new Padding(2);
            this.txtEmailsAgeIncrement.Name = "txtEmailsAgeIncrement";
            this.txtEmailsAgeIncrement.Size = new Size(52, 23);
            this.txtEmailsAgeIncrement.TabIndex = 8;
            label1.AutoSize = true;
            label1.Location = new Point(166, 21);
            label1.Margin = new Padding(2, 0, 2, 0);
            label1.Name = "label1";
            label1.Size = new Size(61, 15);
            label1.TabIndex = 7;
            label1.Text = "Increment";
            this.cbEmailsAgeTimeUnit.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbEmailsAgeTimeUnit.FormattingEnabled = true;
            this.cbEmailsAgeTimeUnit.Location = new Point(70, 18);
            this.cbEmailsAgeTimeUnit.Margin = new Padding(2);
            this.cbEmailsAgeTimeUnit.Name = "cbEmailsAgeTimeUnit";
            this.cbEmailsAgeTimeUnit.Size = new Size(92, 23);
            this.cbEmailsAgeTimeUnit.TabIndex = 6;
            this.cbEmailsAgeTimeUnit.SelectedIndexChanged += new EventHandler(this.cbEmailsAgeTimeUnit_SelectedIndexChanged);
            base.AutoScaleMode = AutoScaleMode.Inherit;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            base.Controls.Add(this.lblFilters);
            base.Controls.Add(this.lblBusiestDay);
            base.Controls.Add(this.lblBusiestHour);
            base.Controls.Add(label7);
            base.Controls.Add(label11);
            base.Controls.Add(this.lblTotalEmailsReceived);
            base.Controls.Add(this.lblTotalEmailsSent);
            base.Controls.Add(this.tabs);
            base.Controls.Add(this.period);
            base.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            base.Margin = new Padding(2);
            base.Name = "MetricsReportViewer";
            base.Size = new Size(858, 531);
            this.tabs.ResumeLayout(false);
            this.tabTraffic.ResumeLayout(false);
            this.tabTraffic.PerformLayout();
            this.traffic.EndInit();
            this.tabDailyTraffic.ResumeLayout(false);
            this.dailyTraffic.EndInit();
            this.tabWeeklyTraffic.ResumeLayout(false);
            this.weeklyTraffic.EndInit();
            this.tabTopPeople.ResumeLayout(false);
            this.tabTopCategories.ResumeLayout(false);
            this.tabConvesationStats.ResumeLayout(false);
            this.conversationStats.EndInit();
            this.tabReplyStats.ResumeLayout(false);
            this.tabReplyStats.PerformLayout();
            this.replyStats.EndInit();
            this.tabWordStats.ResumeLayout(false);
            this.wordStats.EndInit();
            this.tabEmailsAge.ResumeLayout(false);
            this.tabEmailsAge.PerformLayout();
            this.emailsAge.EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// Checks the increment before redrawing. Empty, non-numeric and non-positive text each get
        /// their own message and return focus to the box, so the button redraws only with a
        /// positive value.
        /// </summary>
        private void btnUpdateReplyStats_Click(object sender, EventArgs e)
        {
            string text = this.txtReplyStatsIncrement.Text;
            if (string.IsNullOrEmpty(text))
            {
                MessageBox.Show(this, "Interval increment is required.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                this.txtReplyStatsIncrement.Focus();
                return;
            }
            int num;
            if (!int.TryParse(text, out num))
            {
                MessageBox.Show(this, "Interval increment is not a valid number.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                this.txtReplyStatsIncrement.Focus();
                return;
            }
            if (num <= 0)
            {
                MessageBox.Show(this, "Interval increment must be a number greater than zero.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                this.txtReplyStatsIncrement.Focus();
                return;
            }
            this.UpdateReplyStats();
        }

        /// <summary>
        /// Replaces the numeric x-axis labels of the traffic chart with dates. The label value is a
        /// point index, mapped through GetTrafficLabel with the current unit; other chart elements
        /// keep the default formatting.
        /// </summary>
        private void traffic_FormatNumber(object sender, FormatNumberEventArgs e)
        {
            if (e.ElementType == ChartElementType.AxisLabels)
            {
                ChartAreaCollection chartAreas = this.traffic.ChartAreas;

                if (sender == chartAreas[0].AxisX)
                {
                    int selectedIndex = this.cbTrafficTimeUnit.SelectedIndex;
                    double position = e.Value;
                    e.LocalizedValue = this.GetTrafficLabel(position, (MetricsReportViewer.TrafficTimeUnit)selectedIndex);
                }
            }
        }

        /// <summary>
        /// Moves the vertical cursor with the mouse; true rounds it to the axis interval, so the
        /// click handler reads a whole point index from CursorX.Position.
        /// </summary>
        private void traffic_MouseMove(object sender, MouseEventArgs e)
        {
            ChartAreaCollection chartAreas = this.traffic.ChartAreas;
            chartAreas[0].CursorX.SetCursorPixelPosition(e.Location, true);
        }

        /// <summary>
        /// Redraws the traffic series whenever the unit changes, including when InitializeTraffic
        /// sets the restored unit.
        /// </summary>
        private void cbTrafficTimeUnit_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.UpdateTrafficStats();
        }

        private void dailyTraffic_MouseMove(object sender, MouseEventArgs e)
        {
            ChartAreaCollection chartAreas = this.dailyTraffic.ChartAreas;
            chartAreas[0].CursorX.SetCursorPixelPosition(e.Location, true);
        }

        /// <summary>
        /// Points sit at x = 0..23, so the cursor position is the hour; a click at 14 filters on
        /// hour 14 (2 PM). Positions beyond the plotted points raise nothing.
        /// </summary>
        private void dailyTraffic_MouseClick(object sender, MouseEventArgs e)
        {
            int num = (int)this.dailyTraffic.ChartAreas[0].CursorX.Position;
            if (num >= 0)
            {
                DataPointCollection points = this.dailyTraffic.Series[0].Points;

                if (num < points.Count)
                {
                    object[] args = new object[] { num };
                    Debug.WriteLine("Clicked on daily traffic chart with cursor position {0}", args);
                    MetricsFilterChangedEventArgs metricsFilterChangedEventArgs = new MetricsFilterChangedEventArgs(new HourFilter(num));
                    this.raise_FilterChanged(this, metricsFilterChangedEventArgs);
                }
            }
        }

        private void weeklyTraffic_MouseMove(object sender, MouseEventArgs e)
        {
            ChartAreaCollection chartAreas = this.weeklyTraffic.ChartAreas;
            chartAreas[0].CursorX.SetCursorPixelPosition(e.Location, true);
        }

        /// <summary>
        /// Points sit at x = 1..7, so the position minus one is passed on, giving Sunday as 0 in
        /// the order of the labels and of DayOfWeek.
        /// </summary>
        private void weeklyTraffic_MouseClick(object sender, MouseEventArgs e)
        {
            int num = (int)this.weeklyTraffic.ChartAreas[0].CursorX.Position;
            if (num >= 1)
            {
                DataPointCollection points = this.weeklyTraffic.Series[0].Points;
                if (num <= points.Count)
                {
                    object[] args = new object[] {num};
                    Debug.WriteLine("Clicked on weekly traffic chart with cursor position {0}", args);
                    MetricsFilterChangedEventArgs metricsFilterChangedEventArgs = new MetricsFilterChangedEventArgs(new WeekdayFilter(num - 1));
                    this.raise_FilterChanged(this, metricsFilterChangedEventArgs);
                }
            }
        }

        /// <summary>
        /// Only a single selected item raises a filter, so a deselection (count 0) does nothing.
        /// Membership in groupSent decides whether the address is filtered as a recipient of sent
        /// mail.
        /// </summary>
        private void topRecipients_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListView.SelectedListViewItemCollection selectedItems = this.topRecipients.SelectedItems;
            if (selectedItems.Count == 1)
            {
                bool flag = selectedItems[0].Group.Name.Equals("groupSent");
                object[] args = new object[]
                {
                     selectedItems[0].Text,
                     flag,
                     selectedItems[0].Group.Name
                };
                Debug.WriteLine("Selection changed in top recipients to {0}, sent {1}, group {2}", args);
                MetricsFilterChangedEventArgs metricsFilterChangedEventArgs = new MetricsFilterChangedEventArgs(new EmailAddressFilter(selectedItems[0].Text, flag));
                this.raise_FilterChanged(this, metricsFilterChangedEventArgs);
            }
        }

        private void conversationStats_MouseMove(object sender, MouseEventArgs e)
        {
            ChartAreaCollection chartAreas = this.conversationStats.ChartAreas;
            chartAreas[0].CursorX.SetCursorPixelPosition(e.Location, true);
        }

        private void replyStats_MouseMove(object sender, MouseEventArgs e)
        {
            ChartAreaCollection chartAreas = this.replyStats.ChartAreas;
            chartAreas[0].CursorX.SetCursorPixelPosition(e.Location, true);
        }

        /// <summary>
        /// Turns the clicked bar at x = 1..10 into a range of minutes before the first reply. Bar n
        /// covers (n - 1) * increment to n * increment, and the tenth bar has no upper bound. For
        /// example, with 2 hours, bar 3 gives 240 to 360 minutes and 'between 4 hours and 6 hours'.
        /// </summary>
        private void replyStats_MouseClick(object sender, MouseEventArgs e)
        {
            int num = (int)this.replyStats.ChartAreas[0].CursorX.Position;
            if (num >= 0)
            {
                DataPointCollection points = this.replyStats.Series[0].Points;
                if (num <= points.Count)
                {
                    object[] args = new object[]
                    {
                         num
                    };
                    Debug.WriteLine("Clicked on reply stats with cursor position {0}", args);
                    int selectedIndex = this.cbReplyStatsTimeUnit.SelectedIndex;
                    int value;
                    // Text that does not parse falls back to 15, as in UpdateReplyStats.
                    if (!int.TryParse(this.txtReplyStatsIncrement.Text, out value))
                    {
                        value = 15;
                    }
                    string units;
                    string unit;
                    int increment;
                    switch (selectedIndex)
                    {
                        case 0:
                            increment = value;
                            units = "minutes";
                            unit = "minute";
                            break;

                        case 1:
                            increment = value * 60;
                            units = "hours";
                            unit = "hour";
                            break;

                        case 2:
                            increment = value * 1440;
                            units = "days";
                            unit = "day";
                            break;

                        default:
                            Debug.WriteLine("Unknown time unit {0}", new object[] { selectedIndex });
                            return;
                    }
                    int interval = num - 1;
                    int minValue = interval * increment;
                    int maxValue;
                    string description;
                    // The last bar takes everything from nine increments up, so its maximum is
                    // int.MaxValue and its text starts at the same value as its '+' axis label.
                    if (interval == 9)
                    {
                        maxValue = int.MaxValue;
                        description = string.Format("in {0} or more", GetTimeUnitChartXLabel(value * 9, selectedIndex, unit, units, false));
                    }
                    else
                    {
                        maxValue = (interval + 1) * increment;
                        // The first bar starts at zero, so it is described as less than one
                        // increment, for example 'in less than 15 minutes'.
                        if (interval == 0)
                        {
                            string arg2;
                            if (value == 1)
                            {
                                arg2 = unit;
                            }
                            else
                            {
                                arg2 = units;
                            }
                            description = string.Format("in less than {0} {1}", value, arg2);
                        }
                        else
                        {
                            string upperLabel = GetTimeUnitChartXLabel((interval + 1) * value, selectedIndex, unit, units, false);
                            string lowerLabel = GetTimeUnitChartXLabel(interval * value, selectedIndex, unit, units, false);
                            description = string.Format("between {0} and {1}", lowerLabel, upperLabel);
                        }
                    }
                    Debug.WriteLine("Min {0}, max {1}, description {2}", new object[] { minValue, maxValue, description });
                    MetricsFilterChangedEventArgs metricsFilterChangedEventArgs = new MetricsFilterChangedEventArgs(new ReplyStatsFilter(minValue, maxValue, description));
                    this.raise_FilterChanged(this, metricsFilterChangedEventArgs);
                }
            }
        }

        private void wordStats_MouseMove(object sender, MouseEventArgs e)
        {
            ChartAreaCollection chartAreas = this.wordStats.ChartAreas;
            chartAreas[0].CursorX.SetCursorPixelPosition(e.Location, true);
        }

        /// <summary>
        /// Builds a chart the first time its tab is selected, finding it through the index that
        /// SetMetricsStats stored in the page's Tag. Before that call no page has a Tag, and
        /// selection builds nothing.
        /// </summary>
        private void tabs_Selecting(object sender, TabControlCancelEventArgs e)
        {
            object[] array = new object[] { e.TabPageIndex };
            Debug.WriteLine("Selecting tab index {0}", array);
            if (e.TabPage.Tag != null)
            {
                ChartInfo chartInfo = this.m_charts[(int)e.TabPage.Tag];
                if (!chartInfo.m_initialized)
                {
                    chartInfo.m_init();
                    chartInfo.m_initialized = true;
                }
            }
        }

        /// <summary>
        /// Runs the same three checks as the reply-stats Apply button before redrawing the
        /// emails-age chart.
        /// </summary>
        private void btnUpdateEmailsAge_Click(object sender, EventArgs e)
        {
            string text = this.txtEmailsAgeIncrement.Text;
            if (string.IsNullOrEmpty(text))
            {
                MessageBox.Show(this, "Interval increment is required.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                this.txtEmailsAgeIncrement.Focus();
                return;
            }
            int num;
            if (!int.TryParse(text, out num))
            {
                MessageBox.Show(this, "Interval increment is not a valid number.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                this.txtEmailsAgeIncrement.Focus();
                return;
            }
            if (num <= 0)
            {
                MessageBox.Show(this, "Interval increment must be a number greater than zero.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                this.txtEmailsAgeIncrement.Focus();
                return;
            }
            this.UpdateEmailsAge();
        }

        /// <summary>
        /// This handler also fires when InitializeEmailsAge sets the restored unit.
        /// </summary>
        private void cbEmailsAgeTimeUnit_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.UpdateEmailsAge();
        }

        private void emailsAge_MouseMove(object sender, MouseEventArgs e)
        {
            ChartAreaCollection chartAreas = this.emailsAge.ChartAreas;
            chartAreas[0].CursorX.SetCursorPixelPosition(e.Location, true);
        }

        /// <summary>
        /// Uses the same bar arithmetic as replyStats_MouseClick to give an age range in minutes.
        /// For example, 1 day and bar 1 give 0 to 1440 minutes and 'less than 1 day'.
        /// </summary>
        private void emailsAge_MouseClick(object sender, MouseEventArgs e)
        {
            int num = (int)this.emailsAge.ChartAreas[0].CursorX.Position;
            if (num >= 0)
            {
                DataPointCollection points = this.emailsAge.Series[0].Points;

                if (num <= points.Count)
                {
                    object[] args = new object[]
                    {
                         num
                    };
                    Debug.WriteLine("Clicked on emails age with cursor position {0}", args);
                    int selectedIndex = this.cbEmailsAgeTimeUnit.SelectedIndex;
                    int value;
                    if (!int.TryParse(this.txtEmailsAgeIncrement.Text, out value))
                    {
                        value = 15;
                    }
                    string units;
                    string unit;
                    int increment;
                    switch (selectedIndex)
                    {
                        case 0:
                            increment = value;
                            units = "minutes";
                            unit = "minute";
                            break;

                        case 1:
                            increment = value * 60;
                            units = "hours";
                            unit = "hour";
                            break;

                        case 2:
                            increment = value * 1440;
                            units = "days";
                            unit = "day";
                            break;

                        default:
                            Debug.WriteLine("Unknown time unit {0}", new object[] { selectedIndex });
                            return;
                    }
                    int interval = num - 1;
                    int minValue = interval * increment;
                    int maxValue;
                    string description;
                    if (interval == 9)
                    {
                        maxValue = int.MaxValue;
                        description = string.Format("{0} or more", GetTimeUnitChartXLabel(value * 9, selectedIndex, unit, units, false));
                    }
                    else
                    {
                        maxValue = (interval + 1) * increment;
                        if (interval == 0)
                        {
                            string arg2;
                            if (value == 1)
                            {
                                arg2 = unit;
                            }
                            else
                            {
                                arg2 = units;
                            }
                            description = string.Format("less than {0} {1}", value, arg2);
                        }
                        else
                        {
                            string upperLabel = GetTimeUnitChartXLabel((interval + 1) * value, selectedIndex, unit, units, false);
                            string lowerLabel = GetTimeUnitChartXLabel(interval * value, selectedIndex, unit, units, false);
                            description = string.Format("between {0} and {1}", lowerLabel, upperLabel);
                        }
                    }
                    Debug.WriteLine("Min {0}, max {1}, description {2}", new object[] { minValue, maxValue, description });
                    MetricsFilterChangedEventArgs metricsFilterChangedEventArgs = new MetricsFilterChangedEventArgs(new EmailsAgeFilter(minValue, maxValue, description));
                    this.raise_FilterChanged(this, metricsFilterChangedEventArgs);
                }
            }
        }

        /// <summary>
        /// Shows the summary of the statistics and builds the charts in tab order. The first tab's
        /// chart is drawn at once, as no Selecting event comes for it.
        /// </summary>
        public unsafe void SetMetricsStats(CMetricsStats* pStats)
        {
            // The pointer must stay valid while the control exists, since other charts read it
            // later, on tab selection or export.
            this.m_pStats = pStats;
            // Offsets 0 and 4 hold the first and last time, converted by
            // CMetricsReportImpl.LocalTime; a last time of 0 shows N/A.
            this.period.Text = this.GetStatsValue(4) == 0 ? "N/A" : string.Format("{0:d} - {1:d}", CMetricsReportImpl.LocalTime(this.GetStatsValue(0)), CMetricsReportImpl.LocalTime(this.GetStatsValue(4)));
            this.lblTotalEmailsSent.Text = string.Format("Total emails sent: {0}", this.GetStatsValue(396));
            this.lblTotalEmailsReceived.Text = string.Format("Total emails received: {0}", this.GetStatsValue(392));
            this.lblBusiestHour.Text = this.GetBusiestHour();
            this.lblBusiestDay.Text = this.GetBusiestDay();
            // The filter description is a native wide string at offset 328, read by
            // std.wstring.Read.
            this.lblFilters.Text = std.wstring.Read((std.wstring*)((byte*)pStats + 328));
            // Each entry pairs a tab with its Initialize and ExcelExport methods; the subclass
            // entries also keep the controls whose settings their exports need.
            this.m_charts = new ChartInfo[]
            {
                new ChartTraffic(true, this.traffic, "traffic", "Traffic", this.tabTraffic, this.InitializeTraffic, this.TrafficExcelExport, this.cbTrafficTimeUnit, this.cbUseTimeUnitExport),
                new ChartInfo(true, this.dailyTraffic, "dailyTraffic", "Day Hours Traffic", this.tabDailyTraffic, this.InitializeDailyTraffic, this.DailyTrafficExcelExport),
                new ChartInfo(true, this.weeklyTraffic, "weeklyTraffic", "Week Days Traffic", this.tabWeeklyTraffic, this.InitializeWeeklyTraffic, this.WeeklyTrafficExcelExport),
                new ChartTopRecipients(true, null, "topRecipients", "Top Email Addresses", this.tabTopPeople, this.InitializeTopRecipients, this.TopRecipientsExcelExport),
                new ChartTopCategories(true, null, "topCategories", "Top Categories", this.tabTopCategories, this.InitializeTopCategories, this.TopCategoriesExcelExport),
                new ChartInfo(true, this.conversationStats, "conversationStats", "Conversation Stats", this.tabConvesationStats, this.InitializeConversationStats, this.ConversationStatsExcelExport),
                new ChartReplyStats(true, this.replyStats, "replyStats", "Reply Stats", this.tabReplyStats, this.InitializeReplyStats, this.ReplyStatsExcelExport,
                    this.cbExcelProcessedReplyStats, this.cbReplyStatsTimeUnit, this.txtReplyStatsIncrement, this.cbReplyStatsTotalsType),
                new ChartInfo(true, this.wordStats, "wordStats", "Word Stats", this.tabWordStats, this.InitializeWordStats, this.WordStatsExcelExport),
                new ChartEmailsAge(true, this.emailsAge, "emailsAge", "Emails Age", this.tabEmailsAge, this.InitializeEmailsAge, this.EmailsAgeExcelExport,
                    this.cbEmailsAgeTimeUnit, this.txtEmailsAgeIncrement)
            };
            // The Tag lets tabs_Selecting find the page's ChartInfo.
            for (int i = 0; i < this.m_charts.Length; i++)
            {
                this.m_charts[i].m_tabHost.Tag = i;
            }
            // The summary sheet and each chart's sheet add 100 each
            this.m_maxExcelExportProgress = (this.m_charts.Length + 1) * 100;
            this.m_charts[0].m_init();
            this.m_charts[0].m_initialized = true;
        }

        /// <summary>
        /// Picks the hour with the largest sent plus received total. Ties keep the earlier hour,
        /// and if every total is 0 the result is N/A. The hour is shown in 12-hour form, such as '3
        /// PM'.
        /// </summary>
        private string GetBusiestHour()
        {
            int busiest = -1;
            for (int hour = 0; hour < 24; hour++)
            {
                if (this.GetStatsValue(8 + hour * 4) + this.GetStatsValue(104 + hour * 4) > (busiest < 0 ? 0 : this.GetStatsValue(8 + busiest * 4) + this.GetStatsValue(104 + busiest * 4)))
                    busiest = hour;
            }
            return busiest < 0 ? "N/A" : DateTime.Today.AddHours(busiest).ToString("h tt", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Applies the same rule to the seven weekday counters; index 0 maps to Sunday through
        /// DayOfWeek, whose enum name is shown.
        /// </summary>
        private string GetBusiestDay()
        {
            int busiest = -1;
            for (int day = 0; day < 7; day++)
            {
                if (this.GetStatsValue(204 + day * 4) + this.GetStatsValue(300 + day * 4) > (busiest < 0 ? 0 : this.GetStatsValue(204 + busiest * 4) + this.GetStatsValue(300 + busiest * 4)))
                    busiest = day;
            }
            return busiest < 0 ? "N/A" : ((DayOfWeek)busiest).ToString();
        }

        /// <summary>
        /// Sheet 1: the figures shown above the charts.
        /// </summary>
        private void ExcelExportMetricsStats(_Worksheet sheet, BackgroundWorker worker)
        {
            sheet.Name = "Summary";
            Range cells = sheet.Cells;
            Range title = cells[1, 1];
            title.Value = "My Metrics";
            title.Characters.Font.Bold = true;
            title.Characters.Font.Size = 14;
            // The label and value pairs fill rows 3-8 of columns A and B.
            object[,] rows =
            {
                { "From", CMetricsReportImpl.LocalTime(this.GetStatsValue(0)).ToString("d") },
                { "To", CMetricsReportImpl.LocalTime(this.GetStatsValue(4)).ToString("d") },
                { "Total emails sent", this.GetStatsValue(396) },
                { "Total emails received", this.GetStatsValue(392) },
                { "Busiest hour", this.GetBusiestHour() },
                { "Busiest day", this.GetBusiestDay() }
            };
            for (int i = 0; i < rows.GetLength(0); i++)
            {
                cells[i + 3, 1].Value = rows[i, 0];
                cells[i + 3, 2].Value = rows[i, 1];
            }
            sheet.Range("A1:B10").Columns.AutoFit();
            this.ReportExcelExportProgress(worker);
        }

        /// <summary>
        /// Each sheet adds 100 units, and ReportProgress gets the percentage of
        /// m_maxExcelExportProgress; for example, 300 of 1000 reports 30.
        /// </summary>
        private void ReportExcelExportProgress(BackgroundWorker worker)
        {
            int progress = this.m_crtExcelExportProgress + 100;
            this.m_crtExcelExportProgress = progress;
            worker.ReportProgress(progress * 100 / this.m_maxExcelExportProgress);
        }

        /// <summary>
        /// Adds a title row and a nested table of name and count rows for one top list; names are
        /// HTML-encoded, so characters like &lt; or &amp; do not break the markup.
        /// </summary>
        private unsafe void AppendTopItemsHtml(StringBuilder sb, string title, int offset)
        {
            sb.Append("<tr><td style='font-family:Trebuchet MS;font-size:1.5em;text-align:center;padding:20px 0 20px 0'>");
            sb.Append(title);
            sb.Append("</td></tr><tr><td><table style='margin:auto'>");
            byte* end = this.GetTopItemsEnd(offset);
            for (byte* item = this.GetTopItemsBegin(offset); item != end; item += 28)
            {
                sb.AppendFormat("<tr><td>{0}</td><td style='text-align:right'>{1}</td></tr>", WebUtility.HtmlEncode(GetTopItemName(item)), GetTopItemCount(item));
            }
            sb.Append("</table></td></tr>");
        }

        /// <summary>
        /// A local time from hours since 1970-01-01 as the statistics count them.
        /// </summary>
        private static DateTime GetTrafficHour(int hour)
        {
            // AddHours adds plain hours to the local time, with no daylight-saving adjustment.
            return new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Local).AddHours(hour);
        }

        /// <summary>
        /// The first hour of a traffic data point. The first day, week (from Sunday) and month
        /// start at the first e-mail's hour.
        /// </summary>
        private int GetTrafficBucketStart(int index, TrafficTimeUnit unit)
        {
            switch (unit)
            {
                case TrafficTimeUnit.Hours:
                    // For example, index 5 is the sixth hour counted from the first one.
                    return this.m_trafficMinHour + index;
                case TrafficTimeUnit.Days:
                    // The first day bucket runs to midnight and later ones are 24 hours long; with
                    // the first hour at 15:00, index 2 starts at min + 9 + 24.
                    return index == 0 ? this.m_trafficMinHour : this.m_trafficMinHour + this.m_trafficFirstDayHours + (index - 1) * 24;
                case TrafficTimeUnit.Weeks:
                    // Weeks work the same way, 168 hours each after the first, partial week.
                    return index == 0 ? this.m_trafficMinHour : this.m_trafficMinHour + this.m_trafficFirstWeekHours + (index - 1) * 168;
                default:
                    // Months differ in length, so their starts are summed from m_trafficMonths; an
                    // index past the list stops at the end of the last month.
                    int hour = this.m_trafficMinHour;
                    for (int i = 0; i < index && i < this.m_trafficMonths.Length; i++)
                        hour += this.m_trafficMonths[i];
                    return hour;
            }
        }

        /// <summary>
        /// Sums the hourly counts of one data point; false past the last e-mail.
        /// </summary>
        private unsafe bool GetTrafficCounts(int index, TrafficTimeUnit unit, out int sent, out int received)
        {
            sent = received = 0;
            int start = this.GetTrafficBucketStart(index, unit);
            // The end is clipped to one past the last hour, so the last, partial bucket reads no
            // further than the hourly list.
            int end = Math.Min(this.GetTrafficBucketStart(index + 1, unit), this.m_trafficMaxHour + 1);
            // The hourly list at offset 232 holds a sent and received pair for each hour from
            // m_trafficMinHour, so hour h sits at index (h - min) * 2.
            int* hours = (int*)this.GetTopItemsBegin(232);
            for (int hour = start; hour < end; hour++)
            {
                sent += hours[(hour - this.m_trafficMinHour) * 2];
                received += hours[(hour - this.m_trafficMinHour) * 2 + 1];
            }
            // Bucket loops stop at the first bucket that starts after the last hour.
            return start <= this.m_trafficMaxHour;
        }

        /// <summary>
        /// Works out the hour range and the lengths of the first day, week and months that
        /// GetTrafficBucketStart needs, then restores the unit and export option from the stored
        /// settings.
        /// </summary>
        private void InitializeTraffic()
        {
            this.m_trafficMinHour = this.GetStatsValue(244);
            this.m_trafficMaxHour = this.m_trafficMinHour + this.GetListCount(232) - 1;
            DateTime first = GetTrafficHour(this.m_trafficMinHour);
            // For example, a first hour at 15:00 on a Wednesday gives 9 hours to midnight and (7 -
            // 3) * 24 - 15 = 81 hours to Sunday.
            this.m_trafficFirstDayHours = 24 - first.Hour;
            this.m_trafficFirstWeekHours = (7 - (int)first.DayOfWeek) * 24 - first.Hour;
            List<int> months = new List<int>();
            // Each pass adds the hours from the current point to the start of the next month, so
            // the first month is partial; the loop ends at the first month start after the last
            // hour.
            for (DateTime month = first; month <= GetTrafficHour(this.m_trafficMaxHour); )
            {
                DateTime next = new DateTime(month.Year, month.Month, 1).AddMonths(1);
                months.Add((int)(next - month).TotalHours);
                month = next;
            }
            this.m_trafficMonths = months.ToArray();
            // The items must exist before SelectedIndex is set below.
            this.cbTrafficTimeUnit.Items.AddRange(new object[] { "hours", "days", "weeks", "months" });
            this.cbUseTimeUnitExport.Checked = (int)Utils.GetInterfaceSetting("MetricsTrafficUnitExcelExport", 1) != 0;
            // A stored index outside the list falls back to days; setting it draws the chart.
            int timeUnit = (int)Utils.GetInterfaceSetting("MetricsTrafficUnit", 1);
            this.cbTrafficTimeUnit.SelectedIndex = timeUnit < 0 || timeUnit >= this.cbTrafficTimeUnit.Items.Count ? 1 : timeUnit;
        }

        /// <summary>
        /// Rebuilds both traffic series for the selected unit, one point per bucket at x = index,
        /// so the label formatter and the click handler can map an x value back to its bucket. The
        /// tooltip cache is reset, since the same index now names another bucket.
        /// </summary>
        private void UpdateTrafficStats()
        {
            TrafficTimeUnit unit = (TrafficTimeUnit)this.cbTrafficTimeUnit.SelectedIndex;
            DataPointCollection received = this.traffic.Series["Received"].Points;
            received.SuspendUpdates();
            DataPointCollection sent = this.traffic.Series["Sent"].Points;
            sent.SuspendUpdates();
            received.Clear();
            sent.Clear();
            int sentCount, receivedCount;
            for (int index = 0; this.GetTrafficCounts(index, unit, out sentCount, out receivedCount); index++)
            {
                received.Add(new DataPoint(index, receivedCount));
                sent.Add(new DataPoint(index, sentCount));
            }
            this.m_lastTrafficDataPointTooltip = -1;
            received.ResumeUpdates();
            sent.ResumeUpdates();
        }

        /// <summary>
        /// Formats the bucket's first hour in the current culture: general date and time for hours,
        /// short date for days, 'week of' plus the date for weeks, and month and year otherwise.
        /// </summary>
        private string GetTrafficLabel(double position, TrafficTimeUnit unit)
        {
            DateTime start = GetTrafficHour(this.GetTrafficBucketStart((int)position, unit));
            switch (unit)
            {
                case TrafficTimeUnit.Hours:
                    return start.ToString("g");
                case TrafficTimeUnit.Days:
                    return start.ToString("d");
                case TrafficTimeUnit.Weeks:
                    return string.Format("week of {0:d}", start);
                default:
                    return start.ToString("MMM yyyy");
            }
        }

        /// <summary>
        /// Only data points get a tooltip; its text is the bucket label followed by both counts at
        /// the hovered index.
        /// </summary>
        private void traffic_GetToolTipText(object sender, ToolTipEventArgs e)
        {
            if (e.HitTestResult.ChartElementType != ChartElementType.DataPoint)
                return;
            int index = e.HitTestResult.PointIndex;
            // The text is built once a data point, as the mouse moves over it
            if (index != this.m_lastTrafficDataPointTooltip)
            {
                this.m_lastTrafficDataPointTooltip = index;
                this.m_lastTrafficTooltip = string.Format("{0}\nReceived: {1}\nSent: {2}", this.GetTrafficLabel(index, (TrafficTimeUnit)this.cbTrafficTimeUnit.SelectedIndex),
                    this.traffic.Series["Received"].Points[index].YValues[0], this.traffic.Series["Sent"].Points[index].YValues[0]);
            }
            e.Text = this.m_lastTrafficTooltip;
        }

        /// <summary>
        /// Filters from the clicked bucket's first hour to the next bucket's first hour. For the
        /// last bucket that end is not clipped, so a whole day, week or month is asked for.
        /// </summary>
        private void traffic_MouseClick(object sender, MouseEventArgs e)
        {
            int num = (int)this.traffic.ChartAreas[0].CursorX.Position;
            if (num >= 0 && num < this.traffic.Series[0].Points.Count)
            {
                TrafficTimeUnit unit = (TrafficTimeUnit)this.cbTrafficTimeUnit.SelectedIndex;
                DateTime from = GetTrafficHour(this.GetTrafficBucketStart(num, unit));
                DateTime to = GetTrafficHour(this.GetTrafficBucketStart(num + 1, unit));
                string description = string.Format("between {0:g} and {1:g}", from, to);
                this.raise_FilterChanged(this, new MetricsFilterChangedEventArgs(new TimeIntervalFilter(from, to, description)));
            }
        }

        /// <summary>
        /// Writes one row per bucket from row 2, with label, received and sent. The unit kept in
        /// ChartTraffic is used when its export option is set, and hours otherwise. The chart is
        /// added only when at least one row was written.
        /// </summary>
        private void TrafficExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            ChartTraffic chartTraffic = (ChartTraffic)ci;
            TrafficTimeUnit unit = chartTraffic.m_bUseTimeUnitExport ? (TrafficTimeUnit)chartTraffic.m_timeUnit : TrafficTimeUnit.Hours;
            sheet.Name = "Traffic";
            Range cells = sheet.Cells;
            cells[1, 2].Value = "Received";
            cells[1, 3].Value = "Sent";
            int row = 2;
            int sent, received;
            for (int index = 0; this.GetTrafficCounts(index, unit, out sent, out received); index++, row++)
            {
                cells[row, 1].Value = this.GetTrafficLabel(index, unit);
                cells[row, 2].Value = received;
                cells[row, 3].Value = sent;
            }
            if (row > 2)
                Utils.CreateExcelChart(sheet, XlChartType.xlLine, "Traffic", sheet.Range(string.Format("A2:C{0}", row - 1)), "Received", "Sent", "Number of messages", null);
            this.ReportExcelExportProgress(worker);
        }

        /// <summary>
        /// Rows 2-8 hold Sunday to Saturday, with received counts from offset 300 and sent counts
        /// from 204, as the weekly chart reads them.
        /// </summary>
        private void WeeklyTrafficExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            sheet.Name = "Week Days Traffic";
            Range cells = sheet.Cells;
            cells[1, 2].Value = "Received";
            cells[1, 3].Value = "Sent";
            for (int day = 0; day < 7; day++)
            {
                cells[day + 2, 1].Value = ((DayOfWeek)day).ToString();
                cells[day + 2, 2].Value = this.GetStatsValue(300 + day * 4);
                cells[day + 2, 3].Value = this.GetStatsValue(204 + day * 4);
            }
            Utils.CreateExcelChart(sheet, XlChartType.xlColumnClustered, "Week Days Traffic", sheet.Range("A2:C8"), "Received", "Sent", "Number of messages", null);
            this.ReportExcelExportProgress(worker);
        }

        /// <summary>
        /// Plots only the lengths that have conversations, so the x values can have gaps. The title
        /// averages the total at offset 608 over the conversation count at 604, showing 0.00 when
        /// there are no conversations.
        /// </summary>
        private void InitializeConversationStats()
        {
            DataPointCollection points = this.conversationStats.Series[0].Points;
            points.SuspendUpdates();
            // Conversations of 1 to 49 e-mails start at offset 408, plotted at x = length
            for (int length = 1; length <= 49; length++)
            {
                int count = this.GetStatsValue(408 + (length - 1) * 4);
                if (count > 0)
                    points.Add(new DataPoint(length, count));
            }
            points.ResumeUpdates();
            int conversations = this.GetStatsValue(604);
            this.conversationStats.Titles["average"].Text = string.Format("Average conversation length: {0:N2}", conversations > 0 ? (double)this.GetStatsValue(608) / conversations : 0.0);
        }

        private void conversationStats_MouseClick(object sender, MouseEventArgs e)
        {
            // Points are plotted at x = length, so the cursor position is the conversation length
            // itself.
            int num = (int)this.conversationStats.ChartAreas[0].CursorX.Position;
            // Only a length that conversations have raises a filter
            if (this.conversationStats.Series[0].Points.Any(point => (int)point.XValue == num))
            {
                Debug.WriteLine("Clicked on conversation stats with cursor position {0}", new object[] { num });
                this.raise_FilterChanged(this, new MetricsFilterChangedEventArgs(new ConversationLengthFilter(num)));
            }
        }

        /// <summary>
        /// Mirrors the chart: one row per length with conversations, from row 2, then a clustered
        /// column chart if any row was written.
        /// </summary>
        private void ConversationStatsExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            sheet.Name = "Conversation Stats";
            Range cells = sheet.Cells;
            cells[1, 1].Value = "Conversation length";
            cells[1, 2].Value = "Conversations";
            int row = 2;
            for (int length = 1; length <= 49; length++)
            {
                if (this.GetStatsValue(408 + (length - 1) * 4) > 0)
                {
                    cells[row, 1].Value = length;
                    cells[row, 2].Value = this.GetStatsValue(408 + (length - 1) * 4);
                    row++;
                }
            }
            if (row > 2)
                Utils.CreateExcelChart(sheet, XlChartType.xlColumnClustered, "Conversation Stats", sheet.Range(string.Format("A2:B{0}", row - 1)), "Conversations", null, "Number of conversations", "Conversation length");
            this.ReportExcelExportProgress(worker);
        }

        /// <summary>
        /// The increment in minutes for a value in the unit (0 = minutes, 1 = hours, 2 = days).
        /// </summary>
        private static int GetIncrementMinutes(int value, int timeUnit)
        {
            // For example, 3 hours give 180 minutes and 2 days give 2880.
            return value * (timeUnit == 2 ? 1440 : (timeUnit == 1 ? 60 : 1));
        }

        /// <summary>
        /// Ten labels, one an increment; the last one takes the rest.
        /// </summary>
        private static void SetIncrementLabels(CustomLabelsCollection labels, int value, int timeUnit)
        {
            // The labels sit under the points at x = 1..10, each spanning i + 0.5 to i + 1.4. Each
            // shows its bucket's upper end, except the last, which shows its start. With 15
            // minutes they read 15m, 30m up to 2h 15m, then '2h 15m+'.
            string[] units = { "minute", "hour", "day" };
            labels.Clear();
            for (int i = 0; i < 10; i++)
            {
                CustomLabel label = new CustomLabel();
                label.FromPosition = i + 0.5;
                label.ToPosition = i + 1.4;
                label.Text = i == 9 ? GetTimeUnitChartXLabel(value * 9, timeUnit, units[timeUnit], units[timeUnit] + "s", true) + "+"
                    : GetTimeUnitChartXLabel(value * (i + 1), timeUnit, units[timeUnit], units[timeUnit] + "s", true);
                labels.Add(label);
            }
        }

        /// <summary>
        /// The percentage of conversations whose first reply (of the list at offset) falls in each
        /// of ten increments; of all conversations or of the replied ones.
        /// </summary>
        private unsafe double[] GetReplyStatsPercentages(int offset, int increment, int totalsType)
        {
            // Each minute value falls into bucket value / increment, with negatives counted as 0
            // and anything from nine increments up in the last bucket. With 15, a 40-minute reply
            // goes to bucket 2 and a 500-minute one to bucket 9. The increment must be positive.
            // Totals type 0 divides by the conversation count at offset 604; other values divide
            // by the list's own count.
            double[] buckets = new double[10];
            int* minutes = (int*)this.GetTopItemsBegin(offset);
            int count = this.GetListCount(offset);
            for (int i = 0; i < count; i++)
                buckets[Math.Min(Math.Max(minutes[i], 0) / increment, 9)]++;
            double total = totalsType == 0 ? this.GetStatsValue(604) : count;
            return buckets.Select(b => total > 0 ? b * 100.0 / total : 0.0).ToArray();
        }

        /// <summary>
        /// Rebuilds the labels and both series from the current controls. An increment text that is
        /// not a positive integer is drawn as 15 without changing the box.
        /// </summary>
        private void UpdateReplyStats()
        {
            int value;
            if (!int.TryParse(this.txtReplyStatsIncrement.Text, out value) || value <= 0)
                value = 15;
            int timeUnit = this.cbReplyStatsTimeUnit.SelectedIndex;
            int increment = GetIncrementMinutes(value, timeUnit);
            SetIncrementLabels(this.replyStats.ChartAreas[0].AxisX.CustomLabels, value, timeUnit);
            int totalsType = this.cbReplyStatsTotalsType.SelectedIndex;
            // Received replies (when people respond to you) are at offset 660, sent ones at 648
            foreach (var series in new[] { Tuple.Create("Received", 660), Tuple.Create("Sent", 648) })
            {
                DataPointCollection points = this.replyStats.Series[series.Item1].Points;
                points.SuspendUpdates();
                points.Clear();
                double[] percentages = this.GetReplyStatsPercentages(series.Item2, increment, totalsType);
                for (int i = 0; i < 10; i++)
                    points.Add(new DataPoint(i + 1, percentages[i]));
                points.ResumeUpdates();
            }
        }

        /// <summary>
        /// The percentages of the chart or, without processing, the minutes before each first reply.
        /// </summary>
        private unsafe void ReplyStatsExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            // Uses the settings kept in ChartReplyStats and its labels rather than the controls,
            // and m_replyStatsIncrement must parse as an int. The processed form writes ten rows
            // of percentages and a chart; the raw form lists every reply's minutes, received in
            // column A and sent in column B.
            ChartReplyStats chartReplyStats = (ChartReplyStats)ci;
            sheet.Name = "Reply Stats";
            Range cells = sheet.Cells;
            if (chartReplyStats.m_excelProcessedReplyStats)
            {
                cells[1, 2].Value = "When people respond to you";
                cells[1, 3].Value = "When you respond";
                int increment = GetIncrementMinutes(int.Parse(chartReplyStats.m_replyStatsIncrement), chartReplyStats.m_replyStatsTimeUnit);
                double[] received = this.GetReplyStatsPercentages(660, increment, chartReplyStats.m_replyStatsTotalsType);
                double[] sent = this.GetReplyStatsPercentages(648, increment, chartReplyStats.m_replyStatsTotalsType);
                for (int i = 0; i < 10; i++)
                {
                    cells[i + 2, 1].Value = chartReplyStats.m_labels[i].Text;
                    cells[i + 2, 2].NumberFormat = "0.00";
                    cells[i + 2, 2].Value = received[i];
                    cells[i + 2, 3].NumberFormat = "0.00";
                    cells[i + 2, 3].Value = sent[i];
                }
                Utils.CreateExcelChart(sheet, XlChartType.xlColumnClustered, "Reply Stats", sheet.Range("A2:C11"), "When people respond to you", "When you respond", "% of conversations", null);
            }
            else
            {
                cells[1, 1].Value = "Minutes before the first reply received";
                cells[1, 2].Value = "Minutes before the first reply sent";
                int column = 1;
                foreach (int offset in new[] { 660, 648 })
                {
                    int* minutes = (int*)this.GetTopItemsBegin(offset);
                    for (int i = 0; i < this.GetListCount(offset); i++)
                        cells[i + 2, column].Value = minutes[i];
                    column++;
                }
            }
            this.ReportExcelExportProgress(worker);
        }

        /// <summary>
        /// Bar n spans from one past the previous bound in CMetricsStats.WordBuckets (0 for the
        /// first bar) up to its own bound. The description reuses the axis label, for example '
        /// with 11 - 30 words'.
        /// </summary>
        private void wordStats_MouseClick(object sender, MouseEventArgs e)
        {
            int num = (int)this.wordStats.ChartAreas[0].CursorX.Position;
            // Points are plotted at 1..8, one a word-count bucket as its label names it
            if (num >= 1 && num <= this.wordStats.Series[0].Points.Count)
            {
                Debug.WriteLine("Clicked on word stats with cursor position {0}", new object[] { num });
                int min = num == 1 ? 0 : CMetricsStats.WordBuckets[num - 2] + 1;
                string description = string.Format(" with {0}", this.wordStats.ChartAreas[0].AxisX.CustomLabels[num - 1].Text);
                this.raise_FilterChanged(this, new MetricsFilterChangedEventArgs(new WordStatsFilter(min, CMetricsStats.WordBuckets[num - 1], description)));
            }
        }

        /// <summary>
        /// Computes the same bucket percentages as InitializeWordStats and uses the chart's axis
        /// labels as row names in rows 2-9.
        /// </summary>
        private void WordStatsExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            sheet.Name = "Word Stats";
            Range cells = sheet.Cells;
            cells[1, 2].Value = "In emails received";
            cells[1, 3].Value = "In emails sent";
            CustomLabelsCollection labels = ci.m_chart.ChartAreas[0].AxisX.CustomLabels;
            double totalReceived = this.GetStatsValue(392);
            double totalSent = this.GetStatsValue(396);
            for (int i = 0; i < 8; i++)
            {
                cells[i + 2, 1].Value = labels[i].Text;
                cells[i + 2, 2].NumberFormat = "0.00";
                cells[i + 2, 2].Value = totalReceived != 0.0 ? this.GetStatsValue(796 + i * 4) * 100.0 / totalReceived : 0.0;
                cells[i + 2, 3].NumberFormat = "0.00";
                cells[i + 2, 3].Value = totalSent != 0.0 ? this.GetStatsValue(760 + i * 4) * 100.0 / totalSent : 0.0;
            }
            Utils.CreateExcelChart(sheet, XlChartType.xlColumnClustered, "Word Stats", sheet.Range("A2:C9"), "In emails received", "In emails sent", "% of messages", null);
            this.ReportExcelExportProgress(worker);
        }

        /// <summary>
        /// Restores the unit, with days as the default, and the increment, 15 for minutes and 1
        /// otherwise. The unit is held in a local, so the increment fallback is settled before the
        /// combo's change handler runs.
        /// </summary>
        private void InitializeEmailsAge()
        {
            this.cbEmailsAgeTimeUnit.Items.Add("minutes");
            this.cbEmailsAgeTimeUnit.Items.Add("hours");
            this.cbEmailsAgeTimeUnit.Items.Add("days");
            int timeUnit = (int)Utils.GetInterfaceSetting("EmailsAgeTimeUnit", 2);
            if (timeUnit < 0 || timeUnit >= this.cbEmailsAgeTimeUnit.Items.Count)
            {
                timeUnit = 2;
            }
            int num;
            if (!int.TryParse(this.txtEmailsAgeIncrement.Text = (string)Utils.GetInterfaceSetting("EmailsAgeIncrement", "1"), out num) || num <= 0)
            {
                this.txtEmailsAgeIncrement.Text = timeUnit == 0 ? "15" : "1";
            }
            // Setting the unit draws the chart
            this.cbEmailsAgeTimeUnit.SelectedIndex = timeUnit;
        }

        /// <summary>
        /// Relabels the axis, stamps the title with the current time and replots ten percentages.
        /// Ages are measured at the moment of the call, so a later redraw can move mails into older
        /// buckets.
        /// </summary>
        private unsafe void UpdateEmailsAge()
        {
            int value;
            if (!int.TryParse(this.txtEmailsAgeIncrement.Text, out value) || value <= 0)
                value = 15;
            int timeUnit = this.cbEmailsAgeTimeUnit.SelectedIndex;
            SetIncrementLabels(this.emailsAge.ChartAreas[0].AxisX.CustomLabels, value, timeUnit);
            this.emailsAge.Titles["refDate"].Text = string.Format("Emails age at {0}", DateTime.Now);
            DataPointCollection points = this.emailsAge.Series[0].Points;
            points.SuspendUpdates();
            points.Clear();
            // Ages are read from the e-mails, so without a database the chart stays empty
            if (this.m_emailsDataSource != null)
            {
                double[] percentages = this.GetEmailsAgePercentages(GetIncrementMinutes(value, timeUnit));
                for (int i = 0; i < 10; i++)
                    points.Add(new DataPoint(i + 1, percentages[i]));
            }
            points.ResumeUpdates();
        }

        /// <summary>
        /// The data source fills ten counts into a stack buffer, and the total into totalEmails.
        /// Each bucket's share is count * 100 / total, or 0 when the total is 0.
        /// </summary>
        private unsafe double[] GetEmailsAgePercentages(int increment)
        {
            int* emailsAge = stackalloc int[10];
            int totalEmails;
            this.m_emailsDataSource.GetEmailsAgeData(increment, emailsAge, &totalEmails, false, 0, DateTime.Now);
            double[] percentages = new double[10];
            for (int i = 0; i < 10; i++)
                percentages[i] = totalEmails > 0 ? emailsAge[i] * 100.0 / totalEmails : 0.0;
            return percentages;
        }

        /// <summary>
        /// Rows are written only when a data source is set; otherwise the sheet keeps just its
        /// header, but progress still advances so the export's count of sheets adds up.
        /// </summary>
        private void EmailsAgeExcelExport(_Worksheet sheet, BackgroundWorker worker, ChartInfo ci)
        {
            ChartEmailsAge chartEmailsAge = (ChartEmailsAge)ci;
            sheet.Name = "Emails Age";
            Range cells = sheet.Cells;
            cells[1, 2].Value = "% emails";
            if (this.m_emailsDataSource != null)
            {
                double[] percentages = this.GetEmailsAgePercentages(GetIncrementMinutes(int.Parse(chartEmailsAge.m_emailsAgeIncrement), chartEmailsAge.m_emailsAgeTimeUnit));
                for (int i = 0; i < 10; i++)
                {
                    cells[i + 2, 1].Value = chartEmailsAge.m_labels[i].Text;
                    cells[i + 2, 2].NumberFormat = "0.00";
                    cells[i + 2, 2].Value = percentages[i];
                }
                Utils.CreateExcelChart(sheet, XlChartType.xlColumnClustered, "Emails Age", sheet.Range("A2:B11"), "% emails", null, "% emails", "Age");
            }
            this.ReportExcelExportProgress(worker);
        }
    }
}
