using System;
using System.Text;
using System.Windows.Forms;

namespace Metrics
{
    /// <summary>
    /// Lists the e-mails of the data source under its current filter, with a search box that sets
    /// the text filter.
    /// </summary>
    public class EmailsViewer : UserControl
    {
        EmailsDataSource m_dataSource;
        Label lblEmails;
        TextBox txtSearch;
        ListView emails;

        public event EventHandler<EmailEventArgs> EmailDoubleClicked;

        public EmailsViewer()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.lblEmails = new Label();
            this.txtSearch = new TextBox();
            this.emails = new ListView();
            this.SuspendLayout();
            this.lblEmails.AutoEllipsis = true;
            this.lblEmails.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblEmails.Location = new System.Drawing.Point(0, 4);
            this.lblEmails.Name = "lblEmails";
            this.lblEmails.Size = new System.Drawing.Size(640, 18);
            this.lblEmails.Text = "Emails";
            this.txtSearch.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.txtSearch.Location = new System.Drawing.Point(664, 0);
            this.txtSearch.Name = "txtSearch";
            this.txtSearch.Size = new System.Drawing.Size(200, 23);
            this.txtSearch.KeyDown += new KeyEventHandler(this.txtSearch_KeyDown);
            this.emails.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.emails.FullRowSelect = true;
            this.emails.Location = new System.Drawing.Point(0, 26);
            this.emails.MultiSelect = false;
            this.emails.Name = "emails";
            this.emails.Size = new System.Drawing.Size(864, 105);
            this.emails.View = View.Details;
            this.emails.DoubleClick += new EventHandler(this.emails_DoubleClick);
            this.Controls.Add(this.lblEmails);
            this.Controls.Add(this.txtSearch);
            this.Controls.Add(this.emails);
            this.Name = "EmailsViewer";
            this.Size = new System.Drawing.Size(864, 131);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        public void SetDataSource(EmailsDataSource dataSource)
        {
            m_dataSource = dataSource;
        }

        /// <summary>
        /// Runs the data source's query again and shows its rows; the optional column is the one
        /// the chart filter names.
        /// </summary>
        public void RefreshEmails()
        {
            m_dataSource.Refresh();
            EmailDataResult result = m_dataSource.GetData();
            EmailsFilter chartFilter = m_dataSource.Filter.ChartFilter;
            string optionalColumn = chartFilter != null ? chartFilter.GetOptionalColumnName() : null;

            emails.BeginUpdate();
            emails.Items.Clear();
            emails.Columns.Clear();
            emails.Columns.Add("Subject", 250);
            emails.Columns.Add("Date", 130);
            emails.Columns.Add("Sender", 180);
            emails.Columns.Add("Recipients", 180);
            emails.Columns.Add("Folder", 100);
            if (optionalColumn != null)
                emails.Columns.Add(optionalColumn, 80);

            string[] cells = new string[emails.Columns.Count];
            for (int i = 0; i < result.m_count; i++)
            {
                result.m_data[i].CopyToArray(cells, chartFilter);
                ListViewItem item = new ListViewItem(cells);
                item.Tag = result.m_data[i].m_emailID;
                emails.Items.Add(item);
            }
            emails.EndUpdate();

            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("{0} emails", result.m_count);
            m_dataSource.Filter.AddFilterDesc(sb);
            lblEmails.Text = sb.ToString();
        }

        private void txtSearch_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode != Keys.Enter || m_dataSource == null)
                return;
            e.SuppressKeyPress = true;
            m_dataSource.Filter.TextFilter = txtSearch.Text.Length > 0 ? new TextFilter(txtSearch.Text) : null;
            RefreshEmails();
        }

        private void emails_DoubleClick(object sender, EventArgs e)
        {
            if (emails.SelectedItems.Count == 1)
                EmailDoubleClicked?.Invoke(this, new EmailEventArgs((int)emails.SelectedItems[0].Tag));
        }
    }
}
