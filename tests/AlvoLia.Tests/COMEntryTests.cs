using System;
using System.Diagnostics;
using System.IO;
using AlvoLia;
using CalvinorPPTPlugin_x64.Tests;
using ClosedXML.Excel;
using Microsoft.Win32;
using NetOffice.ExcelApi;
using NetOffice.OfficeApi;
using NetOffice.Tools;
using OfficeHost;
using Xunit;

namespace AlvoLia.Tests
{
    /// <summary>
    /// The add-in as Excel runs it: connected to an Excel with a workbook open, its ribbon
    /// callbacks called, its message boxes read and closed as the host example does, and the
    /// desktop client stand-in answering on its pipe.
    /// </summary>
    public class COMEntryTests : IDisposable
    {
        static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "AlvoLia.Tests")).FullName;
        readonly string disk = "disk" + Guid.NewGuid().ToString("N");
        readonly string book = Path.Combine(Dir, "book.xlsx");
        readonly Application application = new Application();
        readonly COMEntry addin = new COMEntry();
        Process client;

        public COMEntryTests()
        {
            using (XLWorkbook workbook = new XLWorkbook())
            {
                workbook.AddWorksheet("Sheet1").Cell(1, 1).Value = "Total";
                workbook.SaveAs(book);
            }
        }

        void Connect(string version = "16.0", bool open = true)
        {
            if (open)
                application.Workbooks.Open(book);
            application.Version = version;
            Array custom = new object[0];
            ((IDTExtensibility2)addin).OnConnection(application, ext_ConnectMode.ext_cm_Startup, null, ref custom);
            ((IDTExtensibility2)addin).OnStartupComplete(ref custom);
        }

        void StartClient(string option = "")
        {
            client = Client.StartAddinSide(disk, option);
        }

        string Upload()
        {
            addin.UploadAttachments(null);
            return Screen.NextMessageBox(20000);
        }

        public void Dispose()
        {
            Array custom = new object[0];
            ((IDTExtensibility2)addin).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
            if (client != null && !client.HasExited)
                client.Kill();
        }

        [Fact]
        public void RegisterWritesAndUnregisterRemovesExcelsAddinKey()
        {
            const string key = @"Software\Microsoft\Office\Excel\Addins\AlvoLia";
            Assert.Equal(new object[] { 3, "", "" }, Client.Host("/register", typeof(COMEntry), Registry.CurrentUser, key));
            Assert.Null(Client.Host("/unregister", typeof(COMEntry), Registry.CurrentUser, key));
        }

        [Fact]
        public void OldExcelGetsTheClassicButtonWhoseClickUploads()
        {
            StartClient();
            Connect("12.0");
            CommandBarButton button = (CommandBarButton)application.ActiveWorkbook.CommandBars["Standard"].Controls["上传至网盘"];
            Assert.Equal("将当前文档上传至网盘", button.TooltipText);
            Assert.Equal(32, button.Picture.Width);

            button.Execute();

            Assert.Equal("文件上传: book.xlsx已成功上传至网盘", Screen.NextMessageBox(20000));
            Assert.NotNull(Client.Stored(disk, "/book.xlsx"));
        }

        [Fact]
        public void GivesTheRibbonForWorkbooksOnly()
        {
            Connect();
            Assert.Empty(application.ActiveWorkbook.CommandBars["Standard"].Controls.Items);
            Assert.Contains("onAction=\"UploadAttachments\"", addin.GetCustomUI("Microsoft.Excel.Workbook"));
            Assert.Equal("", addin.GetCustomUI("Microsoft.PowerPoint.Presentation"));
        }

        [Fact]
        public void LabelsTooltipAndImageComeFromTheConfigAndTheLogo()
        {
            Connect();
            Assert.Equal("网盘", addin.GetMailGroupLabel(null));
            Assert.Equal("上传至网盘", addin.GetUploadLabel(null));
            Assert.Equal("将当前文档上传至网盘", addin.onGetDescriptionBtn(null));
            Assert.Equal(32, addin.GetButtonImage(null).Height);
        }

        [Fact]
        public void SavesAChangedWorkbookAndUploadsIt()
        {
            StartClient();
            Connect();
            File.SetLastWriteTime(book, new DateTime(2000, 1, 1));
            application.ActiveWorkbook.Saved = false;

            Assert.Equal("文件上传: book.xlsx已成功上传至网盘", Upload());
            Assert.True(File.GetLastWriteTime(book).Year > 2000);
            Assert.NotNull(Client.Stored(disk, "/book.xlsx"));
        }

        [Fact]
        public void NotLoggedInShowsItsMessageAndTheClientsMainWindow()
        {
            StartClient("--not-logged-in");
            Connect();

            Assert.Equal("文件上传: 请先登录网盘，再进行上传", Upload());
            client.Kill();
            client.WaitForExit();
            Assert.Contains("\"action\":\"show_main_win\"", client.StandardOutput.ReadToEnd());
        }

        [Fact]
        public void NoWorkbookShowsItsMessage()
        {
            StartClient();
            Connect(open: false);

            Assert.Equal("请保存选择文档: 当前没有文档打开", Upload());
        }

        [Fact]
        public void AWorkbookNotOnDiskShowsItsMessage()
        {
            StartClient();
            Connect();
            File.Delete(book);

            Assert.Equal("文件不存在: 请先将文档保存至本地，再选择“上传至网盘”", Upload());
        }

        [Fact]
        public void ADoubleClickDisablesTheButtonAndAChangeEnablesIt()
        {
            Connect();
            addin.LoadAction(new Ribbon());
            Assert.True(addin.OnGetPressedBtn(null));

            application.DoubleClick();
            Assert.False(addin.OnGetPressedBtn(null));

            application.SendKeys("1");
            Assert.True(addin.OnGetPressedBtn(null));
        }

        [Fact]
        public void OnOldExcelAChangeEnablesTheButtonAgain()
        {
            Connect("12.0");
            CommandBarButton button = (CommandBarButton)application.ActiveWorkbook.CommandBars["Standard"].Controls["上传至网盘"];
            application.DoubleClick();
            Assert.False(button.Enabled);

            application.SendKeys("1");
            Assert.True(button.Enabled);
        }

        [Fact]
        public void AClientThatDoesNotAnswerIsStartedFromItsInstallPath()
        {
            Connect();
            Assert.True(Client.StartsTheLauncher(() => addin.UploadAttachments(null)));
        }

        class Ribbon : IRibbonUI
        {
            public void Invalidate() { }

            public void InvalidateControl(string ControlID) { }
        }
    }
}
