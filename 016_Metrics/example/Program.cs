// Plays the part of the Outlook add-in's core for the metrics window: computes the report of a
// mailbox database and shows the window for it.
using System;
using System.IO;
using System.Windows.Forms;
using Metrics;
using Microsoft.Win32;

static class Program
{
    /// <summary>
    /// MetricsExample.exe [database]: without a database ("") the window shows no e-mail list.
    /// </summary>
    [STAThread]
    static unsafe void Main(string[] args)
    {
        string dbPath = args.Length > 0 ? args[0] : "";
        CMetricsReportImpl* pReport = CMetricsReportImpl.Create(dbPath, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "metrics.log"));
        // Excel's registration, as the host machine has it: the report can be saved as a workbook
        Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Classes\Excel.Application\CLSID", "", "{00024500-0000-0000-C000-000000000046}");
        new Initialization();
        Application.Run(new MetricsForm(pReport));
    }
}
