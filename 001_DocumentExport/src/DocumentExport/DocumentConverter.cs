/*
 * Drives Word through NetOffice to turn a document into a PDF or to print it. ExportToPdf opens
 * the given file read-only with an optional password and saves a PDF copy. PrintDocument takes the
 * path of a UTF-16 settings file and reads its options through IniReader.ReadIniValue, with
 * section and key names from StringTable. It parses most numeric options before Word starts, then
 * opens the document, applies orientation, paper size and margins, checks the requested pages
 * against the real page count and prints. Each Word path closes the document without saving and
 * quits Word before it returns a ConversionResult.
 */
using NetOffice.WordApi;
using NetOffice.WordApi.Enums;
using Resources;
using System;
using System.Drawing.Printing;
using System.IO;

namespace DocumentExport
{
    class DocumentConverter
    {
        /// <summary>
        /// Returns Success, or SaveFailed when opening or saving throws; password is handed to Word
        /// as the document's open password.
        /// </summary>
        public static ConversionResult ExportToPdf(string path, string savepath, string password)
        {
            Application WordObj = null;
            Document WordTextDoc = null;

            // Word is started before the try, so if it cannot start, the exception reaches the
            // caller instead of becoming SaveFailed.
            WordObj = new Application();
            object _ = WordObj.Version;
            WordObj.Visible = false;

            try
            {
                object legszorakoztatobbtaroltosban = (object)false;
                object legszorakoztatobbtaroltkonvertalas = (object)true;
                object opcionalis = null;
                object legszorakoztatobbkonvformatum = (object)password;
                // Positional Open arguments: ConfirmConversions false, ReadOnly true, the password
                // as PasswordDocument, and OpenAndRepair true in the thirteenth slot; the null
                // slots keep Word's defaults.
                WordTextDoc = WordObj.Documents.Open(path, legszorakoztatobbtaroltosban, true, opcionalis, legszorakoztatobbkonvformatum, opcionalis, opcionalis, opcionalis, opcionalis, opcionalis, opcionalis, opcionalis, legszorakoztatobbtaroltkonvertalas);
                object oFormat = (object)WdSaveFormat.wdFormatPDF;
                // SaveAs with the PDF format writes a new file at savepath and leaves the
                // read-only source untouched.
                WordTextDoc.SaveAs(savepath, oFormat);
            }
            catch (Exception)
            {
                // A failed Open also ends here and reports SaveFailed; the document is closed only
                // if Open returned one.
                if (WordTextDoc != null)
                {
                    object oFormat = (object)WdSaveOptions.wdDoNotSaveChanges;
                    WordTextDoc.Close(oFormat);
                }
                if (WordObj != null)
                {
                    WordObj.Quit();
                }
                return ConversionResult.SaveFailed;
            }

            // Close comes before Quit here and in the catch, and neither path saves changes to the
            // source.
            object oFormatKesz = (object)WdSaveOptions.wdDoNotSaveChanges;
            WordTextDoc.Close(oFormatKesz);

            WordObj.Quit();

            return ConversionResult.Success;
        }

        /// <summary>
        /// path is the settings file, not the document; settings is consulted only for CanDuplex,
        /// and printerName becomes Word's active printer.
        /// </summary>
        public static ConversionResult PrintDocument(string path, PrinterSettings settings, string printerName)
        {
            string path1;
            string path2;
            string outputpath;

            // The first section gives the document path and the value passed to Word as its open
            // password.
            path1 = IniReader.ReadIniValue(path, StringTable.LookupText15(), StringTable.LookupText16());
            path2 = IniReader.ReadIniValue(path, StringTable.LookupText15(), StringTable.LookupText17());

            // A missing document key yields null; Path.GetExtension(null) returns null and ToLower
            // then throws outside any try.
            string pathExtension = Path.GetExtension(path1);
            // Only the two extensions from LookupText64 and LookupText63 go on, compared in lower
            // case.
            if (pathExtension.ToLower() != StringTable.LookupText64() && pathExtension.ToLower() != StringTable.LookupText63())
            {
                return ConversionResult.UnsupportedFormat;
            }

            outputpath = IniReader.ReadIniValue(path, StringTable.LookupText15(), StringTable.LookupText20());
            // Print-to-file is on only when the value equals LookupText22 exactly; a missing key
            // gives null and so false.
            bool printToFile = IniReader.ReadIniValue(path, StringTable.LookupText15(), StringTable.LookupText21()) == StringTable.LookupText22();

            // PRINT SECTION
            string printPageCount = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText24());
            // These values are raw strings, null when a key is absent; each is checked or parsed
            // further down.
            string featureRange = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText25());
            string pages = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText50());
            string tukrozoHozzaferes = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText28());
            string jeloloFeltetel1 = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText27());
            string iranyitasa = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText29());
            string meret = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText30());
            string margins = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText31());
            string zoomColumns = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText73());
            string zoomRows = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText74());
            string marginszelesseg = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText47());
            IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText75());
            IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText76());

            // Parsed before Word starts, so a missing or non-numeric copies value throws to the
            // caller.
            int pageCountForPrint = int.Parse(printPageCount);

            // A value equal to LookupText54 prints the whole document; anything else, null
            // included, selects a page range, and the page list from key LookupText50 is kept for
            // the page-limit check.
            WdPrintOutRange featureRangeWord = featureRange == StringTable.LookupText54() ? WdPrintOutRange.wdPrintAllDocument : WdPrintOutRange.wdPrintRangeOfPages;
            Object customRange = null;
            if (featureRangeWord == WdPrintOutRange.wdPrintRangeOfPages)
            {
                customRange = IniReader.ReadIniValue(path, StringTable.LookupText23(), StringTable.LookupText50());
            }

            // Duplex setup is skipped when printing to file; the method number is parsed here, so
            // a non-numeric value throws before Word starts.
            if (settings.CanDuplex && !printToFile)
            {
                string message = string.Empty;
                DuplexHelper autoDuplex = new DuplexHelper();
                int canonicalMethod = int.Parse(tukrozoHozzaferes);
                autoDuplex.setPrinterDuplexMethodToObjectByNameV2(printerName, canonicalMethod, out message);
            }

            // Sent to PrintOut as Collate: true for every value but LookupText54, including a
            // missing one.
            bool booll = jeloloFeltetel1 != StringTable.LookupText54();
            // The zoom counts are parsed before Word starts and throw to the caller on bad text.
            int vegigjarikesely = int.Parse(zoomColumns);
            int altaljarikesely = int.Parse(zoomRows);
            Application WordObj = null;
            Document WordTextDocum = null;

            try
            {
                // From here on, any failure except a failed Open closes what is open, quits Word
                // and returns SaveFailed.
                WordObj = new Application();
                object _ = WordObj.Version;
                WordObj.Visible = false;
                WordObj.ActivePrinter = printerName;
                object openedMainConvert = (object)false;
                object openedMainSaveAsPoint = (object)true;
                object optional = null;
                object mainConvertFormat = (object)path2;
                object openAndRepair = (object)true;

                try
                {
                    // Same argument layout as in ExportToPdf: no conversion prompt, read-only,
                    // path2 as the open password, open-and-repair on.
                    WordTextDocum = WordObj.Documents.Open(path1, openedMainConvert, openedMainSaveAsPoint, optional, mainConvertFormat, optional, optional, optional, optional, optional, optional, optional, openAndRepair);
                }
                catch (Exception)
                {
                    // No document exists yet, so only Word is quit, and the result is OpenFailed
                    // rather than SaveFailed.
                    WordObj.Quit();
                    return ConversionResult.OpenFailed;
                }

                // A value equal to LookupText53 keeps the document's own orientation; LookupText22
                // means landscape, any other value portrait.
                if (iranyitasa != StringTable.LookupText53())
                {
                    WdOrientation orientation = iranyitasa == StringTable.LookupText22() ? WdOrientation.wdOrientLandscape : WdOrientation.wdOrientPortrait;
                    WordTextDocum.PageSetup.Orientation = orientation;
                }

                int paperSizeCode;
                // A number is a WdPaperSize code, with -1 keeping the current size; any other text
                // is width and height in centimetres joined by an upper-case X.
                if (int.TryParse(meret, out paperSizeCode))
                {
                    if (paperSizeCode != -1)
                    {
                        WordTextDocum.PageSetup.PaperSize = (WdPaperSize)paperSizeCode;
                    }
                }
                else
                {
                    string[] splitMethod = meret.Split('X');
                    // For 21X29.7: 21 / 2.54 * 72 ≈ 595.3 points and 29.7 / 2.54 * 72 ≈ 841.9
                    // points. Null, a lower-case x or a missing X throws and ends as SaveFailed.
                    double szeless = IniReader.PointsFromCentimeters(float.Parse(splitMethod[0], System.Globalization.CultureInfo.InvariantCulture));
                    double magassag = IniReader.PointsFromCentimeters(float.Parse(splitMethod[1], System.Globalization.CultureInfo.InvariantCulture));
                    // This reads the orientation set just above; in landscape the two numbers
                    // swap, so the first one becomes the page height.
                    if (WordTextDocum.PageSetup.Orientation == WdOrientation.wdOrientPortrait)
                    {
                        WordTextDocum.PageSetup.PageHeight = (float)magassag;
                        WordTextDocum.PageSetup.PageWidth = (float)szeless;
                    }
                    else
                    {
                        WordTextDocum.PageSetup.PageHeight = (float)szeless;
                        WordTextDocum.PageSetup.PageWidth = (float)magassag;
                    }
                }

                if (margins != StringTable.LookupText34())
                { 
                    // Four comma-separated numbers parsed with the invariant culture and assigned
                    // as points; fewer than four throws and ends as SaveFailed.
                    float[] splitMethod = Array.ConvertAll(margins.Split(','), s => float.Parse(s, System.Globalization.CultureInfo.InvariantCulture));
                    if (WordTextDocum.PageSetup.Orientation == WdOrientation.wdOrientPortrait)
                    {
                        WordTextDocum.PageSetup.TopMargin = splitMethod[0];
                        WordTextDocum.PageSetup.BottomMargin = splitMethod[1];
                        WordTextDocum.PageSetup.LeftMargin = splitMethod[2];
                        WordTextDocum.PageSetup.RightMargin = splitMethod[3];
                    }
                    else
                    {
                        // In landscape the pairs swap: for 10,20,30,40 top and bottom get 30 and
                        // 40, left and right get 10 and 20.
                        WordTextDocum.PageSetup.TopMargin = splitMethod[2];
                        WordTextDocum.PageSetup.BottomMargin = splitMethod[3];
                        WordTextDocum.PageSetup.LeftMargin = splitMethod[0];
                        WordTextDocum.PageSetup.RightMargin = splitMethod[1];
                    }
                }

                // Counted after size and margins are applied, so the count reflects the new page
                // setup.
                int krakterBetolt = WordTextDocum.ComputeStatistics(WdStatistic.wdStatisticPages);
                // Only a page-range print is checked: for 1-3,8 on a five-page document the
                // highest page, 8, exceeds 5 and nothing is printed.
                if (customRange != null && IniReader.PageCountExceeds(customRange.ToString(), krakterBetolt))
                {
                    WordTextDocum.Close(WdSaveOptions.wdDoNotSaveChanges);
                    WordObj.Quit();
                    return ConversionResult.PageLimitExceeded;
                }

                // Percentage of page width and height in points, times 20 to give twips: 50 on a
                // 612-point width gives 0.5 * 612 * 20 = 6120. This parse sits inside the try.
                double value = int.Parse(marginszelesseg) / 100.0 * WordTextDocum.PageSetup.PageWidth * 20.0;
                double value2 = int.Parse(marginszelesseg) / 100.0 * WordTextDocum.PageSetup.PageHeight * 20.0;

                // Copies and the page list fill the eighth and ninth slots, the output path is
                // sent only when printing to file, and the last four slots carry the two zoom
                // counts and the two scaled sizes.
                WordTextDocum.PrintOut(null,
                                       null,
                                       featureRangeWord,
                                       printToFile ? outputpath : null,
                                       null,
                                       null,
                                       null,
                                       pageCountForPrint,
                                       pages,
                                       null,
                                       printToFile,
                                       booll,
                                       null,
                                       null,
                                       vegigjarikesely,
                                       altaljarikesely,
                                       value,
                                       value2);

                WordTextDocum.Close(WdSaveOptions.wdDoNotSaveChanges);
                WordObj.Quit();

                return ConversionResult.Success;
            }
            catch (Exception)
            {
                // Reached by any failure after Open, such as bad paper-size or margin text; only
                // what was opened is closed.
                if (WordTextDocum != null)
                {
                    WordTextDocum.Close(WdSaveOptions.wdDoNotSaveChanges);
                }
                if (WordObj != null)
                {
                    WordObj.Quit();
                }
                return ConversionResult.SaveFailed;
            }
        }
    }
}
