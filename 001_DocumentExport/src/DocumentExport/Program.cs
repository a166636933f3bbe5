/*
 * Command-line entry point. Main parses the arguments into Options, and
 * RealParseCommandLineArguments runs one action chosen by the first set flag, in the order
 * officeVer, page, print, listPrinter, 2pdf, listSheet; with none set it prints a usage text.
 * Print checks the key's time window, the config file and the printer name, then hands the INI
 * file to the printer class that matches its file-type entry. CountPages opens the file with
 * Excel, Word or PowerPoint automation, or with PdfSharp, depending on the extension. Results
 * reach the caller mainly as console text from PrintToConsole, while the exit code is 0 for most
 * outcomes.
 */
using BatchPrint;
using CommandLine;
using Resources;
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.IO;

namespace DocumentExport
{
    class Program
    {
        /// <summary>
        /// Writes the lookup prefix followed by the enum's integer value, with no newline.
        /// </summary>
        static void PrintToConsole(ConversionResult status)
        {
            Console.Write($"{StringTable.LookupText55()}{Convert.ToInt32(status)}");
        }

        static int Print(Options opt)
        {
            
            try
            {
                // The key must be base64 for at least four bytes; a null, malformed or shorter
                // value throws, ending in otherEx and exit code 1. The first four bytes are read
                // as an unsigned integer in machine byte order and XORed with a fixed mask.
                uint t = BitConverter.ToUInt32(Convert.FromBase64String(opt.Key), 0);
                t = t ^ 2047u;
                // Unsigned subtraction accepts only tick counts from 0 to 20000 ms after the
                // decoded value. With t = 100000 and a tick count of 105000, the gap is 5000 and
                // printing continues; with a tick count of 99000, the gap wraps to a huge number
                // and printing is refused.
                if ((uint)(Environment.TickCount - (int)t) > 20000u)
                {
                    PrintToConsole(ConversionResult.noPermission);
                    return (int)ConversionResult.noPermission;
                }
                string config = opt.Config;
                var printerCollection = PrinterSettings.InstalledPrinters;
                var tmpPrintdocument = new PrintDocument();
                PrinterSettings ps = tmpPrintdocument.PrinterSettings;

                // The config file is checked before any INI value is read.
                if (!File.Exists(config))
                {
                    PrintToConsole(ConversionResult.configFileNotExist);
                    
                    return (int)ConversionResult.configFileNotExist;
                }

                string printqueue = IniReader.ReadIniValue(config, StringTable.LookupText15(), StringTable.LookupText56());

                bool tmpPrinterExistStatus = false;
                // The printer name must match an installed printer exactly; otherwise the
                // printerListNotExist status is printed and 5 is returned.
                foreach (var v in printerCollection)
                {
                    if ((string)v == printqueue)
                    {
                        tmpPrinterExistStatus = true;
                        break;
                    }
                }
                if (!tmpPrinterExistStatus)
                {
                    PrintToConsole(ConversionResult.printerListNotExist);
                    return 5;
                }
                // ps comes from a new PrintDocument and is pointed at the chosen printer before it
                // is passed to the document, spreadsheet and presentation printers.
                ps.PrinterName = printqueue;

                string filetype = IniReader.ReadIniValue(config, StringTable.LookupText15(), StringTable.LookupText57());
                ConversionResult result;
                // The file-type entry chooses the printer class. ImagePrinter reads everything,
                // including the printer name, from the config file, and an unknown type gives
                // wrongFileType.
                if (filetype == StringTable.LookupText58())
                {
                    result = DocumentConverter.PrintDocument(config, ps, printqueue);
                }
                else if (filetype == StringTable.LookupText59())
                {
                    result = SpreadsheetPrinter.batchPrintExcel(config, ps, printqueue);
                }
                else if (filetype == StringTable.LookupText60())
                {
                    result = PresentationPrinter.PrintPresentation(config, ps, printqueue);
                }
                else if (filetype == StringTable.LookupText61())
                {
                    ImagePrinter tmp = new ImagePrinter();
                    result = tmp.PrintFromFile(config);
                }
                else if(filetype==StringTable.LookupText62())
                {
                    result = TextPrinter.batchPrintWord(config, printqueue);
                }
                else
                {
                    result = ConversionResult.wrongFileType;
                }
                // The result is only printed; the method returns 0 whatever its value.
                PrintToConsole(result);
            }
            catch (Exception e)
            {
                PrintToConsole(ConversionResult.otherEx);
                return 1;
            }
            return 0;
        }

        /// <summary>
        /// Get the page number of a pdf, word or ppt file, or the sheet count of an excel file
        /// </summary>
        /// <param name="filepath">file to be inspected</param>
        /// <param name="passwd">file's password</param>
        /// <returns>-1: error; -2: password needed; otherwise the page number</returns>
        public static int CountPages(string filepath,string passwd)
        {
            // The extension is lower-cased once, and every comparison below uses that value.
            string exi = Path.GetExtension(filepath).ToLower();
            
            // PDFs skip this check. For other files reported as password-protected, a null
            // password returns -2; when a password is given, the Excel and Word branches open the
            // file with it.
            if(exi!=StringTable.LookupText39() && BatchPrint.MsOfficeHelper.IsPasswordProtected(filepath))
            {
                if (passwd == null)
                {
                    return -2;
                }  
            } 

            // Spreadsheets return their sheet count. The workbook is opened read-only and closed
            // without saving in finally, so Excel is shut down on success and on failure.
            if (exi == StringTable.LookupText18() || exi == StringTable.LookupText19())
            {
                NetOffice.ExcelApi.Application _application = null;
                NetOffice.ExcelApi.Workbook tmpWorkbook = null;
                int slides = -1;
                try
                {
                    _application = new NetOffice.ExcelApi.Application();
                    _application.Visible = false;

                    tmpWorkbook = _application.Workbooks.Open(filepath, ReadOnly: true, Password: passwd);
                    slides = tmpWorkbook.Sheets.Count;

                }
                catch (Exception e)
                {
                    slides = -1;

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

                return slides;
            }
            else if (exi == StringTable.LookupText63() || exi == StringTable.LookupText64())
            {
                NetOffice.WordApi.Application _application = null;
                NetOffice.WordApi.Document tmpWordDoc = null;
                int slides = 0;
                try
                {
                    _application = new NetOffice.WordApi.Application();
                    _application.Visible = false;

                    // Opened read-only with passwd as the document password, and the page count
                    // comes from Word's statistics. Returning -1 for a null document still runs
                    // the finally block.
                    tmpWordDoc = _application.Documents.Open(filepath, false, true, null, passwd, null, null, null, null, null, true, null, true);
                    if(tmpWordDoc == null)
                    {
                        return -1;
                    }
                    slides = (int)tmpWordDoc.ComputeStatistics(NetOffice.WordApi.Enums.WdStatistic.wdStatisticPages);
                }
                catch (Exception e)
                {
                    slides = -1;

                }
                finally
                {
                    if (tmpWordDoc != null)
                    {
                        tmpWordDoc.Close(NetOffice.WordApi.Enums.WdSaveOptions.wdDoNotSaveChanges);
                    }
                    if (_application!= null)
                    {
                        _application.Quit();
                    }
                }

                return slides;
            }
            else if (exi == StringTable.LookupText49() || exi == StringTable.LookupText48())
            {
                int slides = -1;
                NetOffice.PowerPointApi.Application _application = null;
                try
                {
                    _application = new NetOffice.PowerPointApi.Application();
                    _application.Visible = NetOffice.OfficeApi.Enums.MsoTriState.msoFalse;

                    // The presentation is opened read-only and its slide count returned; the
                    // finally block quits PowerPoint.
                    slides = _application.Presentations.Open(filepath, NetOffice.OfficeApi.Enums.MsoTriState.msoCTrue).Slides.Count;
                }
                catch (Exception e)
                {
                    slides = -1;

                }
                finally
                {
                    if (_application != null)
                    {
                        _application.Quit();
                    }
                }

                return slides;

            }
            else if (exi == StringTable.LookupText39())
            {
                int slides = -1;
                try
                {
                    PdfSharp.Pdf.PdfDocument tmpDoc;

                    if (passwd == null)
                    {
                        tmpDoc = PdfSharp.Pdf.IO.PdfReader.Open(filepath, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import);
                    }
                    else
                    {
                        tmpDoc = PdfSharp.Pdf.IO.PdfReader.Open(filepath, passwd, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import);
                    }

                    slides = tmpDoc.PageCount;

                }
                catch (Exception e)
                {

                    // An exception message equal to LookupText68 gives -2, the password-needed
                    // code; any other error gives -1.
                    if (e.Message == StringTable.LookupText68())
                    {
                        slides = -2;
                    }
                    else
                    {
                        slides = -1;
                    }

                }

                return slides;
            }
            else
            {
                return -1;
            }
        }

        static  int RealParseCommandLineArguments(Options opt)
        {
            
            // Starting Word also checks that Office is present: if it fails, officeNotExist is
            // printed and 2 is returned.
            if (opt.OfficeVer)
            {
                try
                {
                    NetOffice.WordApi.Application _application = new NetOffice.WordApi.Application();
                    _application.Visible = false;
                    Console.Write(_application.Version);
                    _application.Quit();
                    return 0;
                }
                catch (Exception e)
                {
                    PrintToConsole(ConversionResult.officeNotExist);
                    return 2;
                }
                
            }else if (opt.Page)
            {
                // A count is printed as a bare number, and -1 or -2 as a status line; the exit
                // code is 0 either way.
                int page = CountPages(opt.InfilePath,opt.Password);

                if (page == -1)
                {
                    PrintToConsole(ConversionResult.fileNotRight);
                }else if (page == -2)
                {
                    PrintToConsole(ConversionResult.fileNeedPassword);
                }
                else
                {
                    Console.Write(page);
                }
                return 0;
            }else if(opt.Print)
            {
                return Print(opt);
            }
            else if (opt.ListPrinter)
            {
                var printerCollection = PrinterSettings.InstalledPrinters;
                for(int i = 0; i < printerCollection.Count; i++)
                {
                    Console.WriteLine(printerCollection[i]);
                }
                return 0;
            }else if (opt.ToPdf)
            {
                // Defaults to Success, and an extension matching no branch reports wrongFileType
                // without writing anything.
                ConversionResult rst = ConversionResult.Success;

                string filetype= Path.GetExtension(opt.InfilePath).ToLower();
                // The lower-cased input extension chooses the converter, and each converter gets
                // InfilePath and OutfilePath. Only the presentation branch passes no password, and
                // the spreadsheet branch also passes 1.
                if (filetype == StringTable.LookupText63() || filetype == StringTable.LookupText64() || filetype == StringTable.LookupText65())
                {
                    rst = DocumentConverter.ExportToPdf(opt.InfilePath, opt.OutfilePath, opt.Password);
                }
                else if (filetype == StringTable.LookupText49() || filetype == StringTable.LookupText48())
                {
                    rst = PresentationPrinter.SavePresentationAsPdf(opt.InfilePath, opt.OutfilePath);
                }
                else if(filetype == StringTable.LookupText18() || filetype == StringTable.LookupText19() || filetype==StringTable.LookupText66())
                {
                    rst = SpreadsheetPrinter.batchPrintExcel(opt.InfilePath, opt.OutfilePath, 1, opt.Password);
                }
                else
                {
                    rst = ConversionResult.wrongFileType;
                }
                
                PrintToConsole(rst);

                return 0;
            } else if (opt.ListSheet)
            {
                List<string> alls = new List<string>();

                // The sheet names come back through the ref list and are printed one per line only
                // on Success; otherwise only the status is printed.
                ConversionResult rst = SpreadsheetPrinter.batchPrintExcel(opt.InfilePath, ref alls);
                if(rst == ConversionResult.Success)
                {
                    foreach(string s in alls)
                    {
                        Console.WriteLine(s);
                    }
                }
                else
                {
                    PrintToConsole(rst);
                }
                return 0;
            }
            else
            {
                Console.WriteLine(StringTable.LookupText67());
                return 0;
            }
        }

        /// <summary>
        /// res stays 0 when parsing fails, because WithParsed runs only on parsed arguments;
        /// otherwise it holds the chosen action's return value.
        /// </summary>
        static int Main(string[] args)
        {
            int res = 0;
            var result = CommandLine.Parser.Default.ParseArguments<Options>(args)
            .WithParsed(opt =>{
                res=RealParseCommandLineArguments(opt);
             }
            );
            return res;
        }
    }
}
