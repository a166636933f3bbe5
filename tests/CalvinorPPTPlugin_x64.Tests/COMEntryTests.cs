using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using CalvinorPPTPlugin_x64;
using Microsoft.Win32;
using NetOffice.OfficeApi;
using NetOffice.OfficeApi.Enums;
using NetOffice.PowerPointApi;
using NetOffice.Tools;
using OfficeHost;
using Xunit;

namespace CalvinorPPTPlugin_x64.Tests
{
    /// <summary>
    /// The add-in as PowerPoint runs it: connected to a PowerPoint with a presentation open, its
    /// ribbon callbacks called, its message boxes read and closed as the host example does, and
    /// the desktop client stand-in answering on its pipe.
    /// </summary>
    public class COMEntryTests : IDisposable
    {
        static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "CalvinorPPTPlugin_x64.Tests")).FullName;
        readonly string disk = "disk" + Guid.NewGuid().ToString("N");
        readonly string deck = Path.Combine(Dir, "deck.pptx");
        readonly Application application = new Application();
        readonly COMEntry addin = new COMEntry();
        Process client;

        public COMEntryTests()
        {
            File.WriteAllText(deck, "Slide one");
            application.Presentations.Open(deck);
        }

        void Connect(string version = "16.0")
        {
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
        public void RegisterWritesAndUnregisterRemovesPowerPointsAddinKey()
        {
            const string key = @"Software\Microsoft\Office\PowerPoint\Addins\CalvinorPPTPlugin_x64";
            Assert.Equal(new object[] { 3, "", "" }, Client.Host("/register", typeof(COMEntry), Registry.LocalMachine, key));
            Assert.Null(Client.Host("/unregister", typeof(COMEntry), Registry.LocalMachine, key));
        }

        [Fact]
        public void OldOfficeGetsTheClassicButtonWhoseClickUploads()
        {
            StartClient();
            Connect("12.0");
            CommandBarButton button = (CommandBarButton)application.ActivePresentation.CommandBars["Standard"].Controls["上传至网盘"];
            Assert.Equal("将当前文档上传至网盘", button.TooltipText);
            Assert.Equal(MsoButtonStyle.msoButtonIconAndCaption, button.Style);
            Assert.Equal(32, button.Picture.Width);

            button.Execute();

            Assert.Equal("文件上传: deck.pptx已成功上传至网盘", Screen.NextMessageBox(20000));
            Assert.NotNull(Client.Stored(disk, "/deck.pptx"));
        }

        [Fact]
        public void GivesTheRibbonForPresentationsOnly()
        {
            Connect();
            Assert.Empty(application.ActivePresentation.CommandBars["Standard"].Controls.Items);
            string ribbon = addin.GetCustomUI("Microsoft.PowerPoint.Presentation");
            Assert.Contains("onLoad=\"LoadAction\"", ribbon);
            Assert.Contains("onAction=\"UploadAttachments\"", ribbon);
            Assert.Contains("onAction=\"OpenWebsite\"", ribbon);
            Assert.Equal("", addin.GetCustomUI("Microsoft.Word.Document"));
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
        public void UploadsTheSavedPresentationWithTheButtonDisabledMeanwhile()
        {
            StartClient();
            Connect();
            Assert.True(addin.OnGetPressedBtn(null));
            addin.UploadAttachments(null);
            Thread.Sleep(1000);
            Assert.False(addin.OnGetPressedBtn(null));

            Assert.Equal("文件上传: deck.pptx已成功上传至网盘", Screen.NextMessageBox(20000));
            Assert.Equal("Slide one", File.ReadAllText(Client.Stored(disk, "/deck.pptx")));
            Thread.Sleep(500);
            Assert.True(addin.OnGetPressedBtn(null));
        }

        [Fact]
        public void SavesAnUnsavedPresentationFirst()
        {
            StartClient();
            Connect();
            application.ActivePresentation.Saved = MsoTriState.msoFalse;

            Assert.Equal("文件上传: deck.pptx已成功上传至网盘", Upload());
            Assert.Equal(MsoTriState.msoTrue, application.ActivePresentation.Saved);
        }

        [Fact]
        public void NoOpenPresentationShowsItsMessage()
        {
            StartClient();
            Connect();
            application.ActiveWindow.Close();

            Assert.Equal("请保存选择文档: 当前没有文档打开", Upload());
        }

        [Fact]
        public void APresentationNotOnDiskShowsItsMessage()
        {
            StartClient();
            Connect();
            File.Delete(deck);

            Assert.Equal("文件不存在: 请先将文档保存至本地，再选择“上传至网盘”", Upload());
            Assert.Null(Client.Stored(disk, "/deck.pptx"));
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
        public void AClientThatDoesNotAnswerIsStartedFromItsInstallPath()
        {
            Connect();
            Assert.True(Client.StartsTheLauncher(() => addin.UploadAttachments(null)));
        }

        [Fact]
        public void OpenWebsiteHandsTheConfiguredAddressOn()
        {
            string log = Path.Combine(Dir, "browser.log");
            File.Delete(log);
            Environment.SetEnvironmentVariable("BROWSER_LOG", log);
            Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/Browser")) + ":" + Environment.GetEnvironmentVariable("PATH"));
            Connect();

            addin.OpenWebsite(null);

            for (int i = 0; i < 50 && !File.Exists(log); i++)
                Thread.Sleep(100);
            Assert.Equal("xdg-open http://127.0.0.1/", File.ReadAllText(log).Trim());
        }
    }
}
