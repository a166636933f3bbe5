using CommandLine;
using NetOffice;
using PdfiumViewer;
using System.Drawing.Imaging;
using System.Drawing.Printing;


namespace DocumentExport
{
    /// <summary>
    /// Result codes returned by the export and print operations; the numeric values are fixed.
    /// </summary>
    enum ConversionResult
    {
        Success = 0,
        NotFound = 1,
        AccessDenied = 2,
        Timeout = 3,
        Canceled = 4,
        PageLimitExceeded = 5,
        Failed = 6,
        SaveFailed = 7,
        OpenFailed = 8,
        UnsupportedFormat = 9,
        Unspecified = 10,
        Aborted = 11,
        Deferred = 12,
    }
}
