using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using OpenMcdf;
using Resources;

namespace DocumentExport.Tests
{
    /// <summary>
    /// Runs the program and makes the files it reads: small Office documents, a PDF, an image, a
    /// text file, a password-protected document and UTF-16 INI configs.
    /// </summary>
    static class Samples
    {
        public static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "DocumentExport.Tests")).FullName;

        const string W = "xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\"";
        const string P = "xmlns:p=\"http://schemas.openxmlformats.org/presentationml/2006/main\" xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\"";
        const string S = "xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\" xmlns:r=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships\"";

        /// <summary>
        /// Runs DocumentExport.exe under Mono and returns what it wrote to stdout.
        /// </summary>
        public static string Run(params string[] args)
        {
            string exe = Path.Combine(Path.GetDirectoryName(typeof(Samples).Assembly.Location), "DocumentExport.exe");
            var start = new ProcessStartInfo("mono", string.Join(" ", new[] { exe }.Concat(args).Select(a => "\"" + a + "\""))) { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process p = Process.Start(start))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        /// <summary>
        /// The result line the program prints for a code.
        /// </summary>
        public static string Result(ConversionResult result)
        {
            return StringTable.LookupText55() + (int)result;
        }

        /// <summary>
        /// An access token made ageMs milliseconds ago, by the rule Print checks.
        /// </summary>
        public static string Token(int ageMs)
        {
            return Convert.ToBase64String(BitConverter.GetBytes((uint)(Environment.TickCount - ageMs) ^ 2047u));
        }

        /// <summary>
        /// The PDFs in the PDF queue's folder: cups-pdf writes to ~/PDF of the printing user, the
        /// home that /etc/passwd names.
        /// </summary>
        public static string[] Pdfs()
        {
            string folder = File.ReadAllLines("/etc/passwd").First(line => line.StartsWith(Environment.UserName + ":")).Split(':')[5] + "/PDF";
            return Directory.Exists(folder) ? Directory.GetFiles(folder, "*.pdf") : new string[0];
        }

        /// <summary>
        /// Waits up to 30 s for a PDF landed since before whose reading by a poppler tool (args with
        /// the file for {0}) passes found, and returns that reading; "" when none lands. Other jobs
        /// may land in the folder meanwhile.
        /// </summary>
        public static string Landed(string[] before, string tool, string args, Func<string, bool> found)
        {
            for (int i = 0; i < 60; i++, Thread.Sleep(500))
            {
                foreach (string pdf in Pdfs().Except(before))
                {
                    var start = new ProcessStartInfo(tool, string.Format(args, "\"" + pdf + "\"")) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
                    using (Process p = Process.Start(start))
                    {
                        string output = p.StandardOutput.ReadToEnd();
                        p.WaitForExit();
                        if (found(output)) return output;
                    }
                }
            }
            return "";
        }

        static string Zip(string name, Dictionary<string, string> entries)
        {
            string path = Path.Combine(Dir, name);
            File.Delete(path);
            using (ZipArchive zip = ZipFile.Open(path, ZipArchiveMode.Create))
            {
                foreach (var entry in entries)
                {
                    using (var writer = new StreamWriter(zip.CreateEntry(entry.Key).Open())) writer.Write(entry.Value);
                }
            }
            return path;
        }

        /// <summary>
        /// Three pages, split by two page breaks.
        /// </summary>
        public static string Docx()
        {
            return Zip("doc.docx", new Dictionary<string, string> { ["word/document.xml"] = "<w:document " + W + "><w:body>"
                + "<w:p><w:r><w:t>First page</w:t><w:br w:type=\"page\"/></w:r></w:p><w:p><w:r><w:t>Second page</w:t><w:br w:type=\"page\"/></w:r></w:p>"
                + "<w:p><w:r><w:t>Third page</w:t></w:r></w:p><w:sectPr><w:pgSz w:w=\"11906\" w:h=\"16838\"/></w:sectPr></w:body></w:document>" });
        }

        /// <summary>
        /// Paragraphs "Paragraph 0" to "Paragraph count-1", with no page break.
        /// </summary>
        public static string Paragraphs(int count)
        {
            return Zip("long.docx", new Dictionary<string, string> { ["word/document.xml"] = "<w:document " + W + "><w:body>"
                + string.Concat(Enumerable.Range(0, count).Select(i => "<w:p><w:r><w:t>Paragraph " + i + "</w:t></w:r></w:p>")) + "</w:body></w:document>" });
        }

        public static string Pptx()
        {
            var entries = new Dictionary<string, string> { ["ppt/presentation.xml"] = "<p:presentation " + P + "><p:sldSz cx=\"9144000\" cy=\"6858000\"/></p:presentation>" };
            for (int i = 1; i <= 2; i++)
            {
                entries["ppt/slides/slide" + i + ".xml"] = "<p:sld " + P + "><p:cSld><p:spTree><p:sp><p:txBody><a:p><a:r><a:t>Slide " + i + "</a:t></a:r></a:p></p:txBody></p:sp></p:spTree></p:cSld></p:sld>";
            }
            return Zip("deck.pptx", entries);
        }

        public static string Xlsx()
        {
            string[] names = { "Costs", "Sales", "Notes" };
            var entries = new Dictionary<string, string>
            {
                ["xl/workbook.xml"] = "<workbook " + S + "><sheets>" + string.Concat(names.Select((n, i) => "<sheet name=\"" + n + "\" sheetId=\"" + (i + 1) + "\" r:id=\"rId" + (i + 1) + "\"/>")) + "</sheets></workbook>",
                ["xl/_rels/workbook.xml.rels"] = "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\">"
                    + string.Concat(names.Select((n, i) => "<Relationship Id=\"rId" + (i + 1) + "\" Target=\"worksheets/sheet" + (i + 1) + ".xml\"/>")) + "</Relationships>",
                ["xl/sharedStrings.xml"] = "<sst " + S + "><si><t>Item</t></si></sst>"
            };
            for (int i = 1; i <= 3; i++)
            {
                entries["xl/worksheets/sheet" + i + ".xml"] = "<worksheet " + S + "><sheetData><row r=\"1\"><c r=\"A1\" t=\"s\"><v>0</v></c><c r=\"B1\"><v>" + i + "</v></c></row></sheetData></worksheet>";
            }
            return Zip("book.xlsx", entries);
        }

        public static string Pdf()
        {
            string path = Path.Combine(Dir, "two.pdf");
            var pdf = new PdfSharp.Pdf.PdfDocument();
            pdf.AddPage();
            pdf.AddPage();
            pdf.Save(path);
            return path;
        }

        public static string Png()
        {
            string path = Path.Combine(Dir, "image.png");
            using (var image = new Bitmap(60, 40))
            {
                using (Graphics g = Graphics.FromImage(image)) g.Clear(Color.Red);
                image.Save(path);
            }
            return path;
        }

        public static string Txt()
        {
            string path = Path.Combine(Dir, "note.txt");
            File.WriteAllText(path, "line one\nline two\n");
            return path;
        }

        static byte[] Hash(params byte[][] parts)
        {
            using (SHA512 sha = SHA512.Create()) return sha.ComputeHash(parts.SelectMany(b => b).ToArray());
        }

        static byte[] Aes256(byte[] key, byte[] iv, byte[] data)
        {
            using (Aes aes = Aes.Create())
            {
                aes.Padding = PaddingMode.None;
                return aes.CreateEncryptor(key.Take(32).ToArray(), iv.Take(16).ToArray()).TransformFinalBlock(data, 0, data.Length);
            }
        }

        /// <summary>
        /// Encrypts an OOXML file with a password the way Office does (ECMA-376 agile encryption,
        /// AES-256 and SHA-512) into a compound file.
        /// </summary>
        public static string Encrypt(string source, string password)
        {
            string path = Path.Combine(Dir, "protected" + Path.GetExtension(source));
            var random = new Random(7);
            Func<int, byte[]> bytes = n => { var b = new byte[n]; random.NextBytes(b); return b; };
            byte[] keySalt = bytes(16), passwordSalt = bytes(16), key = bytes(32), verifier = bytes(16), plain = File.ReadAllBytes(source);
            byte[] h = Hash(passwordSalt, Encoding.Unicode.GetBytes(password));
            for (int i = 0; i < 1000; i++) h = Hash(BitConverter.GetBytes(i), h);
            Func<byte[], byte[], byte[]> wrap = (block, data) => Aes256(Hash(h, block), passwordSalt, data);
            var package = new MemoryStream();
            package.Write(BitConverter.GetBytes((long)plain.Length), 0, 8);
            for (int i = 0; i * 4096 < plain.Length; i++)
            {
                byte[] segment = plain.Skip(i * 4096).Take(4096).ToArray();
                Array.Resize(ref segment, (segment.Length + 15) / 16 * 16);
                byte[] encrypted = Aes256(key, Hash(keySalt, BitConverter.GetBytes(i)), segment);
                package.Write(encrypted, 0, encrypted.Length);
            }
            string info = "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><encryption xmlns=\"http://schemas.microsoft.com/office/2006/encryption\" xmlns:p=\"http://schemas.microsoft.com/office/2006/keyEncryptor/password\">"
                + "<keyData saltSize=\"16\" blockSize=\"16\" keyBits=\"256\" hashSize=\"64\" cipherAlgorithm=\"AES\" cipherChaining=\"ChainingModeCBC\" hashAlgorithm=\"SHA512\" saltValue=\"" + Convert.ToBase64String(keySalt) + "\"/>"
                + "<keyEncryptors><keyEncryptor uri=\"http://schemas.microsoft.com/office/2006/keyEncryptor/password\"><p:encryptedKey spinCount=\"1000\" saltSize=\"16\" blockSize=\"16\" keyBits=\"256\" hashSize=\"64\" cipherAlgorithm=\"AES\" cipherChaining=\"ChainingModeCBC\" hashAlgorithm=\"SHA512\" saltValue=\"" + Convert.ToBase64String(passwordSalt)
                + "\" encryptedVerifierHashInput=\"" + Convert.ToBase64String(wrap(new byte[] { 0xfe, 0xa7, 0xd2, 0x76, 0x3b, 0x4b, 0x9e, 0x79 }, verifier))
                + "\" encryptedVerifierHashValue=\"" + Convert.ToBase64String(wrap(new byte[] { 0xd7, 0xaa, 0x0f, 0x6d, 0x30, 0x61, 0x34, 0x4e }, Hash(verifier)))
                + "\" encryptedKeyValue=\"" + Convert.ToBase64String(wrap(new byte[] { 0x14, 0x6e, 0x0b, 0xe7, 0xab, 0xac, 0xd0, 0xd6 }, key)) + "\"/></keyEncryptor></keyEncryptors></encryption>";
            File.Delete(path);
            using (RootStorage root = RootStorage.Create(path, OpenMcdf.Version.V3, StorageModeFlags.None))
            {
                byte[] header = new byte[] { 4, 0, 4, 0, 0x40, 0, 0, 0 }.Concat(Encoding.UTF8.GetBytes(info)).ToArray();
                using (CfbStream stream = root.CreateStream("EncryptionInfo")) stream.Write(header, 0, header.Length);
                using (CfbStream stream = root.CreateStream("EncryptedPackage")) package.WriteTo(stream);
            }
            return path;
        }

        /// <summary>
        /// Writes a UTF-16 INI file: the file section, then the print section.
        /// </summary>
        public static string Config(string name, Dictionary<string, string> file, Dictionary<string, string> print)
        {
            string path = Path.Combine(Dir, name);
            var text = new StringBuilder("[" + StringTable.LookupText15() + "]\r\n");
            foreach (var pair in file) text.Append(pair.Key + "=" + pair.Value + "\r\n");
            text.Append("[" + StringTable.LookupText23() + "]\r\n");
            foreach (var pair in print) text.Append(pair.Key + "=" + pair.Value + "\r\n");
            File.WriteAllText(path, text.ToString(), Encoding.Unicode);
            return path;
        }
    }
}
