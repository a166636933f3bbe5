using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace PeldaVex.Tests
{
    /// <summary>
    /// Every job runs through the OfficeHost example, as a user runs it, on the installed layout:
    /// DalneNo.exe and evriza.exe in the install folder, the add-in in its Addin folder below.
    /// </summary>
    public class AddinTests
    {
        const string KeyName = @"Software\Evriza PDF Creator (Printer)";
        static readonly string Work = Path.Combine(Path.GetTempPath(), "peldavex-" + Guid.NewGuid().ToString("N"));
        static readonly string Install = Path.Combine(Work, "PDF Printer");
        static readonly string Addin = Path.Combine(Install, "Addin", "PeldaVex.dll");
        static readonly string Document = Path.Combine(Work, "Report.txt");
        static readonly string Data = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Evriza");

        // Mono keeps the registry under $HOME/.mono/registry and reads HOME once at start-up, so build.sh
        // starts the runner with HOME set to a fresh temporary folder; the add-in and DalneNo share it.
        static AddinTests()
        {
            // The build lays the install out in the output folder; each run takes a copy of its own.
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            Directory.CreateDirectory(Path.GetDirectoryName(Addin));
            foreach (string file in new[] { "DalneNo.exe", "evriza.exe" }.Select(f => Path.Combine(bin, f)).Concat(Directory.GetFiles(Path.Combine(bin, "Addin"))))
                File.Copy(file, file.Replace(bin, Install + "/"));
            File.WriteAllText(Document, "Quarterly report");
        }

        [Fact]
        public async Task RegisterWritesAndUnregisterRemovesTheAddinKeys()
        {
            const string clsid = @"CLSID\{65E09829-E3FE-4E27-89D9-AA3D7408B736}";
            string[] hosts = { "Word", "Excel" };
            await Host("/register", Addin, "PeldaVex.Addin");
            Assert.NotNull(Registry.ClassesRoot.OpenSubKey(clsid + @"\Programmable"));
            Assert.Equal(new Uri(Addin).AbsoluteUri, new Uri((string)Registry.ClassesRoot.OpenSubKey(clsid + @"\InprocServer32\1.0.0.0").GetValue("CodeBase")).AbsoluteUri);
            foreach (string host in hosts)
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Office\" + host + @"\AddIns\PeldaVex.Addin"))
                {
                    Assert.Equal(3, key.GetValue("LoadBehavior"));
                    Assert.Equal("PeldaVex", key.GetValue("FriendlyName"));
                }
            await Host("/unregister", Addin, "PeldaVex.Addin");
            Assert.Null(Registry.ClassesRoot.OpenSubKey(clsid + @"\Programmable"));
            foreach (string host in hosts)
                Assert.Null(Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Office\" + host + @"\AddIns\PeldaVex.Addin"));
        }

        [Fact]
        public async Task ConnectionRunsDalneNoOnlyWithoutVersionDate()
        {
            await FreshInstall();
            Assert.Equal(Install, Value("InstallPath"));
            Registry.CurrentUser.CreateSubKey(KeyName).DeleteValue("InstallPath");
            await Run("Word");
            Assert.Null(Value("InstallPath"));
        }

        [Fact]
        public async Task StartupCopiesTheIniAndReadsTheLetterheadAndTheKey()
        {
            await FreshInstall();
            string output = await Run("Word", "EvrizaLetterHead", "EvrizaBuy");
            Assert.Contains("EvrizaLetterHead GetScreentip: Add Letter Head to PDF is now Switched ON", output);
            Assert.Contains("EvrizaBuy ButtonVisibilty: False", output);

            const string ini = "[Overlay]\nMetofZonder=0\n[Product]\nKey=Free\n";
            File.WriteAllText(Ini, ini);
            output = await Run("Word", "EvrizaLetterHead", "EvrizaBuy");
            Assert.Contains("EvrizaLetterHead GetScreentip: Add Letter Head to PDF is now Switched OFF", output);
            Assert.Contains("EvrizaBuy ButtonVisibilty: True", output);
            Assert.Equal(ini, File.ReadAllText(Path.Combine(Data, "system32.ini")));
        }

        [Fact]
        public async Task LetterheadToggleFlipsAndSavesMetofZonder()
        {
            await FreshInstall();
            File.WriteAllText(Ini, "[overlay]\r\nmetofzonder = 0\r\n[Run]\r\nLastSet=A\r\n");
            string output = await Run("Word", "EvrizaLetterHead");
            Assert.Contains("InvalidateControl EvrizaLetterHead\nEvrizaLetterHead GetImage: picture 32x32\nEvrizaLetterHead GetScreentip: Add Letter Head to PDF is now Switched ON", output.Replace("\r", ""));
            Assert.Equal(new[] { "[overlay]", "MetofZonder=1", "[Run]", "LastSet=A" }, File.ReadAllLines(Ini));
        }

        [Fact]
        public async Task GetCustomUIListsTheFlaggedLetterheadSetsInOrderAndChoosingOneWritesLastSet()
        {
            await FreshInstall();
            File.WriteAllText(Path.Combine(Data, "evriza_ovldb.txt"), "1;2;Brief B\n0;1;Hidden\n1;1;Brief A\n");
            File.WriteAllText(Ini, "");
            string output = await Run("Word", "LetterheadSet=Brief B");
            Assert.Contains("<item id=\"LetterHead_Def\" label=\"Default\" /><item id=\"Brief A\" label=\"Brief A\" /><item id=\"Brief B\" label=\"Brief B\" /></dropDown>", output);
            Assert.Contains("LetterheadSet LetterheadSetItem_SelectIndex: 0", output);
            Assert.Equal(new[] { "[Run]", "LastSet=Brief B" }, File.ReadAllLines(Ini));
            Assert.Contains("LetterheadSet LetterheadSetItem_SelectIndex: 2", await Run("Word", "LetterheadSet"));
        }

        [Fact]
        public async Task EmailAndPrintPrintTheDocumentStartEvrizaWithThePdfAndRestoreTheRegistry()
        {
            await FreshInstall();
            Registry.CurrentUser.CreateSubKey(KeyName).SetValue("BypassSaveAs", "0");
            string pdf = Pdf;
            await Run("Word", "EvrizaEmailAttach", "EvrizaPrint");
            Assert.Equal(new[] { pdf + " /e /o /a+ | " + pdf + " exists", pdf + " /p /o /a+ | " + pdf + " exists" }, Log());
            Assert.Equal("0", Value("BypassSaveAs"));
            Assert.Equal((string)Value("LocalAppData") + @"temp\", Value("OutputFile"));
            Assert.Equal("1", Value("ViewPDF"));
            Assert.False(File.Exists(pdf));
        }

        [Fact]
        public async Task ExcelPrintsThroughThePrinterOnItsPort()
        {
            await FreshInstall();
            string pdf = Pdf;
            await Run("Excel", "EvrizaPrint");
            Assert.Empty(Log());
            Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows NT\CurrentVersion\Devices").SetValue("Evriza PDF Creator (Printer)", "winspool,Ne10:");
            await Run("Excel", "EvrizaPrint");
            Assert.Equal(new[] { pdf + " /p /o /a+ | " + pdf + " exists" }, Log());
        }

        [Fact]
        public async Task FolderAndMagicWandOfferTheSaveDialog()
        {
            await FreshInstall();
            string pdf = Pdf;
            // The dialog opens in Documents first, then in the folder saved last, with the document's name.
            string documents = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            await Run("Word", "EvrizaFolder");
            Assert.True(File.Exists(Path.Combine(documents, "Report.pdf")));
            Assert.Equal(new[] { "[SaveAs]", "LastSavedPath=" + documents }, File.ReadAllLines(Path.Combine(Data, "ribbon.ini")));

            string folder = Path.Combine(Work, "Saved");
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(Data, "ribbon.ini"), "[SaveAs]\nLastSavedPath=" + folder + "\n");
            await Run("Word", "EvrizaMagicWand");
            Assert.True(File.Exists(Path.Combine(folder, "Report.pdf")));
            Assert.Equal(new[] { pdf + " /f /o /a+ | " + pdf + " exists", pdf + " /m /o /a+ | " + pdf + " exists" }, Log());
        }

        [Fact]
        public async Task SettingsHelpAndBuyStartEvriza()
        {
            await FreshInstall();
            await Run("Word", "EvrizaSettings", "EvrizaHelp", "EvrizaBuy");
            Assert.Equal(new[] { "/s", "/faq-ribbon", "/buy" }, Log());
        }


        /// <summary>
        /// Runs the host on a thread of its own, as Office's is, and leaves the thread pool free: the
        /// host waits for the add-in's work there. A save dialog that comes up is answered with Save.
        /// </summary>
        static Task<string> Host(params string[] args)
        {
            var done = new TaskCompletionSource<string>(TaskCreationOptions.RunContinuationsAsynchronously);
            var thread = new Thread(() =>
            {
                var timer = new System.Windows.Forms.Timer { Interval = 200 };
                timer.Tick += (sender, e) =>
                {
                    foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                        foreach (Button button in Controls(form).OfType<Button>().Where(b => b.Text.Replace("&", "") == "Save"))
                            button.PerformClick();
                };
                timer.Start();
                // Windows Forms sets the console anew when it starts: the output is taken after that.
                var output = new StringWriter();
                TextWriter console = Console.Out;
                Console.SetOut(output);
                Exception error = null;
                try
                {
                    MethodInfo main = Assembly.Load("OfficeHost").GetType("OfficeHost.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
                    Assert.Equal(0, main.Invoke(null, new object[] { args }));
                }
                catch (Exception e)
                {
                    error = e;
                }
                timer.Dispose();
                Console.SetOut(console);
                if (error == null)
                    done.SetResult(output.ToString());
                else
                    done.SetException(error);
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            return done.Task;
        }

        static IEnumerable<Control> Controls(Control parent)
        {
            return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(Controls(c)));
        }

        static Task<string> Run(string application, params string[] controls)
        {
            return Host(new[] { Addin, "PeldaVex.Addin", application, Document }.Concat(controls).ToArray());
        }

        /// <summary>
        /// A fresh install: no printer key, no ini, no evriza.log; the first connection runs DalneNo.
        /// </summary>
        static async Task FreshInstall()
        {
            Registry.CurrentUser.DeleteSubKeyTree(KeyName, false);
            if (Directory.Exists(Data)) Directory.Delete(Data, true);
            Directory.CreateDirectory(Data);
            File.Delete(Path.Combine(Install, "evriza.log"));
            await Run("Word");
        }

        static object Value(string name)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(KeyName))
                return key == null ? null : key.GetValue(name);
        }

        static string[] Log()
        {
            string log = Path.Combine(Install, "evriza.log");
            return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
        }

        /// <summary>
        /// The temp PDF as evriza.exe gets it: Mono reads the "\\" after LocalAppData as one backslash.
        /// </summary>
        static string Pdf { get { return ((string)Value("LocalAppData")).TrimEnd('\\') + @"\temp\Report.pdf"; } }

        static string Ini { get { return Path.Combine(Data, Path.GetFileName(Install) + ".ini"); } }
    }
}
