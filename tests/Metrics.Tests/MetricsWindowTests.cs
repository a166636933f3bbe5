using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Xunit;
using static Metrics.Tests.MailboxDatabase;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Metrics.Tests
{
    public class MetricsWindowTests : WindowTest
    {
        double[] Values(string chart, string series)
        {
            return Field<Chart>(Viewer(m_form), chart).Series[series].Points.Select(p => p.YValues[0]).ToArray();
        }

        [Fact]
        public unsafe void StatisticsAreComputedFromTheDatabase()
        {
            CMetricsReportImpl* pReport = CMetricsReportImpl.Create(m_path, Path.GetTempFileName());
            CMetricsStats* s = pReport->get_stats();
            Assert.Equal(new[] { Unix(Dates[0]), Unix(Dates[5]) }, new long[] { s->m_firstEmailDate, s->m_lastEmailDate });
            Assert.Equal(new[] { 1, 1, 2, 1, 1 }, new[] { s->m_sentPerHour[9], s->m_sentPerHour[23], s->m_receivedPerHour[8], s->m_receivedPerHour[9], s->m_receivedPerHour[14] });
            Assert.Equal(2, Enumerable.Range(0, 24).Sum(h => s->m_sentPerHour[h]));
            Assert.Equal(new[] { 1, 1, 3, 1 }, new[] { s->m_sentPerWeekday[0], s->m_sentPerWeekday[1], s->m_receivedPerWeekday[1], s->m_receivedPerWeekday[2] });
            Assert.Equal(new[] { 4, 2, 8, 2 }, new[] { s->m_totalReceived, s->m_totalSent, s->m_days, s->m_weeks });
            Assert.Equal(new[] { 1, 1, 1, 3, 6 }, new[] { s->m_conversationLengths[0], s->m_conversationLengths[1], s->m_conversationLengths[2], s->m_conversations, s->m_conversationEmails });
            Assert.Equal(new[] { 0, 0, 1, 0, 0, 0, 0, 1 }, Enumerable.Range(0, 8).Select(i => s->m_sentWords[i]).ToArray());
            Assert.Equal(new[] { 1, 2, 0, 0, 0, 1, 0, 0 }, Enumerable.Range(0, 8).Select(i => s->m_receivedWords[i]).ToArray());
            Assert.Equal(new[] { 30, 200, 90 }, new[] { ((int*)s->m_replySent)[0], ((int*)s->m_replySent)[1], ((int*)s->m_replyReceived)[0] });
            Assert.Equal(new[] { 2, 1 }, new[] { *CMetricsReportImpl.Count(&s->m_replySent), *CMetricsReportImpl.Count(&s->m_replyReceived) });
            Assert.Equal((Dates[5].Date.AddHours(8) - Dates[0].Date.AddHours(9)).TotalHours + 1, s->m_trafficCount);
            Assert.Equal("Folders: Inbox, Sent Items", std.wstring.Read(&s->m_filters));
            pReport->Dispose();
        }

        [Fact]
        public void TrafficShowsEachDay()
        {
            Assert.Equal(new double[] { 1, 1, 0, 0, 0, 0, 0, 2 }, Values("traffic", "Received"));
            Assert.Equal(new double[] { 1, 0, 0, 0, 0, 0, 1, 0 }, Values("traffic", "Sent"));
        }

        [Fact]
        public void DailyTrafficShowsEachHour()
        {
            SelectTab(m_form, 1);
            Assert.Equal(new double[] { 2, 1, 1 }, new[] { 8, 9, 14 }.Select(h => Values("dailyTraffic", "Received")[h]));
            Assert.Equal(4, Values("dailyTraffic", "Received").Sum());
            Assert.Equal("Average emails sent per day: 0.25     Average emails received per day: 0.50", Field<Chart>(Viewer(m_form), "dailyTraffic").Titles["dailyAverages"].Text);
        }

        [Fact]
        public void WeeklyTrafficShowsEachWeekday()
        {
            SelectTab(m_form, 2);
            Assert.Equal(new double[] { 0, 3, 1, 0, 0, 0, 0 }, Values("weeklyTraffic", "Received"));
            Assert.Equal(new double[] { 1, 1, 0, 0, 0, 0, 0 }, Values("weeklyTraffic", "Sent"));
            Assert.Equal("Average emails sent per week: 1.00     Average emails received per week: 2.00", Field<Chart>(Viewer(m_form), "weeklyTraffic").Titles["averages"].Text);
        }

        [Fact]
        public void TopAddressesListBothDirections()
        {
            SelectTab(m_form, 3);
            var items = Field<ListView>(Viewer(m_form), "topRecipients").Items.Cast<ListViewItem>().Select(i => i.Group.Name + " " + i.Text + " " + i.SubItems[1].Text);
            Assert.Equal(new[] { "groupReceived Anna <anna@x.com> 3", "groupReceived bob@x.com 1", "groupSent Anna <anna@x.com> 2", "groupSent bob@x.com 1" }, items);
        }

        [Fact]
        public void TopCategoriesListEachCategory()
        {
            SelectTab(m_form, 4);
            var items = Field<ListView>(Viewer(m_form), "topCategories").Items.Cast<ListViewItem>().Select(i => i.Text + " " + i.SubItems[1].Text);
            Assert.Equal(new[] { "Work 2", "Travel 1" }, items);
        }

        [Fact]
        public void ConversationStatsShowEachLength()
        {
            SelectTab(m_form, 5);
            Chart chart = Field<Chart>(Viewer(m_form), "conversationStats");
            Assert.Equal(new double[] { 1, 2, 3 }, chart.Series[0].Points.Select(p => p.XValue));
            Assert.Equal(new double[] { 1, 1, 1 }, chart.Series[0].Points.Select(p => p.YValues[0]));
            Assert.Equal("Average conversation length: 2.00", chart.Titles["average"].Text);
        }

        [Fact]
        public void ReplyStatsShowTheShareOfEachIncrement()
        {
            SelectTab(m_form, 6);
            // 15 minutes a step, of the replied conversations: my replies after 30 and 200 minutes
            Assert.Equal(new double[] { 0, 0, 50, 0, 0, 0, 0, 0, 0, 50 }, Values("replyStats", "Sent"));
            Assert.Equal(new double[] { 0, 0, 0, 0, 0, 0, 100, 0, 0, 0 }, Values("replyStats", "Received"));
        }

        [Fact]
        public void WordStatsShowTheShareOfEachBucket()
        {
            SelectTab(m_form, 7);
            Assert.Equal(new double[] { 25, 50, 0, 0, 0, 25, 0, 0 }, Values("wordStats", "Received"));
            Assert.Equal(new double[] { 0, 0, 50, 0, 0, 0, 0, 50 }, Values("wordStats", "Sent"));
        }

        [Fact]
        public void EmailsAgeShowsTheShareOfEachDay()
        {
            SelectTab(m_form, 8);
            Assert.Equal(new double[] { 75, 0, 25, 0, 0, 0, 0, 0, 0, 0 }, Values("emailsAge", "emailsAge"));
        }

        [Fact]
        public void WithoutDatabaseTheEmailListIsHidden()
        {
            MetricsForm form = Open("");
            Assert.True(Field<SplitContainer>(form, "splitContainer").Panel2Collapsed);
            Assert.False(Field<SplitContainer>(m_form, "splitContainer").Panel2Collapsed);
            form.Close();
        }

        [Fact]
        public void SettingsSavedOnCloseComeBackAtTheNextStart()
        {
            SelectTab(m_form, 6);
            SelectTab(m_form, 8);
            MetricsReportViewer viewer = Viewer(m_form);
            Field<ComboBox>(viewer, "cbTrafficTimeUnit").SelectedIndex = 2;
            Field<ComboBox>(viewer, "cbReplyStatsTimeUnit").SelectedIndex = 1;
            Field<TextBox>(viewer, "txtReplyStatsIncrement").Text = "2";
            Field<TextBox>(viewer, "txtEmailsAgeIncrement").Text = "3";
            m_form.Bounds = new System.Drawing.Rectangle(40, 30, 700, 500);
            m_form.Close();

            MetricsForm form = Open(m_path);
            viewer = Viewer(form);
            SelectTab(form, 6);
            SelectTab(form, 8);
            Assert.Equal(new[] { 2, 1 }, new[] { Field<ComboBox>(viewer, "cbTrafficTimeUnit").SelectedIndex, Field<ComboBox>(viewer, "cbReplyStatsTimeUnit").SelectedIndex });
            Assert.Equal(new[] { "2", "3" }, new[] { Field<TextBox>(viewer, "txtReplyStatsIncrement").Text, Field<TextBox>(viewer, "txtEmailsAgeIncrement").Text });
            Assert.Equal(new System.Drawing.Size(700, 500), form.Size);
            form.Close();
        }
    }
}
