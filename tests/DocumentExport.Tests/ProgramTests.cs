using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Resources;
using Xunit;
using static DocumentExport.Tests.Samples;

namespace DocumentExport.Tests
{
    public class ProgramTests
    {
        static readonly string Printer = PrinterSettings.InstalledPrinters[0];

        /// <summary>
        /// A Word print config for the installed printer: all pages, one copy, the document's own
        /// orientation, size and margins; to a file when outfile is given. The document is Docx()
        /// unless given.
        /// </summary>
        static string WordConfig(string printer, string range, string outfile, string document = null)
        {
            return Config("word.ini", new Dictionary<string, string>
            {
                [StringTable.LookupText56()] = printer,
                [StringTable.LookupText57()] = StringTable.LookupText58(),
                [StringTable.LookupText16()] = document ?? Docx(),
                [StringTable.LookupText20()] = outfile,
                [StringTable.LookupText21()] = outfile == null ? StringTable.LookupText54() : StringTable.LookupText22()
            }, new Dictionary<string, string>
            {
                [StringTable.LookupText24()] = "1",
                [StringTable.LookupText25()] = range == null ? StringTable.LookupText54() : StringTable.LookupText22(),
                [StringTable.LookupText50()] = range ?? "",
                [StringTable.LookupText28()] = "1",
                [StringTable.LookupText27()] = StringTable.LookupText22(),
                [StringTable.LookupText29()] = StringTable.LookupText53(),
                [StringTable.LookupText30()] = "-1",
                [StringTable.LookupText31()] = StringTable.LookupText34(),
                [StringTable.LookupText73()] = "1",
                [StringTable.LookupText74()] = "1",
                [StringTable.LookupText47()] = "100"
            });
        }

        [Fact]
        public void PrintsTheUsageWithoutASwitch()
        {
            Assert.Equal(StringTable.LookupText67(), Run().TrimEnd());
        }

        [Fact]
        public void PrintsTheOfficeVersion()
        {
            Assert.Equal(typeof(NetOffice.WordApi.Application).Assembly.GetName().Version.ToString(2), Run("--officeVer"));
        }

        [Fact]
        public void CountsPagesSlidesAndSheets()
        {
            Assert.Equal("2", Run("--page", "-i", Pdf()));
            Assert.Equal("3", Run("--page", "-i", Docx()));
            Assert.Equal("2", Run("--page", "-i", Pptx()));
            Assert.Equal("3", Run("--page", "-i", Xlsx()));
        }

        [Fact]
        public void OpensAProtectedFileOnlyWithItsPassword()
        {
            string file = Encrypt(Docx(), "secret");
            Assert.Equal(Result(ConversionResult.fileNeedPassword), Run("--page", "-i", file));
            Assert.Equal(Result(ConversionResult.fileNotRight), Run("--page", "-i", file, "-p", "wrong"));
            Assert.Equal("3", Run("--page", "-i", file, "-p", "secret"));
        }

        [Fact]
        public void ListsTheInstalledPrinters()
        {
            Assert.Contains(Printer, Run("--listPrinter").Split('\n'));
        }

        [Fact]
        public void ListsTheSheets()
        {
            Assert.Equal("Costs\nSales\nNotes\n", Run("--listSheet", "-i", Xlsx()));
        }

        [Fact]
        public void ExportsWordPowerPointAndExcelToPdf()
        {
            foreach (string file in new[] { Docx(), Pptx(), Xlsx() })
            {
                string pdf = file + ".pdf";
                File.Delete(pdf);
                Assert.Equal(Result(ConversionResult.Success), Run("--2pdf", "-i", file, "-o", pdf));
                Assert.Equal(Run("--page", "-i", file), Run("--page", "-i", pdf));
            }
        }

        [Fact]
        public void RefusesToExportAnUnsupportedFileToPdf()
        {
            string pdf = Txt() + ".pdf";
            File.Delete(pdf);
            Assert.Equal(Result(ConversionResult.wrongFileType), Run("--2pdf", "-i", Txt(), "-o", pdf));
            Assert.False(File.Exists(pdf));
        }

        [Fact]
        public void PrintsAWordDocumentToAFile()
        {
            string outfile = Path.Combine(Dir, "word.out");
            File.Delete(outfile);
            Assert.Equal(Result(ConversionResult.Success), Run("--print", "-c", WordConfig(Printer, null, outfile), "-k", Token(0)));
            Assert.True(new FileInfo(outfile).Length > 0);
        }

        [Fact]
        public void PrintsALongDocumentOnTheCountedPages()
        {
            string document = Paragraphs(150);
            int pages = int.Parse(Run("--page", "-i", document));
            string[] before = Pdfs();
            Assert.Equal(Result(ConversionResult.Success), Run("--print", "-c", WordConfig(Printer, null, null, document), "-k", Token(0)));
            string text = Landed(before, "pdftotext", "{0} -", t => t.StartsWith("Paragraph 0\n"));
            Assert.Equal(Enumerable.Range(0, 150).Select(i => "Paragraph " + i), text.Split('\n', '\f').Where(line => line != ""));
            Assert.Equal(pages, text.Split('\f').Length - 1);
        }

        [Fact]
        public void RefusesAPageRangeBeyondTheDocument()
        {
            Assert.Equal(Result(ConversionResult.PageLimitExceeded), Run("--print", "-c", WordConfig(Printer, "2-4", null), "-k", Token(0)));
        }

        [Fact]
        public void PrintsAnImage()
        {
            Assert.Matches(@"image\s+60\s+40\s", PrintImage("0", "0"));
            // at actual size (60 x 40 pixels at 96 dpi) inside the standard margins
            Assert.Matches(@"\s96\s+96\s", PrintImage("1", "1"));
        }

        /// <summary>Prints Png() fitted to the page (place 0) or at actual size (1), with no (margin 0) or the standard margins (1); returns pdfimages' list.</summary>
        static string PrintImage(string place, string margin)
        {
            string config = Config("image.ini", new Dictionary<string, string>
            {
                [StringTable.LookupText56()] = Printer,
                [StringTable.LookupText57()] = StringTable.LookupText61(),
                [StringTable.LookupText16()] = Png()
            }, new Dictionary<string, string>
            {
                [StringTable.LookupText24()] = "1",
                [StringTable.LookupText69()] = place,
                [StringTable.LookupText29()] = "-1",
                [StringTable.LookupText42()] = StringTable.LookupText22(),
                [StringTable.LookupText47()] = "100",
                [StringTable.LookupText28()] = "1",
                [StringTable.LookupText70()] = margin,
                [StringTable.LookupText71()] = "1",
                [StringTable.LookupText72()] = "1"
            });
            string[] before = Pdfs();
            Assert.Equal(Result(ConversionResult.Success), Run("--print", "-c", config, "-k", Token(0)));
            return Landed(before, "pdfimages", "-list {0}", list => Regex.IsMatch(list, @"image\s+60\s+40\s"));
        }

        /// <summary>
        /// Prints a text file, or a PDF file's text, through Word and returns the text that lands.
        /// </summary>
        static string PrintText(string file, string firstLine)
        {
            string config = Config("text.ini", new Dictionary<string, string>
            {
                [StringTable.LookupText56()] = Printer,
                [StringTable.LookupText57()] = StringTable.LookupText62(),
                [StringTable.LookupText16()] = file
            }, new Dictionary<string, string> { [StringTable.LookupText24()] = "1" });
            string[] before = Pdfs();
            Assert.Equal(Result(ConversionResult.Success), Run("--print", "-c", config, "-k", Token(0)));
            return Landed(before, "pdftotext", "{0} -", text => text.StartsWith(firstLine));
        }

        [Fact]
        public void PrintsATextFile()
        {
            Assert.StartsWith("line one\nline two\n", PrintText(Txt(), "line one"));
        }

        [Fact]
        public void PrintsThePagesOfAPdfFile()
        {
            string pdf = Docx() + ".pdf";
            Run("--2pdf", "-i", Docx(), "-o", pdf);
            Assert.Equal(new[] { "First page", "Second page", "Third page" }, PrintText(pdf, "First page").Split('\f').Select(page => page.Trim()).Where(page => page != ""));
        }

        [Fact]
        public void PrintsAPresentation()
        {
            string config = Config("presentation.ini", new Dictionary<string, string>
            {
                [StringTable.LookupText56()] = Printer,
                [StringTable.LookupText57()] = StringTable.LookupText60(),
                [StringTable.LookupText16()] = Pptx()
            }, new Dictionary<string, string>
            {
                [StringTable.LookupText24()] = "1",
                [StringTable.LookupText25()] = "1",
                [StringTable.LookupText50()] = "2",
                [StringTable.LookupText51()] = "1",
                [StringTable.LookupText52()] = "1",
                [StringTable.LookupText28()] = "1",
                [StringTable.LookupText29()] = StringTable.LookupText53(),
                [StringTable.LookupText27()] = "1",
                [StringTable.LookupText42()] = "1"
            });
            Assert.Equal(Result(ConversionResult.Success), Run("--print", "-c", config, "-k", Token(0)));
        }

        [Fact]
        public void PrintsAProtectedWorkbook()
        {
            string config = Config("workbook.ini", new Dictionary<string, string>
            {
                [StringTable.LookupText56()] = Printer,
                [StringTable.LookupText57()] = StringTable.LookupText59(),
                [StringTable.LookupText16()] = Encrypt(Xlsx(), "secret"),
                [StringTable.LookupText17()] = "secret"
            }, new Dictionary<string, string>
            {
                [StringTable.LookupText24()] = "1",
                [StringTable.LookupText27()] = "1",
                [StringTable.LookupText28()] = "1"
            });
            Assert.Equal(Result(ConversionResult.Success), Run("--print", "-c", config, "-k", Token(0)));
        }

        [Fact]
        public void RefusesAnExpiredToken()
        {
            Assert.Equal(Result(ConversionResult.noPermission), Run("--print", "-c", WordConfig(Printer, null, null), "-k", Token(30000)));
        }

        [Fact]
        public void RefusesAMissingConfig()
        {
            Assert.Equal(Result(ConversionResult.configFileNotExist), Run("--print", "-c", Path.Combine(Dir, "none.ini"), "-k", Token(0)));
        }

        [Fact]
        public void RefusesAnUnknownPrinter()
        {
            Assert.Equal(Result(ConversionResult.printerListNotExist), Run("--print", "-c", WordConfig("No such printer", null, null), "-k", Token(0)));
        }

        [Fact]
        public void SetsTheQueuesDuplexMode()
        {
            string message;
            Assert.True(new DuplexHelper().setPrinterDuplexMethodToObjectByNameV2(Printer, 2, out message));
            Assert.Contains("sides=two-sided-long-edge", Process.Start(new ProcessStartInfo("lpoptions", "-p " + Printer) { UseShellExecute = false, RedirectStandardOutput = true }).StandardOutput.ReadToEnd());
            Assert.True(new DuplexHelper().setDoubleSide(Printer, 1, out message));
            Assert.False(new DuplexHelper().setDoubleSide(Printer, 7, out message));
        }
    }
}
