using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using ClosedXML.Excel;
using Microsoft.Win32;
using Xunit;
using static Metrics.Tests.MailboxDatabase;

namespace Metrics.Tests
{
    public class EmailListTests : WindowTest
    {
        /// <summary>
        /// Clicks the chart of a tab at a data point's X position.
        /// </summary>
        int[] Click(int tab, string chart, double position)
        {
            SelectTab(m_form, tab);
            Chart c = Field<Chart>(Viewer(m_form), chart);
            c.ChartAreas[0].CursorX.Position = position;
            Call(c, "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
            return ListedEmails(m_form);
        }

        [Fact]
        public void EachChartPointListsItsEmails()
        {
            Assert.Equal(new[] { 1, 2 }, Click(0, "traffic", 0));
            Assert.Equal(new[] { 5, 6 }, Click(0, "traffic", 7));
            Assert.Equal(new[] { 1, 2 }, Click(1, "dailyTraffic", 9));
            Assert.Equal(new[] { 4 }, Click(1, "dailyTraffic", 23));
            Assert.Equal(new[] { 1, 2, 5, 6 }, Click(2, "weeklyTraffic", 2));
            Assert.Equal(new[] { 4, 5, 6 }, Click(5, "conversationStats", 3));
            // Reply times of 15 minutes a step: 30 minutes in thread 1, 90 in thread 3
            Assert.Equal(new[] { 1, 2 }, Click(6, "replyStats", 3));
            Assert.Equal(new[] { 4, 5, 6 }, Click(6, "replyStats", 7));
            Assert.Equal(new[] { 5, 6 }, Click(7, "wordStats", 2));
            Assert.Equal(new[] { 4 }, Click(7, "wordStats", 8));
            // Ages of a day a step
            Assert.Equal(new[] { 1, 5, 6 }, Click(8, "emailsAge", 1));
            Assert.Equal(new[] { 3 }, Click(8, "emailsAge", 3));
            Assert.Equal("1 emails aged between 2 days and 3 days", Field<Label>(Field<EmailsViewer>(m_form, "emailsViewer"), "lblEmails").Text);
        }

        [Fact]
        public void ATopAddressListsItsEmails()
        {
            SelectTab(m_form, 3);
            ListView top = Field<ListView>(Viewer(m_form), "topRecipients");
            Func<string, string, int[]> select = (group, text) =>
            {
                top.Items.Cast<ListViewItem>().First(i => i.Group.Name == group && i.Text == text).Selected = true;
                Application.DoEvents();
                int[] listed = ListedEmails(m_form);
                top.SelectedItems.Clear();
                return listed;
            };
            Assert.Equal(new[] { 1, 5, 6 }, select("groupReceived", "Anna <anna@x.com>"));
            Assert.Equal(new[] { 2, 4 }, select("groupSent", "Anna <anna@x.com>"));
            Assert.Equal(new[] { 4 }, select("groupSent", "bob@x.com"));
        }

        [Fact]
        public void TheSearchBoxNarrowsTheList()
        {
            EmailsViewer viewer = Field<EmailsViewer>(m_form, "emailsViewer");
            Field<TextBox>(viewer, "txtSearch").Text = "bob";
            Call(viewer, "txtSearch_KeyDown", null, new KeyEventArgs(Keys.Enter));
            Assert.Equal(new[] { 3, 4 }, ListedEmails(m_form));
            // A chart click replaces the search
            Assert.Equal(new[] { 1, 2 }, Click(1, "dailyTraffic", 9));
        }

        [Fact]
        public void TheSearchTakesAnUnderscoreLiterally()
        {
            EmailsViewer viewer = Field<EmailsViewer>(m_form, "emailsViewer");
            // "t_1" would match "Subject 1" if the underscore stood for any character
            Field<TextBox>(viewer, "txtSearch").Text = "t_1";
            Call(viewer, "txtSearch_KeyDown", null, new KeyEventArgs(Keys.Enter));
            Assert.Empty(ListedEmails(m_form));
        }

        [Fact]
        public void IncrementsAndUnitsRedrawTheCharts()
        {
            SelectTab(m_form, 6);
            MetricsReportViewer viewer = Viewer(m_form);
            TextBox increment = Field<TextBox>(viewer, "txtReplyStatsIncrement");
            increment.Text = "0";
            Assert.Equal(1, AnswerMessageBoxes(() => Call(viewer, "btnUpdateReplyStats_Click", null, EventArgs.Empty)));
            Assert.Equal(50, Field<Chart>(viewer, "replyStats").Series["Sent"].Points[2].YValues[0]);
            increment.Text = "1";
            Field<ComboBox>(viewer, "cbReplyStatsTimeUnit").SelectedIndex = 1;
            Assert.Equal(0, AnswerMessageBoxes(() => Call(viewer, "btnUpdateReplyStats_Click", null, EventArgs.Empty)));
            // An hour a step: my replies after 30 minutes and after 3 hours 20 minutes
            Assert.Equal(new double[] { 50, 0, 0, 50 }, Field<Chart>(viewer, "replyStats").Series["Sent"].Points.Take(4).Select(p => p.YValues[0]));

            SelectTab(m_form, 8);
            Field<TextBox>(viewer, "txtEmailsAgeIncrement").Text = "x";
            Assert.Equal(1, AnswerMessageBoxes(() => Call(viewer, "btnUpdateEmailsAge_Click", null, EventArgs.Empty)));
            Field<TextBox>(viewer, "txtEmailsAgeIncrement").Text = "1";
            Field<ComboBox>(viewer, "cbEmailsAgeTimeUnit").SelectedIndex = 1;
            Assert.Equal(new double[] { 50, 25, 0 }, Field<Chart>(viewer, "emailsAge").Series[0].Points.Take(3).Select(p => p.YValues[0]));
        }

        [Fact]
        public void DoubleClickingAnEmailOpensItInOutlook()
        {
            NetOffice.OutlookApi.Application.RecordFile = Path.GetTempFileName();
            ListView emails = Field<ListView>(Field<EmailsViewer>(m_form, "emailsViewer"), "emails");
            emails.Items.Cast<ListViewItem>().First(i => (int)i.Tag == 3).Selected = true;
            Call(Field<EmailsViewer>(m_form, "emailsViewer"), "emails_DoubleClick", null, EventArgs.Empty);
            Assert.Equal(new[] { "Display ENTRY3 STORE1" }, File.ReadAllLines(NetOffice.OutlookApi.Application.RecordFile));
        }

        [Fact]
        public unsafe void TheReportIsSavedAsHtmlWithItsCharts()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
            CMetricsReportImpl* pReport = CMetricsReportImpl.Create(m_path, Path.GetTempFileName());
            Assert.True(Viewer(m_form).ExportReportAsHtml(Path.Combine(folder, "report.html"), false, pReport));
            string html = File.ReadAllText(Path.Combine(folder, "report.html"));
            Assert.Contains("Total emails sent: 2<br>Total emails received: 4", html);
            Assert.Contains("<td>Anna &lt;anna@x.com&gt;</td><td style='text-align:right'>3</td>", html);
            foreach (string image in new[] { "traffic", "dailyTraffic", "weeklyTraffic", "conversationStats", "replyStats", "wordStats", "emailsAge" })
            {
                Assert.Contains("<img src=\"" + image + ".png\">", html);
                using (System.Drawing.Image png = System.Drawing.Image.FromFile(Path.Combine(folder, image + ".png")))
                    Assert.Equal(new System.Drawing.Size(942, 470), png.Size);
            }
            pReport->Dispose();
        }

        [Fact]
        public void TheReportIsEmailedWithItsChartsInOutlook()
        {
            NetOffice.OutlookApi.Application.RecordFile = Path.GetTempFileName();
            Call(m_form, "btnEmailReport_Click", null, EventArgs.Empty);
            string[] record = File.ReadAllLines(NetOffice.OutlookApi.Application.RecordFile).Single().Split(' ');
            Assert.Equal(new[] { "Mail", "My", "Metrics" }, new[] { record[0], record[2], record[3] });
            string mail = File.ReadAllText(record[1]);
            string image = mail.Split(new[] { "<img src=\"" }, StringSplitOptions.None)[1].Split('"')[0];
            Assert.True(File.Exists(image));
        }

        [Fact]
        public void TheReportIsSavedAsExcelWhenExcelIsThere()
        {
            const string excel = @"HKEY_LOCAL_MACHINE\Software\Classes\Excel.Application";
            MetricsReportViewer viewer = Viewer(m_form);
            BackgroundWorker worker = new BackgroundWorker { WorkerReportsProgress = true };
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\Classes\Excel.Application", false);
            Assert.Equal("ExcelNotInstalled", Assert.ThrowsAny<Exception>(() => viewer.ExportReportAsExcel(file, worker)).GetType().Name);

            Registry.SetValue(excel + @"\CLSID", "", "{00024500-0000-0000-C000-000000000046}");
            int progress = 0;
            worker.ProgressChanged += (sender, e) => progress = e.ProgressPercentage;
            Assert.True(viewer.PrepareExcelExport());
            viewer.ResetExportProgress();
            viewer.ExportReportAsExcel(file, worker);
            Application.DoEvents();
            Assert.Equal(100, progress);
            using (XLWorkbook book = new XLWorkbook(file))
            {
                Assert.Equal(new[] { "Summary", "Traffic", "Day Hours Traffic", "Week Days Traffic", "Top Recipients", "Top Categories", "Conversation Stats", "Reply Stats", "Word Stats", "Emails Age" },
                    book.Worksheets.Select(s => s.Name));
                Assert.Equal(2, book.Worksheet("Summary").Cell(5, 2).GetValue<int>());
                Assert.Equal("Anna <anna@x.com>", book.Worksheet("Top Recipients").Cell(3, 1).GetString());
                Assert.Equal(2, book.Worksheet("Day Hours Traffic").Cell(10, 2).GetValue<int>());
                Assert.Single(book.Worksheet("Day Hours Traffic").Pictures);
            }
        }
    }
}
