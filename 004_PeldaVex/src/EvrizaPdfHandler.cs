using NetOffice.WordApi;
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using Microsoft.Win32;
using System.Windows.Forms;
using NetOffice.ExcelApi;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic.FileIO;
using WIN=NetOffice.WordApi;
using XLS=NetOffice.ExcelApi;

namespace PeldaVex
{
    /// <summary>
    /// Runs each evriza.exe action between a backup and a restore of three printer values under
    /// HKEY_CURRENT_USER. The backups are instance fields, so overlapping calls on one instance
    /// would overwrite each other's saved values.
    /// </summary>
    public class EvrizaPdfHandler
    {
        #region Member variables

        /// <summary>
        /// Path of the PDF made by the last CreateEvrizaDocument. It is empty until then, and
        /// RestoreEvrizaRegistry deletes the file it names.
        /// </summary>
        private string _strSavedTempFileName;
        /// <summary>
        /// Filled by BackupEvrizaRegistry and written back by RestoreEvrizaRegistry. A value
        /// that is absent at backup time is held as null.
        /// </summary>
        private string _strBkpByPassValue, _strBkpOutputFileValue, _strBkpViewPDFValue;
        private OfficeTypes _officeTypeObj;

        #endregion

        #region Properties

        /// <summary>
        /// Must be a Word or Excel Application matching the office type given to the constructor. A
        /// mismatched object fails the cast, and the document step then returns false.
        /// </summary>
        public object ActiveApplication { get; set; }

        #endregion

        #region Methods

        public EvrizaPdfHandler(OfficeTypes officeType)
        {
            _officeTypeObj = officeType;
            _strSavedTempFileName = string.Empty;
        }

        public void EvrizaEmailHandler(bool bToggleState)
        {   
            //// Backup existing Evriza PDF Creator (Printer) Registry 
            BackupEvrizaRegistry();

            // The backup runs before the try, so the finally always has values to restore. The
            // temp PDF is deleted there only after evriza.exe has exited.
            try
            {
                //// Create evriza document having office addon integration.
                //// Only if this operation is successful, proceed with other steps as below
                if (CreateEvrizaDocument())
                {
                    //// Frame evriza command.
                    string strCommand = @"evriza.exe " + "\"" + _strSavedTempFileName + "\" /e /o " + GetToggleCommand(bToggleState);

                    //// Execute the command
                    ExecuteShellCommand(strCommand);
                }
            }
            finally
            {
                //// Restore the Evriza PDF Creator (Printer) Registry back when task is successfull or else face exception
                RestoreEvrizaRegistry();
            }
        }

        /// <summary>
        /// Like the e-mail action, but with /f. The temp PDF still exists when SaveAsPDFfile copies
        /// it, because the finally deletes it later.
        /// </summary>
        public void EvrizaFolderHandler(bool bToggleState)
        {
            //// Backup existing Evriza PDF Creator (Printer) Registry
            BackupEvrizaRegistry();

            try
            {
                //// Create evriza document having office addon integration.
                //// Only if this operation is successful, proceed with other steps as below
                if (CreateEvrizaDocument())
                {
                    //// Frame evriza command.
                    string strCommand = @"evriza.exe " + "\"" + _strSavedTempFileName + "\" /f /o " + GetToggleCommand(bToggleState);

                    //// Execute the command
                    if (ExecuteShellCommand(strCommand))
                    {
                        //// Save the file as pdf.
                        //// Here a note to user. We need to keep this method within this 'IF' condition otherwise,
                        //// excel could fail to handle and execute with messiness sometimes.
                        SaveAsPDFfile();
                    }
                }
            }
            finally
            {
                //// Restore the Evriza PDF Creator (Printer) Registry back when task is successfull or else face exception
                RestoreEvrizaRegistry();
            }
        }

        /// <summary>
        /// The ini is named after the install folder, e.g. InstallPath "C:\Program Files\Evriza"
        /// gives "&lt;LocalAppData&gt;\Evriza\Evriza.ini". With no InstallPath the name falls
        /// back to "Evriza".
        /// </summary>
        public void SetLastLetterheadSet(string value)
        {
            //// Retrieve the location to .ini file.
            string strEvrizaInstallPath = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaInstallPathKey);
            string strEvrizaLocalAppData = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaLocalAppDataKey);
            if (string.IsNullOrEmpty(strEvrizaLocalAppData))
            {
                strEvrizaLocalAppData = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
            }
            string strEvrizaIni = strEvrizaLocalAppData + @"\" + EvrizaConstants.EvrizaAppDataFolder + @"\" + (string.IsNullOrEmpty(strEvrizaInstallPath) ? EvrizaConstants.EvrizaAppDataFolder : Path.GetFileName(strEvrizaInstallPath)) + EvrizaConstants.EvrizaSettingsExt;
            // Writes only into an existing ini, so a missing file is not created just to hold
            // LastSet.
            if (File.Exists(strEvrizaIni))
            {
                IniFIleParser.IniWriteValue("Run", "LastSet", value, strEvrizaIni);
            }
        }

        /// <summary>
        /// Returns an empty string when the file or the key is missing, because IniReadValue passes
        /// "" as the default.
        /// </summary>
        public string GetLastLetterheadSet() 
        {
            //// Retrieve the location to .ini file.
            string strEvrizaInstallPath = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaInstallPathKey);
            string strEvrizaLocalAppData = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaLocalAppDataKey);
            if (string.IsNullOrEmpty(strEvrizaLocalAppData))
            {
                strEvrizaLocalAppData = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
            }
            string strEvrizaIni = strEvrizaLocalAppData + @"\" + EvrizaConstants.EvrizaAppDataFolder + @"\" + (string.IsNullOrEmpty(strEvrizaInstallPath) ? EvrizaConstants.EvrizaAppDataFolder : Path.GetFileName(strEvrizaInstallPath)) + EvrizaConstants.EvrizaSettingsExt;
            string strLatestSelection = IniFIleParser.IniReadValue("Run", "LastSet", strEvrizaIni);
            return string.IsNullOrEmpty(strLatestSelection) ? string.Empty : strLatestSelection;           
        }

        /// <summary>
        /// Each row is "flag;order;name", and only rows flagged "1" are kept, sorted by order as a
        /// number. For example, rows "1;2;B", "0;1;X", "1;1;A" give ["A","B"]. This path does not
        /// use the install-folder name, unlike the ini path.
        /// </summary>
        public string[] GetLetterheadSets() 
        {
            List<string> lstLetterHeadSet = new List<string>();

            /// Retrieve the location to settings of letter heda set
            string strEvrizaSettingLetterhead = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaLocalAppDataKey);
            if (string.IsNullOrEmpty(strEvrizaSettingLetterhead))
            {
                strEvrizaSettingLetterhead = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
            }
            strEvrizaSettingLetterhead = strEvrizaSettingLetterhead + @"\" + EvrizaConstants.EvrizaAppDataFolder + @"\" + EvrizaConstants.EvrizaLetterHeadFile;
            // A missing file, a row with fewer than three fields, a non-numeric order or a
            // repeated order throws before any name is copied out, so the result is then an empty
            // array.
            try 
            {
                using (TextFieldParser parser = new TextFieldParser(strEvrizaSettingLetterhead))
                {
                    parser.TextFieldType = FieldType.Delimited;
                    parser.SetDelimiters(";");
                    Dictionary<int, string> LetterHeadSet = new Dictionary<int, string>();
                    while (!parser.EndOfData)
                    {
                        //Processing row
                        string[] fields = parser.ReadFields();
                        if (fields[0] == "1")
                        {
                            LetterHeadSet.Add(int.Parse(fields[1]), fields[2]);
                        }
                    }
                    List<int> lstOrderedKeys = LetterHeadSet.Keys.ToList();
                    lstOrderedKeys.Sort();
                    foreach (int key in lstOrderedKeys)
                    {
                        lstLetterHeadSet.Add(LetterHeadSet[key]);
                    }
                    lstOrderedKeys.ToArray();
                    
                }
                return lstLetterHeadSet.ToArray();
            }
            catch (Exception) 
            {
                return lstLetterHeadSet.ToArray();
            }            
        }

        /// <summary>
        /// Same flow with /m, but the save dialog follows whether or not the command started.
        /// </summary>
        public void EvrizaMagicWandHandler(bool bToggleState)
        {
            //// Backup existing Evriza PDF Creator (Printer) Registry
            BackupEvrizaRegistry();

            try
            {
                //// Create evriza document having office addon integration.
                //// Only if this operation is successful, proceed with other steps as below
                if (CreateEvrizaDocument())
                {
                    //// Frame evriza command.
                    string strCommand = @"evriza.exe " + "\"" + _strSavedTempFileName + "\" /m /o " + GetToggleCommand(bToggleState);

                    //// Execute the command
                    ExecuteShellCommand(strCommand);

                    // This runs without checking ExecuteShellCommand's result, unlike the folder
                    // action.
                    SaveAsPDFfile();
                }
            }
            finally
            {
                //// Restore the Evriza PDF Creator (Printer) Registry back when task is successfull or else face exception
                RestoreEvrizaRegistry();
            }
        }

        /// <summary>
        /// Same flow with /p; the temp PDF is deleted once the print tool exits.
        /// </summary>
        public void EvrizaPrintHandler(bool bToggleState)
        {
            //// Backup existing Evriza PDF Creator (Printer) Registry
            BackupEvrizaRegistry();

            try
            {
                //// Create evriza document having office addon integration.
                //// Only if this operation is successful, proceed with other steps as below
                if (CreateEvrizaDocument())
                {                   
                    //// Frame evriza command.
                    string strCommand = @"evriza.exe " + "\"" + _strSavedTempFileName + "\" /p /o " + GetToggleCommand(bToggleState);

                    //// Execute the command
                    ExecuteShellCommand(strCommand);
                }
            }
            finally
            {
                //// Restore the Evriza PDF Creator (Printer) Registry back when task is successfull or else face exception
                RestoreEvrizaRegistry();
            }

        }

        /// <summary>
        /// No document is printed here. The leading space in " /s" is removed by the Trim in
        /// ExecuteShellCommand, so the arguments are "/s".
        /// </summary>
        public void EvrizaSettingsHandler()
        {
            //// Backup existing Evriza PDF Creator (Printer) Registry
            BackupEvrizaRegistry();

            try
            {
                //// Frame evriza command.
                string strCommand = @"evriza.exe " + " /s";

                //// Execute the command
                ExecuteShellCommand(strCommand);
            }
            finally
            {
                //// Restore the Evriza PDF Creator (Printer) Registry back when task is successfull or else face exception
                RestoreEvrizaRegistry();
            }

        }

        /// <summary>
        /// Opens the FAQ through evriza.exe; no document is created.
        /// </summary>
        public void EvrizaHelpsHandler()
        {
            //// Backup existing Evriza PDF Creator (Printer) Registry
            BackupEvrizaRegistry();

            try
            {
                //// Frame evriza command.
                string strCommand = @"evriza.exe /faq-ribbon";

                //// Execute the command
                ExecuteShellCommand(strCommand);
            }
            finally
            {
                //// Restore the Evriza PDF Creator (Printer) Registry back when task is successfull or else face exception
                RestoreEvrizaRegistry();
            }
        }

        /// <summary>
        /// Starts evriza.exe with /buy; no document is created.
        /// </summary>
        public void EvrizaBuyHandler()
        {
            //// Backup existing Evriza PDF Creator (Printer) Registry
            BackupEvrizaRegistry();

            try
            {
                //// Frame evriza command.
                string strCommand = @"evriza.exe /buy";

                //// Execute the command
                ExecuteShellCommand(strCommand);
            }
            finally
            {
                //// Restore the Evriza PDF Creator (Printer) Registry back when task is successfull or else face exception
                RestoreEvrizaRegistry();
            }
        }

        /// <summary>
        /// Prints the active document or workbook to the Evriza printer after presetting its
        /// output path in the registry. Returns true only if the PDF exists afterwards, and any
        /// exception gives false.
        /// </summary>
        private bool CreateEvrizaDocument()
        {
            try
            {
                if (ActiveApplication != null)
                {
                    if (_officeTypeObj == OfficeTypes.Word)
                    {
                        // We lose active document when opening up a dialog.
                        NetOffice.WordApi.Application wordApplication = ((NetOffice.WordApi.Application)ActiveApplication).Application;

                        // BypassSaveAs, OutputFile and ViewPDF are written before PrintOut so they
                        // are in place when the printer runs. Each handler's finally puts the
                        // backups back.
                        RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaBypassSaveAsKey, "1");

                        //// Retrieve the local application data location
                        string strLocalAppData = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaLocalAppDataKey);
                        if (string.IsNullOrEmpty(strLocalAppData))
                        {
                            strLocalAppData = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
                        }

                        // "Report.docx" becomes "Report.pdf". Documents with the same name share
                        // one temp path, which is why a stale copy is deleted first.
                        string strTempFileName = Path.GetFileNameWithoutExtension(wordApplication.ActiveDocument.FullName);
                        if (string.IsNullOrEmpty(strTempFileName))
                        {
                            strTempFileName = wordApplication.ActiveDocument.FullName + ".pdf";
                        }
                        else
                        {
                            strTempFileName += ".pdf";
                        }
                       
                        // E.g. "%localappdata%\temp\Report.pdf" when no LocalAppData value is set.
                        // This is not under the Evriza folder.
                        strLocalAppData += @"\temp\" + strTempFileName;
                        _strSavedTempFileName = strLocalAppData;

                        // Removing an old file makes the final File.Exists reflect only this
                        // print.
                        if (File.Exists(_strSavedTempFileName))
                        {
                            File.Delete(_strSavedTempFileName);
                        }

                        RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaOutputFileKey, strLocalAppData);
                        RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaPrinterViewPdf, "0");


                        // The user's printer is switched back after the job. With Background
                        // false, PrintOut returns only when Word has finished printing.
                        string strActivePrinter = wordApplication.ActivePrinter;

                        try
                        {
                            wordApplication.ActivePrinter = EvrizaConstants.EvrizaPrinter;
                            wordApplication.PrintOut(false);
                        }
                        finally
                        {
                            wordApplication.ActivePrinter = strActivePrinter;
                        }

                    }
                    else if (_officeTypeObj == OfficeTypes.Excel)
                    {
                        // We lose active document when opening up a dialog.
                        NetOffice.ExcelApi.Application excelApplication = ((NetOffice.ExcelApi.Application)ActiveApplication).Application;

                        RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaBypassSaveAsKey, "1");

                        //// Retrieve the local application data location
                        string strLocalAppData = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaLocalAppDataKey);
                        if (string.IsNullOrEmpty(strLocalAppData))
                        {
                            strLocalAppData = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
                        }

                        string strTempFileName = Path.GetFileNameWithoutExtension(excelApplication.ActiveWorkbook.FullName);
                        if (string.IsNullOrEmpty(strTempFileName))
                        {
                            strTempFileName = excelApplication.ActiveWorkbook.FullName + ".pdf";
                        }
                        else
                        {
                            strTempFileName += ".pdf";
                        }

                        strLocalAppData += @"\temp\" + strTempFileName;
                        _strSavedTempFileName = strLocalAppData;

                        if (File.Exists(_strSavedTempFileName))
                        {
                            File.Delete(_strSavedTempFileName);
                        }

                        RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaOutputFileKey, strLocalAppData);
                        RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaPrinterViewPdf, "0");

                        // Excel's ActivePrinter takes the name with its port, e.g. "Evriza PDF
                        // Creator (Printer) on Ne10:". Without a Devices entry nothing is printed,
                        // and the method returns false.
                        string strPrinterName = GetEvrizaPrinterName();
                        if (!string.IsNullOrEmpty(strPrinterName))
                        {
                            string strActivePrinter = string.Empty;
                            // If the current printer cannot be read, it stays empty and is not
                            // restored later.
                            try
                            {
                                strActivePrinter = excelApplication.ActivePrinter;
                            }
                            catch (Exception)
                            {

                            }
                            
                            // First try switching ActivePrinter; if that throws, pass the printer
                            // as PrintOut's fifth argument, ActivePrinter, instead.
                            bool bRedirected = false;
                            try
                            {
                                excelApplication.ActivePrinter = strPrinterName;
                                excelApplication.ActiveWorkbook.PrintOut();
                                bRedirected = true;
                            }
                            catch (Exception)
                            {
                                bRedirected = false;
                            }

                            try
                            {
                                if (!bRedirected)
                                {
                                    excelApplication.ActiveWorkbook.PrintOut(Type.Missing, Type.Missing, Type.Missing, Type.Missing, strPrinterName);
                                }
                            }
                            catch (Exception)
                            {
                            }
                                                
                            // Each restore step is isolated so a failure here does not turn a
                            // finished print into false.
                            try
                            {
                                if (!string.IsNullOrEmpty(strActivePrinter))
                                {
                                    excelApplication.ActivePrinter = strActivePrinter;
                                }
                            }
                            catch (Exception)
                            {

                            }
                        }                        
                        
                    }
                }
            }
            catch (Exception)
            {
                // E.g. no active document; no command is then started.
                return false;
            }
    
            //// Return file exists
            return File.Exists(_strSavedTempFileName) ? true : false;
        }

        /// <summary>
        /// Must run before CreateEvrizaDocument overwrites these three values.
        /// </summary>
        private void BackupEvrizaRegistry()
        {
            //// Backed up the values
            _strBkpByPassValue = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaBypassSaveAsKey);
            _strBkpOutputFileValue = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaOutputFileKey);
            _strBkpViewPDFValue = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaPrinterViewPdf);            
        }

        /// <summary>
        /// Runs in each handler's finally, after evriza.exe has exited, so the tool has finished
        /// with the temp PDF before it is deleted.
        /// </summary>
        private void RestoreEvrizaRegistry()
        {
            //// Restored the values
            RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaBypassSaveAsKey, _strBkpByPassValue);
            RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaOutputFileKey, _strBkpOutputFileValue);
            RegistryHelper.WriteValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaPrinterViewPdf, _strBkpViewPDFValue);

            if (File.Exists(_strSavedTempFileName))
            {
                File.Delete(_strSavedTempFileName);
            }
        }

        /// <summary>
        /// Splits at the first space. "evriza.exe \"C:\t\a b.pdf\" /e /o /a+" starts
        /// "&lt;InstallPath&gt;\fabreasy.exe" with the arguments "\"C:\t\a b.pdf\" /e /o /a+". True
        /// means the process ran, since the exit code is not read. False means InstallPath is
        /// missing or the start failed.
        /// </summary>
        private bool ExecuteShellCommand(string strCommand)
        {
            try
            {
                string strTmpFolderPath = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaInstallPathKey);
                if (!string.IsNullOrEmpty(strTmpFolderPath))
                {
                    //// Start the executable directly so that no value is interpreted by a command shell
                    int iSeparator = strCommand.IndexOf(' ');
                    string strExecutable = iSeparator < 0 ? strCommand : strCommand.Substring(0, iSeparator);
                    string strArguments = iSeparator < 0 ? string.Empty : strCommand.Substring(iSeparator + 1).Trim();
                    ProcessStartInfo startCommand = new ProcessStartInfo(Path.Combine(strTmpFolderPath, strExecutable), strArguments);
                    startCommand.RedirectStandardOutput = false;
                    startCommand.UseShellExecute = false;
                    startCommand.WorkingDirectory = strTmpFolderPath;
                    startCommand.WindowStyle = ProcessWindowStyle.Hidden;
                    startCommand.CreateNoWindow = true;
                    using (Process killCommand = new Process())
                    {
                        killCommand.StartInfo = startCommand;
                        killCommand.Start();
                        // Blocks the calling thread until evriza.exe exits. The restore in the
                        // caller's finally depends on this wait.
                        killCommand.WaitForExit();
                    }
                    return true;
                }
                else
                {
                    MessageBox.Show("Error in reading Evriza PDF Creator (Printer) Registry values");
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        private string GetToggleCommand(bool bToggleState)
        {
            // false gives "/a-", true gives "/a+".
            return (bToggleState == false) ? "/a-" : "/a+";
        }

        /// <summary>
        /// Offers a copy of the temp PDF. The dialog starts in the folder saved under [SaveAs]
        /// LastSavedPath in ribbon.ini, or in Documents when that ini is missing. An ini without
        /// the key leaves InitialDirectory empty. All errors are swallowed.
        /// </summary>
        private void SaveAsPDFfile()
        {
            try
            {

                string strIniFile = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPDFCreatorKey, EvrizaConstants.EvrizaLocalAppDataKey);
                if (string.IsNullOrEmpty(strIniFile))
                {
                    strIniFile = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
                }
                strIniFile += @"\" + EvrizaConstants.EvrizaAppDataFolder + @"\" + EvrizaConstants.SaveAsLastFileName;
               
                //// Get personal path
                string strPersonalPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);                
                if (File.Exists(strIniFile))
                {
                    strPersonalPath = IniFIleParser.IniReadValue(EvrizaConstants.RibbonIniSection, EvrizaConstants.RibbonIniSaveAsKey, strIniFile);
                }
                using (SaveFileDialog saveFileDialog1 = new SaveFileDialog())
                {
                    saveFileDialog1.Filter = "pdf Files (*.pdf)|*.pdf";
                    saveFileDialog1.FilterIndex = 1;
                    saveFileDialog1.InitialDirectory = strPersonalPath;
                    saveFileDialog1.FileName = Path.GetFileName(_strSavedTempFileName);
                    if (saveFileDialog1.ShowDialog() == DialogResult.OK)
                    {
                        strPersonalPath = saveFileDialog1.FileName;
                        // Copied, not moved, because the temp file is deleted by the restore. An
                        // existing target is overwritten.
                        File.Copy(_strSavedTempFileName, strPersonalPath, true);

                        IniFIleParser.IniWriteValue(EvrizaConstants.RibbonIniSection, EvrizaConstants.RibbonIniSaveAsKey, Path.GetDirectoryName(strPersonalPath), strIniFile);
                    }
                }
            }
            catch (Exception)
            {

            }           
        }

        /// <summary>
        /// The Devices value "winspool,Ne10:" gives "Evriza PDF Creator (Printer) on Ne10:". A
        /// value with no NeNN: port leaves the name ending in " on ". Returns empty when the
        /// printer has no entry.
        /// </summary>
        private string GetEvrizaPrinterName()
        {
            string strPrinterPorts = RegistryHelper.ReadValue<string>(Registry.CurrentUser, EvrizaConstants.EvrizaPrinterPortKey, EvrizaConstants.EvrizaPrinter);
            if (!string.IsNullOrEmpty(strPrinterPorts))
            {
                // Takes the first match, case-insensitive, including the colon.
                Regex RegPattern = new Regex(@"(Ne\d+:)", RegexOptions.IgnoreCase);
                string strPrinterPort = RegPattern.Match(strPrinterPorts, 0).Value;
                return EvrizaConstants.EvrizaPrinter + " on " + strPrinterPort;
            }
            else
            {
                return string.Empty;
            }

            // Sample Registry for 'Printer Port' key is as follows,
            /*
             * Registry Editor Version 5.00

                [HKEY_CURRENT_USER\Software\Microsoft\Windows NT\CurrentVersion\Devices]
                "Evriza PDF Creator (Printer)"="winspool,Ne10:"
             **/            
        }
        #endregion
    }
}
