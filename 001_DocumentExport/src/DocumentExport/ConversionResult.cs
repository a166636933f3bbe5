/*
 * Status codes returned by DocumentConverter; its methods use Success, OpenFailed, SaveFailed,
 * UnsupportedFormat and PageLimitExceeded.
 */
using CommandLine;
using NetOffice;
using System.Drawing.Imaging;
using System.Drawing.Printing;


namespace DocumentExport
{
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
        /// <summary>
        /// From otherEx on, the numbers 1 to 11 repeat, so each of these names equals a member
        /// above; fileNotExist equals Aborted.
        /// </summary>
        otherEx = 1,
        officeNotExist = 2,
        noPermission = 3,
        configFileNotExist = 4,
        printerListNotExist = 5,
        wrongFileType = 6,
        fileNotRight = 7,
        fileNeedPassword = 8,
        fileTypeNotRight = 9,
        printerDriverError = 10,
        fileNotExist = 11,
    }
}
