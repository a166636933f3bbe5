// Stand-in for the Office applications' document engine: reads a document from its own file (an OOXML package, decrypted with its password, a PDF's text or plain text), writes it as PDF and prints it.
using OpenMcdf;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Snippets.Font;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;

namespace NetOffice
{
    /// <summary>
    /// One opened document: the text lines of each page, slide or sheet, its sheet names and its
    /// page geometry in points.
    /// </summary>
    public partial class OfficePackage
    {
        public List<List<string>> Pages = new List<List<string>>();
        public List<string> SheetNames = new List<string>();
        public const float LineHeight = 14;
        public float PageWidth = 595, PageHeight = 842, TopMargin = 72, BottomMargin = 72, LeftMargin = 72, RightMargin = 72;

        public OfficePackage(string path, object password)
        {
            byte[] data = File.ReadAllBytes(path);
            // An encrypted OOXML file is a compound file; plain OOXML is a zip.
            if (data.Length > 8 && BitConverter.ToUInt64(data, 0) == 0xE11AB1A1E011CFD0)
            {
                data = Decrypt(data, password as string);
            }
            if (Encoding.ASCII.GetString(data, 0, Math.Min(5, data.Length)) == "%PDF-")
            {
                // A PDF, as Word opens one: the text of each of its pages (PdfPig).
                using (var pdf = UglyToad.PdfPig.PdfDocument.Open(data))
                {
                    Pages.AddRange(pdf.GetPages().Select(page => ContentOrderTextExtractor.GetText(page).Replace("\r", "").Split('\n').ToList()));
                }
            }
            else if (data.Length < 2 || data[0] != 'P' || data[1] != 'K')
            {
                // Plain text, 50 lines a page.
                string[] lines = Encoding.UTF8.GetString(data).Replace("\r", "").Split('\n');
                for (int i = 0; i < lines.Length; i += 50)
                {
                    Pages.Add(lines.Skip(i).Take(50).ToList());
                }
            }
            else
            {
                using (var zip = new ZipArchive(new MemoryStream(data)))
                {
                    if (zip.GetEntry("word/document.xml") != null) ReadDocument(zip);
                    else if (zip.GetEntry("ppt/presentation.xml") != null) ReadPresentation(zip);
                    else if (zip.GetEntry("xl/workbook.xml") != null) ReadWorkbook(zip);
                    else throw new COMException("The file format is not recognized.");
                }
            }
            if (Pages.Count == 0) Pages.Add(new List<string>());
        }

        static XElement Xml(ZipArchive zip, string name)
        {
            ZipArchiveEntry entry = zip.GetEntry(name);
            if (entry == null) return null;
            using (Stream s = entry.Open()) return XElement.Load(s);
        }

        static IEnumerable<XElement> All(XElement e, string localName)
        {
            return e.DescendantsAndSelf().Where(d => d.Name.LocalName == localName);
        }

        static float Attr(XElement e, string localName, float fallback)
        {
            XAttribute a = e?.Attributes().FirstOrDefault(x => x.Name.LocalName == localName);
            return a == null ? fallback : float.Parse(a.Value);
        }

        /// <summary>
        /// Paragraphs, split into pages at page breaks; the page size and margins come from its
        /// section properties (twips).
        /// </summary>
        void ReadDocument(ZipArchive zip)
        {
            var page = new List<string>();
            Pages.Add(page);
            foreach (XElement p in All(Xml(zip, "word/document.xml"), "p"))
            {
                page.Add(string.Concat(All(p, "t").Select(t => t.Value)));
                if (All(p, "br").Any(br => br.Attributes().Any(a => a.Name.LocalName == "type" && a.Value == "page")))
                {
                    page = new List<string>();
                    Pages.Add(page);
                }
            }
            XElement doc = Xml(zip, "word/document.xml");
            XElement size = All(doc, "pgSz").LastOrDefault(), margin = All(doc, "pgMar").LastOrDefault();
            PageWidth = Attr(size, "w", PageWidth * 20) / 20;
            PageHeight = Attr(size, "h", PageHeight * 20) / 20;
            TopMargin = Attr(margin, "top", TopMargin * 20) / 20;
            BottomMargin = Attr(margin, "bottom", BottomMargin * 20) / 20;
            LeftMargin = Attr(margin, "left", LeftMargin * 20) / 20;
            RightMargin = Attr(margin, "right", RightMargin * 20) / 20;
        }

        /// <summary>
        /// One page a slide, in slide number order; the slide size is in EMU, 12700 to a point.
        /// </summary>
        void ReadPresentation(ZipArchive zip)
        {
            foreach (ZipArchiveEntry slide in zip.Entries.Where(e => Regex.IsMatch(e.FullName, @"^ppt/slides/slide\d+\.xml$"))
                .OrderBy(e => int.Parse(Regex.Match(e.FullName, @"\d+").Value)))
            {
                Pages.Add(All(Xml(zip, slide.FullName), "p").Select(p => string.Concat(All(p, "t").Select(t => t.Value))).ToList());
            }
            XElement size = All(Xml(zip, "ppt/presentation.xml"), "sldSz").FirstOrDefault();
            PageWidth = Attr(size, "cx", PageWidth * 12700) / 12700;
            PageHeight = Attr(size, "cy", PageHeight * 12700) / 12700;
            TopMargin = BottomMargin = LeftMargin = RightMargin = 36;
        }

        /// <summary>
        /// One page a sheet, one line a row with the cells' values (shared strings resolved).
        /// </summary>
        void ReadWorkbook(ZipArchive zip)
        {
            XElement rels = Xml(zip, "xl/_rels/workbook.xml.rels"), shared = Xml(zip, "xl/sharedStrings.xml");
            List<string> strings = shared == null ? new List<string>() : All(shared, "si").Select(si => string.Concat(All(si, "t").Select(t => t.Value))).ToList();
            foreach (XElement sheet in All(Xml(zip, "xl/workbook.xml"), "sheet"))
            {
                SheetNames.Add((string)sheet.Attribute("name"));
                string id = sheet.Attributes().First(a => a.Name.LocalName == "id").Value;
                string target = (string)All(rels, "Relationship").First(r => (string)r.Attribute("Id") == id).Attribute("Target");
                XElement data = Xml(zip, target.StartsWith("/") ? target.Substring(1) : "xl/" + target);
                Pages.Add(All(data, "row").Select(row => string.Join("\t", All(row, "c").Select(c =>
                    (string)c.Attribute("t") == "s" ? strings[int.Parse(All(c, "v").First().Value)] : string.Concat(All(c, "v").Concat(All(c, "t")).Select(v => v.Value))))).ToList());
            }
        }

        static byte[] Concat(byte[] a, byte[] b)
        {
            return a.Concat(b).ToArray();
        }

        /// <summary>
        /// Cuts or pads (with 0x36) a hash to the length a key or an IV needs.
        /// </summary>
        static byte[] Fit(byte[] b, int length)
        {
            byte[] r = Enumerable.Repeat((byte)0x36, length).ToArray();
            Array.Copy(b, r, Math.Min(length, b.Length));
            return r;
        }

        static byte[] AesDecrypt(byte[] key, byte[] iv, byte[] data, int offset, int count)
        {
            using (Aes aes = Aes.Create())
            {
                aes.Mode = CipherMode.CBC;
                aes.Padding = PaddingMode.None;
                return aes.CreateDecryptor(key, Fit(iv, 16)).TransformFinalBlock(data, offset, count);
            }
        }

        /// <summary>
        /// Agile encryption (ECMA-376): the password hash, spun spinCount times, decrypts the
        /// package key, which decrypts the EncryptedPackage stream in 4096-byte segments. A missing
        /// or wrong password fails as in Office.
        /// </summary>
        static byte[] Decrypt(byte[] data, string password)
        {
            using (RootStorage root = RootStorage.Open(new MemoryStream(data)))
            {
                if (!root.TryOpenStream("EncryptedPackage", out CfbStream packageStream))
                {
                    throw new COMException("The file format is not recognized.");
                }
                if (password == null)
                {
                    throw new COMException("The password is incorrect.");
                }
                var package = new MemoryStream();
                packageStream.CopyTo(package);
                var info = new MemoryStream();
                root.OpenStream("EncryptionInfo").CopyTo(info);
                XElement xml = XElement.Parse(Encoding.UTF8.GetString(info.ToArray(), 8, (int)info.Length - 8));
                XElement keyData = All(xml, "keyData").First(), encryptedKey = All(xml, "encryptedKey").First();
                Func<XElement, string, byte[]> b64 = (e, name) => Convert.FromBase64String((string)e.Attribute(name));
                HashAlgorithm hash = HashAlgorithm.Create((string)encryptedKey.Attribute("hashAlgorithm"));
                byte[] h = hash.ComputeHash(Concat(b64(encryptedKey, "saltValue"), Encoding.Unicode.GetBytes(password)));
                for (int i = 0; i < (int)encryptedKey.Attribute("spinCount"); i++)
                {
                    h = hash.ComputeHash(Concat(BitConverter.GetBytes(i), h));
                }
                byte[] keyKey = Fit(hash.ComputeHash(Concat(h, new byte[] { 0x14, 0x6e, 0x0b, 0xe7, 0xab, 0xac, 0xd0, 0xd6 })), (int)encryptedKey.Attribute("keyBits") / 8);
                byte[] value = b64(encryptedKey, "encryptedKeyValue");
                byte[] key = Fit(AesDecrypt(keyKey, b64(encryptedKey, "saltValue"), value, 0, value.Length), (int)keyData.Attribute("keyBits") / 8);
                HashAlgorithm segmentHash = HashAlgorithm.Create((string)keyData.Attribute("hashAlgorithm"));
                byte[] encrypted = package.ToArray(), salt = b64(keyData, "saltValue");
                var plain = new MemoryStream();
                for (int i = 0; 8 + i * 4096 < encrypted.Length; i++)
                {
                    byte[] segment = AesDecrypt(key, segmentHash.ComputeHash(Concat(salt, BitConverter.GetBytes(i))), encrypted, 8 + i * 4096, Math.Min(4096, encrypted.Length - 8 - i * 4096));
                    plain.Write(segment, 0, segment.Length);
                }
                byte[] result = plain.ToArray().Take((int)BitConverter.ToInt64(encrypted, 0)).ToArray();
                if (result.Length < 2 || result[0] != 'P' || result[1] != 'K')
                {
                    throw new COMException("The password is incorrect.");
                }
                return result;
            }
        }

        /// <summary>
        /// Turns the pages: width and height swap when the orientation changes.
        /// </summary>
        public void Turn(bool landscape)
        {
            if (landscape != PageWidth > PageHeight)
            {
                float width = PageWidth;
                PageWidth = PageHeight;
                PageHeight = width;
            }
        }

        /// <summary>
        /// Page numbers of a range such as "1-3,5".
        /// </summary>
        public static HashSet<int> PageNumbers(string range)
        {
            var result = new HashSet<int>();
            foreach (string part in range.Split(','))
            {
                string[] ends = part.Split('-');
                for (int i = int.Parse(ends[0]); i <= int.Parse(ends[ends.Length - 1]); i++) result.Add(i);
            }
            return result;
        }

        /// <summary>
        /// The sheets the pages take with the current page setup: each page's lines, cut after
        /// as many lines as fit between the margins. Counting, saving and printing all use them.
        /// </summary>
        public List<List<string>> Sheets()
        {
            int fit = Math.Max(1, (int)((PageHeight - TopMargin - BottomMargin) / LineHeight));
            return Pages.SelectMany(lines => Enumerable.Range(0, Math.Max(1, (lines.Count + fit - 1) / fit)).Select(i => lines.Skip(i * fit).Take(fit).ToList())).ToList();
        }

        public int PageCount { get { return Sheets().Count; } }

        /// <summary>
        /// Writes each sheet's lines as a PDF page of the document's size.
        /// </summary>
        public void SavePdf(string path)
        {
            if (GlobalFontSettings.FontResolver == null)
            {
                GlobalFontSettings.FontResolver = new FailsafeFontResolver();
            }
            var pdf = new PdfDocument();
            var font = new XFont("Arial", 10);
            foreach (List<string> lines in Sheets())
            {
                PdfPage page = pdf.AddPage();
                page.Width = XUnit.FromPoint(PageWidth);
                page.Height = XUnit.FromPoint(PageHeight);
                using (XGraphics g = XGraphics.FromPdfPage(page))
                {
                    double y = TopMargin;
                    foreach (string line in lines)
                    {
                        g.DrawString(line, font, XBrushes.Black, LeftMargin, y += LineHeight);
                    }
                }
            }
            pdf.Save(path);
        }

        /// <summary>
        /// Prints the sheets (those in only, when given) to the named printer, or to the file
        /// toFile; sizes in points become hundredths of an inch.
        /// </summary>
        public void Print(string printer, int copies, bool collate, ICollection<int> only, string toFile, bool color)
        {
            var doc = new PrintDocument();
            doc.PrinterSettings.PrinterName = printer;
            doc.PrinterSettings.Copies = (short)copies;
            doc.PrinterSettings.Collate = collate;
            doc.PrinterSettings.PrintToFile = toFile != null;
            doc.PrinterSettings.PrintFileName = toFile;
            doc.DefaultPageSettings.Color = color;
            doc.DefaultPageSettings.PaperSize = new PaperSize("Custom", (int)(PageWidth * 100 / 72), (int)(PageHeight * 100 / 72));
            doc.DefaultPageSettings.Margins = new Margins((int)(LeftMargin * 100 / 72), (int)(RightMargin * 100 / 72), (int)(TopMargin * 100 / 72), (int)(BottomMargin * 100 / 72));
            var queue = new Queue<List<string>>(Sheets().Where((p, i) => only == null || only.Contains(i + 1)));
            using (var font = new Font(FontFamily.GenericSansSerif, 10))
            {
                doc.PrintPage += (sender, e) =>
                {
                    // Laid out in points as in SavePdf: Mono's printing drops text drawn in
                    // hundredths of an inch low on the page.
                    e.Graphics.PageUnit = GraphicsUnit.Point;
                    float y = TopMargin;
                    foreach (string line in queue.Dequeue())
                    {
                        e.Graphics.DrawString(line, font, Brushes.Black, LeftMargin, y);
                        y += LineHeight;
                    }
                    e.HasMorePages = queue.Count > 0;
                };
                if (queue.Count > 0) doc.Print();
            }
        }
    }
}
