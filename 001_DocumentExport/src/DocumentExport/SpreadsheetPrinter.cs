using NetOffice.ExcelApi;
using NetOffice.ExcelApi.Enums;
using Resources;
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.IO;

namespace DocumentExport
{
    /// <summary>
    /// Drives Excel through NetOffice to print a workbook from an INI config, export it to PDF or
    /// list its sheet names; every outcome is reported as a ConversionResult.
    /// </summary>
    class SpreadsheetPrinter
    {
        /// <summary>
        /// Opens the workbook read-only with the password and runs the job on it; a failed open
        /// gives openFailed, a failed job otherEx. Excel is closed either way.
        /// </summary>
        static ConversionResult WithWorkbook(string path, string password, ConversionResult openFailed, Action<Workbook> job)
        {
            Application _application = null;
            Workbook tmpWorkbook = null;
            try
            {
                _application = new Application();
                _application.Visible = false;
                try
                {
                    tmpWorkbook = _application.Workbooks.Open(path, ReadOnly: true, Password: password);
                }
                catch (Exception)
                {
                    return openFailed;
                }
                job(tmpWorkbook);
                return ConversionResult.Success;
            }
            catch (Exception)
            {
                return ConversionResult.otherEx;
            }
            finally
            {
                if (tmpWorkbook != null)
                {
                    tmpWorkbook.Close(false);
                }
                if (_application != null)
                {
                    _application.Quit();
                }
            }
        }

        /// <summary>
        /// Prints the workbook named in the config with its password, copies and collation to the
        /// queue, or to the output file when printing to file; duplex is set on the queue as for
        /// presentations.
        /// </summary>
        public static ConversionResult batchPrintExcel(string configpath, PrinterSettings ps, string printqueue)
        {
            string file2Print = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText16());
            string password = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText17());
            string fileextension = Path.GetExtension(file2Print).ToLower();
            if (fileextension != StringTable.LookupText18() && fileextension != StringTable.LookupText19())
            {
                return ConversionResult.fileTypeNotRight;
            }
            bool printToFile = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText21()) == StringTable.LookupText22();
            string outputpath = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText20());
            string numOfCopys = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText24());
            string collateCopys = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText27());
            string signalDoubleSide = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText28());
            return WithWorkbook(file2Print, password, ConversionResult.fileNotRight, workbook =>
            {
                if (ps.CanDuplex && !printToFile)
                {
                    string keyPrinterStatus;
                    new DuplexHelper().setDoubleSide(printqueue, Int32.Parse(signalDoubleSide), out keyPrinterStatus);
                }
                workbook.PrintOut(Copies: Int32.Parse(numOfCopys), ActivePrinter: printqueue, PrintToFile: printToFile,
                    Collate: collateCopys != StringTable.LookupText54(), PrToFileName: printToFile ? outputpath : null);
            });
        }

        /// <summary>
        /// Exports the workbook to PDF; exportMode 1, the export, is the only mode.
        /// </summary>
        public static ConversionResult batchPrintExcel(string file2Export, string outfilepath, int exportMode, string password)
        {
            return WithWorkbook(file2Export, password, ConversionResult.otherEx, workbook => workbook.ExportAsFixedFormat(XlFixedFormatType.xlTypePDF, outfilepath));
        }

        /// <summary>
        /// Adds the workbook's sheet names, in order, to sheetNames.
        /// </summary>
        public static ConversionResult batchPrintExcel(string file2Read, ref List<string> sheetNames)
        {
            List<string> names = sheetNames;
            return WithWorkbook(file2Read, null, ConversionResult.fileNotRight, workbook =>
            {
                foreach (Worksheet sheet in workbook.Sheets)
                {
                    names.Add(sheet.Name);
                }
            });
        }
    }
}
