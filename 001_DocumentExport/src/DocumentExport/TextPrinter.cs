using NetOffice.WordApi;
using NetOffice.WordApi.Enums;
using Resources;
using System;
using System.IO;

namespace DocumentExport
{
    /// <summary>
    /// Prints a text file named in the INI config through the word processor.
    /// </summary>
    class TextPrinter
    {
        /// <summary>
        /// Opens the file read-only and prints the configured number of copies to the queue.
        /// Any failure after the application starts ends as otherEx.
        /// </summary>
        public static ConversionResult batchPrintWord(string configpath, string printqueue)
        {
            string file2Print = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText16());
            if (!File.Exists(file2Print))
            {
                return ConversionResult.fileNotExist;
            }
            Application WordObj = null;
            Document WordTextDoc = null;
            try
            {
                int copies = int.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText24()));
                WordObj = new Application();
                WordObj.Visible = false;
                WordObj.ActivePrinter = printqueue;
                WordTextDoc = WordObj.Documents.Open(file2Print, false, true);
                WordTextDoc.PrintOut(null, null, WdPrintOutRange.wdPrintAllDocument, null, null, null, null, copies);
                WordTextDoc.Close(WdSaveOptions.wdDoNotSaveChanges);
                WordObj.Quit();
                return ConversionResult.Success;
            }
            catch (Exception)
            {
                if (WordTextDoc != null)
                {
                    WordTextDoc.Close(WdSaveOptions.wdDoNotSaveChanges);
                }
                if (WordObj != null)
                {
                    WordObj.Quit();
                }
                return ConversionResult.otherEx;
            }
        }
    }
}
