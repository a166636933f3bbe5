using NetOffice;
using NetOffice.OfficeApi.Enums;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Xunit;
using Excel = NetOffice.ExcelApi;
using Ppt = NetOffice.PowerPointApi;
using Word = NetOffice.WordApi;

namespace Calvinor.Tests
{
    /// <summary>
    /// Plays the desktop client against the program's message loop, and the user who closes a
    /// document's window in the stand-in applications.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        class PeerReader : TextReader
        {
            public BlockingCollection<string> Lines = new BlockingCollection<string>();

            public override string ReadLine()
            {
                return Lines.TryTake(out string line, -1) ? line : null;
            }
        }

        class PeerWriter : TextWriter
        {
            public BlockingCollection<JObject> Lines = new BlockingCollection<JObject>();

            public override Encoding Encoding { get { return Encoding.UTF8; } }

            public override void WriteLine(string value)
            {
                Lines.Add(JObject.Parse(value));
            }
        }

        static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "Calvinor.Tests")).FullName;
        readonly PeerReader input = new PeerReader();
        readonly PeerWriter output = new PeerWriter();
        readonly Task program;

        public ProgramTests()
        {
            program = Task.Run(() => Program.Run(input, output));
        }

        public void Dispose()
        {
            input.Lines.CompleteAdding();
            program.Wait(10000);
        }

        /// <summary>
        /// A file of that name; the stand-in applications read plain text as a document.
        /// </summary>
        static string Sample(string name)
        {
            string path = Path.Combine(Dir, name);
            File.WriteAllText(path, "text");
            return path;
        }

        void Send(string name, JObject data)
        {
            input.Lines.Add(new JObject { ["name"] = name, ["data"] = data }.ToString(Formatting.None));
        }

        JObject Next(string name)
        {
            Assert.True(output.Lines.TryTake(out JObject message, 10000), "no " + name);
            Assert.Equal(name, (string)message["name"]);
            return (JObject)message["data"];
        }

        JObject Open(string id, string path, bool readOnly = false)
        {
            Send("openFile", new JObject { ["id"] = id, ["path"] = path, ["readOnly"] = readOnly });
            return Next("openFileRet");
        }

        /// <summary>
        /// The user closes the document: the program reports it until the client answers, then
        /// stops watching it.
        /// </summary>
        void CloseIsReported(string id, string path, Action close)
        {
            close();
            JObject closed = Next("fileClosed");
            Assert.Equal(id, (string)closed["id"]);
            Assert.Equal(path, (string)closed["path"]);
            Send("fileClosedRet", closed);
            Assert.False(output.Lines.TryTake(out _, 4000));
        }

        [Fact]
        public void WordDocumentIsOpenedAndItsCloseReported()
        {
            string path = Sample("report.docx");
            Assert.True((bool)Open("1", path)["stat"]);
            Word.Application word = Word.Application.GetActiveInstances().Last();
            Assert.Equal(path, word.ActiveWindow.Document.FullName);
            CloseIsReported("1", path, () => word.ActiveWindow.Close());
        }

        [Fact]
        public void WorkbookIsOpenedAndItsCloseReported()
        {
            string path = Sample("sheet.xlsx");
            Assert.True((bool)Open("2", path)["stat"]);
            Excel.Application excel = Excel.Application.GetActiveInstances().Last();
            Assert.Equal(path, excel.Workbooks.Cast<Excel.Workbook>().Single().FullName);
            CloseIsReported("2", path, () => excel.ActiveWindow.Close());
        }

        [Fact]
        public void PresentationIsOpenedReadOnlyAndItsCloseReported()
        {
            string path = Sample("slides.pptx");
            Assert.True((bool)Open("3", path, true)["stat"]);
            Ppt.Application powerPoint = Ppt.Application.GetActiveInstances().Last();
            Assert.Equal(MsoTriState.msoTrue, powerPoint.ActiveWindow.Presentation.ReadOnly);
            CloseIsReported("3", path, () => powerPoint.ActiveWindow.Close());
        }

        [Fact]
        public void TextIsOpenedInItsViewerAndItsCloseReported()
        {
            string path = Sample("notes.txt");
            JObject ret = Open("4", path);
            Assert.True((bool)ret["stat"]);
            Process viewer = Process.GetProcessById((int)ret["data"]["pid"]);
            CloseIsReported("4", path, () => viewer.Kill());
        }

        [Fact]
        public void UnknownSuffixIsRefused()
        {
            Assert.False((bool)Open("5", Sample("image.png"))["stat"]);
        }

        [Fact]
        public void MissingTextFileIsRefused()
        {
            Assert.False((bool)Open("9", Path.Combine(Dir, "missing.txt"))["stat"]);
        }

        [Fact]
        public void DocumentAlreadyOpenIsFoundAndWatched()
        {
            string path = Sample("open.docx");
            Word.Application word = new Word.Application(new COMObject("Word.Application"));
            word.Documents.Open(path, false, false);
            // asked twice, it is still watched once
            for (int i = 0; i < 2; i++)
            {
                Send("checkFileIsOpen", new JObject { ["path"] = path, ["info"] = "client" });
                Assert.True((bool)Next("CheckFileOpenRet")["stat"]);
            }
            CloseIsReported("", path, () => word.ActiveWindow.Close());
        }

        [Fact]
        public void FileAlreadyWatchedReusesItsMonitor()
        {
            string path = Sample("twice.docx");
            Open("6", path);
            Assert.True((bool)Open("7", path)["stat"]);
            Assert.Single(Word.Application.GetActiveInstances().SelectMany(app => app.Documents.Cast<Word.Document>()), doc => doc.FullName == path);
            CloseIsReported("7", path, () => Word.Application.GetActiveInstances().Last().ActiveWindow.Close());
        }

        [Fact]
        public void EndOfInputStopsTheWatch()
        {
            string path = Sample("last.docx");
            Open("8", path);
            input.Lines.CompleteAdding();
            Assert.True(program.Wait(10000));
            Word.Application.GetActiveInstances().Last().ActiveWindow.Close();
            Assert.False(output.Lines.TryTake(out _, 4000));
        }
    }
}
