/*
 * Drives PowerPoint through NetOffice automation, either saving a presentation as PDF or printing
 * it with settings from an INI file. Each method starts its own hidden PowerPoint instance, opens
 * the file and does its one action. It then closes the presentation and quits, and repeats the
 * close and quit in the catch block when a step throws. PrintPresentation reads each print option
 * as text and parses it only when applying it, so a missing or non-numeric value ends in otherEx.
 */
using NetOffice.PowerPointApi;
using NetOffice.PowerPointApi.Enums;
using NetOffice.OfficeApi.Enums;
using System.Drawing.Printing;
using System;
using System.IO;
using Resources;

namespace DocumentExport
{
    class PresentationPrinter
    {
        /// <summary>
        /// Returns Success only after SaveAs, Close and Quit have all completed; any exception
        /// becomes otherEx. The output path goes straight to SaveAs with the PDF file type.
        /// </summary>
        public static ConversionResult SavePresentationAsPdf(string file2Print, string outfilepath)
        {
            Application _application = null;
            Presentation file_Instance = null;
            try
            {
                _application = new Application();
                _application.Visible = MsoTriState.msoFalse;

                file_Instance =
                _application.Presentations.Open(file2Print, MsoTriState.msoFalse,
                MsoTriState.msoTrue, MsoTriState.msoTrue);

                // Converts _instance to PDF file 
                file_Instance.SaveAs(outfilepath, PpSaveAsFileType.ppSaveAsPDF);

                file_Instance.Close();
                _application.Quit();
            }
            catch (Exception e)
            {
                if (file_Instance != null)
                {
                    file_Instance.Close();
                }
                if (_application != null)
                {
                    _application.Quit();
                }
                return ConversionResult.otherEx;
            }
            return ConversionResult.Success;
        }
        public static ConversionResult PrintPresentation(string configpath, PrinterSettings ps, string printqueue)
        {
            string file2Print = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText16());
            string fileextension = Path.GetExtension(file2Print);
            // Path.GetExtension keeps the leading dot and the extension is lower-cased, so only
            // the two accepted presentation extensions pass. Any other extension, including none,
            // returns fileTypeNotRight before PowerPoint starts.
            if (fileextension.ToLower() != StringTable.LookupText48() && fileextension.ToLower() != StringTable.LookupText49())
            {
                return ConversionResult.fileTypeNotRight;
            }
                // Print-to-file flag; when it is on, the duplex step below is skipped.
                bool printToFileStatus = (IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText21()) == StringTable.LookupText22());
            Application _application = null;
                Presentation file_Instance = null;
            try
            {
                _application = new Application();
                _application.Visible = MsoTriState.msoFalse;
                // A failure to open the file is reported separately, as printerDriverError, after
                // the new instance has been quit.
                try
                {
                    file_Instance =
                    _application.Presentations.Open(file2Print, false,
                    true, true);
                   
                }
                catch (Exception e)
                {
                    _application.Quit();
                    return ConversionResult.printerDriverError;
                }
                string numOfCopys = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText24());
                string paperPrintRange = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText25());
                string pageRange = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText50());
                string paperPrintform = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText51());
                string printQuality = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText52());
                string signalDoubleSide = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText28());
                string isLandpsace = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText29());
                string collateCopys = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText27());
                string is_Color = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText42());

                int tmpNum = Int32.Parse(numOfCopys);

                file_Instance.PrintOptions.NumberOfCopies = tmpNum;

                // The queue name comes from the caller, the same name Program.Print matched
                // against the installed printers.
                file_Instance.PrintOptions.ActivePrinter = printqueue;

                int rangeIndex = Int32.Parse(paperPrintRange);


                    // 0 prints every slide and 1 prints the listed ranges; any other value leaves
                    // RangeType as it was.
                    if (rangeIndex == 0 )//print all
                    {
                        file_Instance.PrintOptions.RangeType = PpPrintRangeType.ppPrintAll;
                    } else if(rangeIndex==1){//print range
                        file_Instance.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange;
                        file_Instance.PrintOptions.Ranges.ClearAll();

                        // pageRange is a comma-separated list of slides or hyphenated spans:
                        // "1,3-5" adds the ranges 1-1 and 3-5. A part such as "3-" or non-numeric
                        // text makes Int32.Parse throw, which gives otherEx.
                        string[] tmparr = pageRange.Split(',');
                        for(int ki = 0; ki < tmparr.Length; ki++)
                        {
                            if (tmparr[ki].IndexOf('-') == -1)
                            {
                                int k = Int32.Parse(tmparr[ki]);
                                file_Instance.PrintOptions.Ranges.Add(k, k);
                            }
                            else
                            {
                                string[] tmp1 = tmparr[ki].Split('-');
                                int k = Int32.Parse(tmp1[0]);
                                int j = Int32.Parse(tmp1[1]);
                                file_Instance.PrintOptions.Ranges.Add(k, j);
                            }
                        }

                    }


                    int tmpIndex = Int32.Parse(paperPrintform);
                    // The INI value is cast straight to the enum, so it must hold PowerPoint's
                    // numeric output type; the colour type below is handled the same way.
                    file_Instance.PrintOptions.OutputType = (PpPrintOutputType)tmpIndex;

                // Only the number 1 turns high quality on; any other number turns it off.
                file_Instance.PrintOptions.HighQuality = Int32.Parse(printQuality) == 1 ? MsoTriState.msoTrue : MsoTriState.msoFalse;

                #region handle double side print

                // DuplexHelper is called only when the printer reports duplex support and output
                // is not going to a file; keyPrinterStatus is not examined afterwards.
                if (ps.CanDuplex && !printToFileStatus)
                {
                    string keyPrinterStatus = string.Empty;

                    DuplexHelper tmpMs = new DuplexHelper();
                    int dup = Int32.Parse(signalDoubleSide);

                    tmpMs.setDoubleSide(printqueue, dup, out keyPrinterStatus);
                }

                #endregion
                // Any nonzero value turns collation on.
                bool tmpbool = (Int32.Parse(collateCopys) == 0 ? false : true);

                    file_Instance.PrintOptions.Collate = tmpbool == true ? MsoTriState.msoTrue : MsoTriState.msoFalse;

                // The orientation stays as saved when the value equals LookupText53; LookupText54
                // selects vertical, and every other value selects horizontal.
                if (isLandpsace != StringTable.LookupText53())
                {
                    file_Instance.PageSetup.SlideOrientation = 
                        (isLandpsace == StringTable.LookupText54()) ? MsoOrientation.msoOrientationVertical : MsoOrientation.msoOrientationHorizontal;
                }
                 int printColorType= Int32.Parse(is_Color);
                    file_Instance.PrintOptions.PrintColorType = (PpPrintColorType)printColorType;

                // PrintOut uses the options set above; then the presentation is closed and
                // PowerPoint quit before Success is returned.
                file_Instance.PrintOut();

                file_Instance.Close();
                _application.Quit();

                return ConversionResult.Success;
            }catch(Exception e)
            {
                if (file_Instance != null)
                {
                    file_Instance.Close();
                }
                if (_application != null)
                {
                    _application.Quit();
                }
                return ConversionResult.otherEx;
            }
            
        }
    }
}
