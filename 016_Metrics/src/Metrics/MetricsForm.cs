/*
 * Shows a metrics report held by a native report object in a window split between a chart viewer
 * and, when the report has a database path, an email list, and saves or mails that report. The
 * constructor stores the native pointer and restores window bounds from stored settings; Load
 * passes stats to the report viewer and, if the path is non-empty, builds one EmailsDataSource
 * shared by both viewers. Chart filter changes flow into that source's filter and refresh the
 * email list, and double-clicking an email asks the native report to open it. Excel saving runs on
 * a BackgroundWorker whose completion handler restores the UI and reports errors, while HTML
 * saving and mailing run on the UI thread. Closing writes window placement, viewer settings and
 * the last save type, then disposes the data source and the native report.
 */
#define DEBUG

using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Metrics
{
    /// <summary>
    /// Raised to mark a missing Excel; the completion handler matches this exact type to show its
    /// own message instead of logging.
    /// </summary>
    class ExcelNotInstalled : Exception
    {
        public ExcelNotInstalled()
        {
        }
    }

    public partial class MetricsForm : Form
    {
        /// <summary>
        /// Used for stats, logging, the database path and opening mail items, and disposed by this
        /// form in FormClosed.
        /// </summary>
        unsafe CMetricsReportImpl* m_pReport;
        /// <summary>
        /// Created in Load only when the database path is non-empty and null otherwise, so handlers
        /// that use it first check the path size.
        /// </summary>
        EmailsDataSource m_emailsDataSource;
        private System.Windows.Forms.Button btnExit;
        private System.Windows.Forms.Button btnEmailReport;
        private System.Windows.Forms.Button btnSaveReport;
        private System.Windows.Forms.SaveFileDialog saveFileDialog;
        private System.ComponentModel.BackgroundWorker backgroundExcelExport;
        private System.Windows.Forms.Label lblExportProgress;
        private System.Windows.Forms.ProgressBar exportProgress;
        private System.Windows.Forms.SplitContainer splitContainer;
        private MetricsReportViewer reportViewer;
        private EmailsViewer emailsViewer;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Save filter index, 1 for Excel and 2 for HTML; read in Load, set on each save, and
        /// written back in SaveInterfaceSettings.
        /// </summary>
        int m_lastSaveType;

        /// <summary>
        /// base.Dispose sits in finally so it runs even if disposing the designer components
        /// throws.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
        {
            try
            {
                if (A_0)
                {
                    DisposeComponents();
                }
            }
            finally
            {
                base.Dispose(A_0);
            }
        }

        /// <summary>
        /// The window of one report; it opens where it was closed last.
        /// </summary>
        public unsafe MetricsForm(CMetricsReportImpl* pReport)
        {
            m_pReport = pReport;
            InitializeComponent();

            // A stored width is taken to mean the four bounds were saved together; without it the
            // designer's CenterScreen start position stays.
            if (Utils.GetInterfaceSetting("MetricsFormWidth", null) != null)
            {
                StartPosition = FormStartPosition.Manual;
                Bounds = new System.Drawing.Rectangle((int)Utils.GetInterfaceSetting("MetricsFormLeft", 0), (int)Utils.GetInterfaceSetting("MetricsFormTop", 0),
                    (int)Utils.GetInterfaceSetting("MetricsFormWidth", 0), (int)Utils.GetInterfaceSetting("MetricsFormHeight", 0));
            }
            // Applied after Bounds, so the stored bounds become the size the window returns to
            // when it is restored.
            if ((int)Utils.GetInterfaceSetting("MetricsFormMaximized", 0) == 1)
                WindowState = FormWindowState.Maximized;
        }

        private void DisposeComponents()
        {
            System.ComponentModel.IContainer components = this.components;
            if (components != null) components.Dispose();
        }

        /// <summary>
        /// Besides layout, this wires every handler below: the three buttons, the worker's DoWork,
        /// ProgressChanged and RunWorkerCompleted, the viewer's FilterChanged, the email
        /// double-click, and the form's Load, FormClosing and FormClosed.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MetricsForm));
            this.btnExit = new System.Windows.Forms.Button();
            this.btnEmailReport = new System.Windows.Forms.Button();
            this.btnSaveReport = new System.Windows.Forms.Button();
            this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
            this.backgroundExcelExport = new System.ComponentModel.BackgroundWorker();
            this.lblExportProgress = new System.Windows.Forms.Label();
            this.exportProgress = new System.Windows.Forms.ProgressBar();
            this.splitContainer = new System.Windows.Forms.SplitContainer();
            this.reportViewer = new MetricsReportViewer();
            this.emailsViewer = new EmailsViewer();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).BeginInit();
            this.splitContainer.Panel1.SuspendLayout();
            this.splitContainer.Panel2.SuspendLayout();
            this.splitContainer.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnExit
            // 
            this.btnExit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExit.AutoSize = true;
            this.btnExit.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnExit.Location = new System.Drawing.Point(782, 525);
            this.btnExit.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnExit.MinimumSize = new System.Drawing.Size(92, 0);
            this.btnExit.Name = "btnExit";
            this.btnExit.Size = new System.Drawing.Size(92, 25);
            this.btnExit.TabIndex = 4;
            this.btnExit.Text = "Close";
            this.btnExit.UseVisualStyleBackColor = true;
            this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
            // 
            // btnEmailReport
            // 
            this.btnEmailReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEmailReport.AutoSize = true;
            this.btnEmailReport.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnEmailReport.Location = new System.Drawing.Point(684, 525);
            this.btnEmailReport.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnEmailReport.MinimumSize = new System.Drawing.Size(92, 0);
            this.btnEmailReport.Name = "btnEmailReport";
            this.btnEmailReport.Size = new System.Drawing.Size(92, 25);
            this.btnEmailReport.TabIndex = 6;
            this.btnEmailReport.Text = "Email Report";
            this.btnEmailReport.UseVisualStyleBackColor = true;
            this.btnEmailReport.Click += new System.EventHandler(this.btnEmailReport_Click);
            // 
            // btnSaveReport
            // 
            this.btnSaveReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSaveReport.AutoSize = true;
            this.btnSaveReport.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnSaveReport.Location = new System.Drawing.Point(586, 525);
            this.btnSaveReport.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.btnSaveReport.MinimumSize = new System.Drawing.Size(92, 0);
            this.btnSaveReport.Name = "btnSaveReport";
            this.btnSaveReport.Size = new System.Drawing.Size(92, 25);
            this.btnSaveReport.TabIndex = 7;
            this.btnSaveReport.Text = "Save Report";
            this.btnSaveReport.UseVisualStyleBackColor = true;
            this.btnSaveReport.Click += new System.EventHandler(this.btnSaveReport_Click);
            // 
            // saveFileDialog
            // 
            this.saveFileDialog.DefaultExt = "xlsx";
            this.saveFileDialog.Filter = "Microsoft Excel Worksheet|*.xlsx|HTML file|*.html";
            this.saveFileDialog.Title = "Save report";
            // 
            // backgroundExcelExport
            // 
            this.backgroundExcelExport.WorkerReportsProgress = true;
            this.backgroundExcelExport.DoWork += new System.ComponentModel.DoWorkEventHandler(this.backgroundExcelExport_DoWork);
            this.backgroundExcelExport.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.backgroundExcelExport_ProgressChanged);
            this.backgroundExcelExport.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.backgroundExcelExport_RunWorkerCompleted);
            // 
            // lblExportProgress
            // 
            this.lblExportProgress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblExportProgress.AutoSize = true;
            this.lblExportProgress.Location = new System.Drawing.Point(6, 530);
            this.lblExportProgress.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblExportProgress.Name = "lblExportProgress";
            this.lblExportProgress.Size = new System.Drawing.Size(77, 15);
            this.lblExportProgress.TabIndex = 22;
            this.lblExportProgress.Text = "Saving report";
            this.lblExportProgress.Visible = false;
            // 
            // exportProgress
            // 
            this.exportProgress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.exportProgress.Location = new System.Drawing.Point(88, 530);
            this.exportProgress.Margin = new System.Windows.Forms.Padding(2);
            this.exportProgress.Name = "exportProgress";
            this.exportProgress.Size = new System.Drawing.Size(200, 18);
            this.exportProgress.TabIndex = 23;
            this.exportProgress.Visible = false;
            // 
            // splitContainer
            // 
            this.splitContainer.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer.Location = new System.Drawing.Point(10, 10);
            this.splitContainer.Margin = new System.Windows.Forms.Padding(2);
            this.splitContainer.Name = "splitContainer";
            this.splitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer.Panel1
            // 
            this.splitContainer.Panel1.Controls.Add(this.reportViewer);
            // 
            // splitContainer.Panel2
            // 
            this.splitContainer.Panel2.Controls.Add(this.emailsViewer);
            this.splitContainer.Size = new System.Drawing.Size(864, 509);
            this.splitContainer.SplitterDistance = 375;
            this.splitContainer.SplitterWidth = 3;
            this.splitContainer.TabIndex = 25;
            // 
            // reportViewer
            // 
            this.reportViewer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.reportViewer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.reportViewer.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.reportViewer.Location = new System.Drawing.Point(0, 0);
            this.reportViewer.Margin = new System.Windows.Forms.Padding(2);
            this.reportViewer.Name = "reportViewer";
            this.reportViewer.Size = new System.Drawing.Size(864, 375);
            this.reportViewer.TabIndex = 0;
            this.reportViewer.FilterChanged += new System.EventHandler<MetricsFilterChangedEventArgs>(this.reportViewer_FilterChanged);
            // 
            // emailsViewer
            // 
            this.emailsViewer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.emailsViewer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.emailsViewer.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.emailsViewer.Location = new System.Drawing.Point(0, 0);
            this.emailsViewer.Margin = new System.Windows.Forms.Padding(2);
            this.emailsViewer.Name = "emailsViewer";
            this.emailsViewer.Size = new System.Drawing.Size(864, 131);
            this.emailsViewer.TabIndex = 0;
            this.emailsViewer.EmailDoubleClicked += new System.EventHandler<EmailEventArgs>(this.emailsViewer_EmailDoubleClicked);
            // 
            // MetricsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(884, 561);
            this.Controls.Add(this.splitContainer);
            this.Controls.Add(this.exportProgress);
            this.Controls.Add(this.lblExportProgress);
            this.Controls.Add(this.btnSaveReport);
            this.Controls.Add(this.btnEmailReport);
            this.Controls.Add(this.btnExit);
            this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.MinimumSize = new System.Drawing.Size(600, 450);
            this.Name = "MetricsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "My Metrics";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MetricsForm_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MetricsForm_FormClosed);
            this.Load += new System.EventHandler(this.MetricsForm_Load);
            this.splitContainer.Panel1.ResumeLayout(false);
            this.splitContainer.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).EndInit();
            this.splitContainer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Any exception is swallowed so the rest of FormClosed still disposes the data source and
        /// report; if the viewer's save throws, the save type is not written.
        /// </summary>
        private void SaveInterfaceSettings()
        {
            try
            {
                reportViewer.SaveInterfaceSettings();
                Registry.SetValue(@"HKEY_CURRENT_USER\Software\BeldaTo\BellsAndWhistlesAddin", "MetricsLastSaveType", m_lastSaveType, RegistryValueKind.DWord);
            }
            catch (System.Exception)
            {
            }
        }

        private unsafe void RefreshEmailsList()
        {
            using (msclr.interop.marshal_context marshalContext = new msclr.interop.marshal_context())
            {
                CMetricsReportImpl* pReport = m_pReport;

                try
                {
                    // A failure is logged as message then stack trace and shown in a box but not
                    // rethrown, so Load goes on with an empty list.
                    emailsViewer.RefreshEmails();
                }
                catch (System.Exception e)
                {
                    string message = e.Message;
                    string str = string.Format("Failed to refresh emails list. Error message: {0}", (object)message);
                    pReport->Log(LogLevel.Error, str);
                    pReport = m_pReport;
                    string stackTrace = e.StackTrace;
                    pReport->Log(LogLevel.Error, stackTrace);
                    string caption = "Error";
                    message = e.Message;
                    string text = string.Format("Failed to read emails list.\n\nError message: {0}.", (object)message);
                    MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        /// <summary>
        /// FormClosing has already written the window placement; here the data source is released
        /// before the native report it was built from is disposed.
        /// </summary>
        private unsafe void MetricsForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            SaveInterfaceSettings();
            EmailsDataSource emailsDataSource = m_emailsDataSource;
            if (emailsDataSource != null)
            {
                emailsDataSource.Dispose();
                m_emailsDataSource = (EmailsDataSource) null;
            }
            m_pReport->Dispose();
        }

        private void btnExit_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Saves the report in the chosen type: 1 as an Excel workbook, in the background, 2 as
        /// HTML with the chart images beside it.
        /// </summary>
        private unsafe void btnSaveReport_Click(object sender, EventArgs e)
        {
            // Cancelling the dialog leaves m_lastSaveType unchanged.
            if (saveFileDialog.ShowDialog(this) != DialogResult.OK)
                return;

            m_lastSaveType = saveFileDialog.FilterIndex;
            string file = saveFileDialog.FileName;

            if (m_lastSaveType == 1)
            {
                // Runs on the UI thread before the worker starts; a false result aborts before any
                // UI state changes.
                if (!reportViewer.PrepareExcelExport())
                    return;

                reportViewer.ResetExportProgress();
                Application.UseWaitCursor = true;
                // The button stays disabled until RunWorkerCompleted, which keeps a second
                // RunWorkerAsync from being called while the worker is busy, since that call
                // throws in that state.
                btnSaveReport.Enabled = false;
                exportProgress.Value = 0;
                lblExportProgress.Visible = true;
                exportProgress.Visible = true;
                // The path travels as e.Argument into DoWork and back out as e.Result.
                backgroundExcelExport.RunWorkerAsync(file);
            }
            else
            {
                reportViewer.ExportReportAsHtml(file, false, m_pReport);
            }
        }

        /// <summary>
        /// Exports the HTML report to a folder of its own, with the full paths of its images, and
        /// hands it to Outlook as a new mail.
        /// </summary>
        private unsafe void btnEmailReport_Click(object sender, EventArgs e)
        {
            // The yyyyMMddHHmmssfff stamp gives each export a fresh folder named down to the
            // millisecond.
            string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), string.Format("MetricsReport{0:yyyyMMddHHmmssfff}", DateTime.Now));
            System.IO.Directory.CreateDirectory(folder);
            string file = System.IO.Path.Combine(folder, "MetricsReport.html");

            // The true flag asks for full image paths, since the HTML is copied into a mail body
            // away from its folder; a failed export stops here.
            if (!reportViewer.ExportReportAsHtml(file, true, m_pReport))
                return;

            // The mail is only displayed for the user to edit and send; the using block releases
            // the NetOffice wrapper afterward.
            using (NetOffice.OutlookApi.Application outlook = new NetOffice.OutlookApi.Application())
            {
                NetOffice.OutlookApi.MailItem mail = (NetOffice.OutlookApi.MailItem)outlook.CreateItem(NetOffice.OutlookApi.Enums.OlItemType.olMailItem);
                mail.Subject = Text;
                mail.HTMLBody = System.IO.File.ReadAllText(file);
                mail.Display();
            }
        }

        /// <summary>
        /// Runs on the worker thread, and the worker is passed in so the export can report
        /// progress; any exception surfaces as e.Error, and Result is set only after a completed
        /// export.
        /// </summary>
        private void backgroundExcelExport_DoWork(object sender, DoWorkEventArgs e)
        {
            reportViewer.ExportReportAsExcel((string) e.Argument, backgroundExcelExport);
            e.Result = e.Argument;
        }

        private unsafe void backgroundExcelExport_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // The UI is restored first, whatever the outcome.
            Application.UseWaitCursor = false;
            btnSaveReport.Enabled = true;
            lblExportProgress.Visible = false;
            exportProgress.Visible = false;

            if(e.Error != null)
            {
                System.Type errorType = e.Error.GetType();

                // Types are compared exactly, so subclasses of either type fall to the last
                // branch.
                if (errorType.Equals(typeof(ExcelNotInstalled)))
                {
                    MessageBox.Show("Microsoft Excel is required for saving the metrics report in a Microsoft Excel Worksheet file.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
                else if (errorType.Equals(typeof(COMException)))
                {
                    string translatedMessage;
                    Exception e2 = e.Error;

                    // The innermost exception's message is used unless it is empty, in which case
                    // the outer message is kept; its stack trace is logged either way.
                    while (e2.InnerException != null)
                        e2 = e2.InnerException;

                    if (!string.IsNullOrEmpty(e2.Message))
                        translatedMessage = e2.Message;
                    else
                        translatedMessage = e.Error.Message;

                    string message = string.Format("Unable to save metrics report in Excel: {0}", (object)translatedMessage);
                    m_pReport->Log(LogLevel.Error, message);
                    CMetricsReportImpl* pReport = m_pReport;
                    string stackTrace = e2.StackTrace;
                    pReport->Log(LogLevel.Error, stackTrace);
                    string caption = "Error";
                    string text = string.Format("Unable to save report in Excel format.\n\nError message: {0}.", (object)translatedMessage);
                    MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
                else
                {
                    string message = string.Format("Unable to save metrics report in Excel: {0}", (object)e.Error.Message);
                    m_pReport->Log(LogLevel.Error, message);
                    CMetricsReportImpl* pReport = m_pReport;
                    string stackTrace = e.Error.StackTrace;
                    pReport->Log(LogLevel.Error, stackTrace);
                    string caption = "Error";
                    string text = string.Format("Unable to save report in Excel format.\n\nError message: {0}", (object)e.Error.Message);
                    MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
            else
            {
                // On success the path carried through e.Result is passed to Process.Start.
                Process.Start((string) e.Result);
            }
        }

        private void backgroundExcelExport_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // ProgressChanged is raised on the thread that started the worker, so the bar can be
            // set directly.
            exportProgress.Value = e.ProgressPercentage;
        }

        private unsafe void MetricsForm_Load(object sender, EventArgs e)
        {
            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();

            // A missing stored value defaults to 1, the Excel entry.
            int lastSaveTypeReg = (int)Utils.GetInterfaceSetting("MetricsLastSaveType", 1);
            m_lastSaveType = lastSaveTypeReg;

            // FilterIndex is 1-based over the two entries of the save filter. An out-of-range
            // stored value resets to 1, and m_lastSaveType is reset too so it is written back
            // valid.
            if (lastSaveTypeReg >= 1 && lastSaveTypeReg <= 2)
                saveFileDialog.FilterIndex = lastSaveTypeReg;
            else
            {
                saveFileDialog.FilterIndex = 1;
                m_lastSaveType = 1;
            }

            // The report viewer receives its stats before any email source exists.
            reportViewer.SetMetricsStats(m_pReport->get_stats());

            string dbAbsolutePath;
            CMetricsReportImpl* pReport = m_pReport;

            // With no database path, "N/A" is logged and the email pane is collapsed further down.
            if (pReport->m_dbAbsolutePath.size != 0)
            {
                std.wstring* path = &pReport->m_dbAbsolutePath;
                char* chars = (char*)path;

                // Below a capacity of 8 the characters are read in place from the start of the
                // string struct; from 8 up the first field holds a pointer to them. new string
                // then reads up to the terminating zero.
                if (path->capacity >= 8u)
                    chars = *(char**)path;

                dbAbsolutePath = new string(chars);
            }
            else
                dbAbsolutePath = "N/A";

            string str2 = string.Format("Metrics database {0}", (object)dbAbsolutePath);
            pReport->Log(LogLevel.Info, str2);

            pReport = m_pReport;

            if (pReport->m_dbAbsolutePath.size != 0)
            {
                std.wstring* path = &pReport->m_dbAbsolutePath;
                char* chars = (char*)path;

                if (path->capacity >= 8u)
                    chars = *(char**)path;

                // Both viewers get the same source before the first refresh, so the filters set
                // through reportViewer apply to the list emailsViewer shows.
                m_emailsDataSource = new EmailsDataSource(chars);
                emailsViewer.SetDataSource(m_emailsDataSource);
                reportViewer.SetEmailsDataSource(m_emailsDataSource);
                RefreshEmailsList();
            }
            else
            {
                splitContainer.Panel2Collapsed = true;
            }

            stopwatch.Stop();
            // This call is compiled in because DEBUG is defined at the top of this file, whatever
            // the build configuration.
            Debug.WriteLine("Metrics form loaded in {0} ms", (object)stopwatch.ElapsedMilliseconds);

        }

        private unsafe void reportViewer_FilterChanged(object sender, MetricsFilterChangedEventArgs e)
        {
            // An empty path means m_emailsDataSource was never created.
            if (m_pReport->m_dbAbsolutePath.size == 0)
                return;

            m_emailsDataSource.Filter.ChartFilter = e.Filter;
            // The text filter is cleared so the list reflects only the new chart selection.
            m_emailsDataSource.Filter.TextFilter = null;
            emailsViewer.RefreshEmails();
        }

        private unsafe void emailsViewer_EmailDoubleClicked(object sender, EmailEventArgs e)
        {
            if (m_pReport->m_dbAbsolutePath.size == 0)
                return;

            try
            {
                EmailInfo? emailInfo = m_emailsDataSource.GetEmailInfo(e.EmailID);

                // No info for the ID means nothing is opened and no message is shown.
                if (emailInfo.HasValue)
                {
                    m_pReport->OpenOutlookItem(emailInfo.Value.m_emailEntryID, emailInfo.Value.m_storeEntryID);
                }
            }
            catch (System.Exception ex)
            {
                // Unlike the other error paths, this one only shows a box and logs nothing.
                string caption = "Error";
                string text = string.Format("Unable to open email\n\nError message: {0}", (object)ex.Message);
                MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        private void MetricsForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Integer values are stored as DWORDs; the constructor reads these back and uses the
            // width's presence to switch to manual positioning.
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\BeldaTo\BellsAndWhistlesAddin", "MetricsFormMaximized", this.WindowState == FormWindowState.Maximized ? 1 : 0);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\BeldaTo\BellsAndWhistlesAddin", "MetricsFormLeft", (object) this.Left);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\BeldaTo\BellsAndWhistlesAddin", "MetricsFormTop", (object) this.Top);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\BeldaTo\BellsAndWhistlesAddin", "MetricsFormWidth", (object) this.Width);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\BeldaTo\BellsAndWhistlesAddin", "MetricsFormHeight", (object) this.Height);
        }
    }
}
