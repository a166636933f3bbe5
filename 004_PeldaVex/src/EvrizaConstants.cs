/*
 * Holds the registry paths, value names, file names and ini section and key names that
 * EvrizaPdfHandler uses to preset evriza.exe's printer output under HKEY_CURRENT_USER and to find
 * its settings files below the local application data folder.
 */
using System;

namespace PeldaVex
{
    /// <summary>
    /// Registry, file and ini names shared with evriza.exe.
    /// </summary>
    public static class EvrizaConstants
    {
        #region Constant values

        public const string EvrizaPDFCreatorKey = @"Software\Evriza PDF Creator (Printer)";
        /// <summary>
        /// Under this key, the value named after the printer holds text such as "winspool,Ne10:",
        /// from which the Excel printer name with its port is built.
        /// </summary>
        public const string EvrizaPrinterPortKey = @"Software\Microsoft\Windows NT\CurrentVersion\Devices";

        public const string EvrizaInstallPathKey = "InstallPath";
        public const string EvrizaLocalAppDataKey = "LocalAppData";
        public const string EvrizaVersionDate = "VersionDate";
        /// <summary>
        /// OutputFile, BypassSaveAs and ViewPDF are the three values backed up before, and restored
        /// after, each evriza.exe action.
        /// </summary>
        public const string EvrizaOutputFileKey = "OutputFile";
        public const string EvrizaBypassSaveAsKey = "BypassSaveAs";

        public const string EvrizaSettingsExt = ".ini";
        public const string EvrizaAppDataFolder = "Evriza";

        public const string EvrizaPrinter = "Evriza PDF Creator (Printer)";
        public const string EvrizaPrinterViewPdf = "ViewPDF";

        /// <summary>
        /// This ini keeps the folder of the last PDF saved, under section SaveAs, key
        /// LastSavedPath.
        /// </summary>
        public const string SaveAsLastFileName = @"ribbon.ini";
        /// <summary>
        /// Same file name as LetterHeadSetFile. GetLetterheadSets reads it as semicolon-delimited
        /// rows.
        /// </summary>
        public const string EvrizaLetterHeadFile = @"evriza_ovldb.txt";

        public const string RibbonIniSection = "SaveAs";
        public const string RibbonIniSaveAsKey = "LastSavedPath";

        public const string ToggleIniSection = "Overlay";

        public const string BuyIniSection = "Product";
        public const string BuyIniKey = "Key";
        public const string ToggleIniKey = "MetofZonder";        

        public const string EvrizaIniBkpName = @"\system32.ini";

        /// <summary>
        /// Used wherever the LocalAppData registry value is empty: %localappdata%, which has no
        /// variable to expand outside Windows.
        /// </summary>
        public static readonly string DefaultLocalAppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);

        public const string LetterHeadSetFile = @"evriza_ovldb.txt";
        /// <summary>
        /// These two match the literal "Run" and "LastSet" that Set and GetLastLetterheadSet pass
        /// to the ini parser.
        /// </summary>
        public const string LastLetterHeadSetSection = @"Run";
        public const string LastLetterHeadSetkey = @"LastSet";
        #endregion

    }
}
