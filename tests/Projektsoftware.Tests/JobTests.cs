using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using ClosedXML.Excel;
using GMap.NET.WindowsForms;
using MIT_SCAN_TX_Lib;
using Projektsoftware;
using Xunit;

// The windows of Windows Forms under Mono share one message loop: the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Projektsoftware.Tests
{
    /// <summary>
    /// The jobs of the main window, each through the window's own handlers. Data sets come in behind the licence
    /// check: the stick is read by the program's reader and handed on as ReadProc does once a device is authorized.
    /// </summary>
    public class JobTests : IDisposable
    {
        const BindingFlags All = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance;
        static readonly string Opener = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(JobTests).Assembly.Location), "../../../../../017_Projektsoftware/opener"));
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
        readonly Main main;

        public JobTests()
        {
            if (!Environment.GetEnvironmentVariable("PATH").Contains(Opener))
                Environment.SetEnvironmentVariable("PATH", Opener + ":" + Environment.GetEnvironmentVariable("PATH"));
            new GeneralSettings().SetLanguage(0);
            main = new Main();
            Dialogs.Pump(300);
        }

        public void Dispose()
        {
            ((System.Threading.Timer)Get("Device")).Dispose();
            main.Dispose();
        }

        object Get(string field) { return typeof(Main).GetField(field, All).GetValue(main); }
        T Get<T>(string field) { return (T)Get(field); }
        object Call(string method, params object[] args)
        {
            return typeof(Main).GetMethods(All).First(m => m.Name == method && m.GetParameters().Length == args.Length).Invoke(main, args);
        }
        void Click(string handler) { Call(handler, main, EventArgs.Empty); Dialogs.Pump(200); }
        DataGridView Table { get { return Get<DataGridView>("Table"); } }
        DataHandler Data { get { return Get<DataHandler>("MyDataHandler"); } }

        /// <summary>A stick of the device with its T3 file, handed on as ReadProc does after the check.</summary>
        USBStick AddStick(string devNo, int dataSets)
        {
            string path = DeviceLibraryTests.MakeT3File(dir, devNo, dataSets);
            uint err = 0;
            USBStick read = new DataHandler().ReadAndReturn(path, ref err);
            USBStick usb = new USBStick(devNo);
            usb.SetFilepath(path);
            usb.SetT3Settings(read.GetT3Settings());
            usb.SetMeasProcs(read.GetMeasProcs());
            usb.SetDataSets(read.GetDataSets());
            usb.SetRawDatas(read.GetRawDatas());
            Data.AddUSBStick(usb);
            Data.ReSetDataSetIDs();
            Data.AddKnownDevice(devNo, usb.GetFriendlyName().Trim(), usb.GetT3Settings().getReflectorSelectedMIT(), true);
            Call("NewUSBStickAdded");
            ComboBox combo = Get<ComboBox>("ComboDevice");
            combo.SelectedIndex = combo.Items.Count - 1;
            Dialogs.Pump(200);
            return Data.GetUSBStick(devNo);
        }

        void SelectAll()
        {
            Table.SelectAll();
            Call("UpdatePreview", false);
        }

        [Fact]
        public void OpenUnknownDeviceAsksForKeyAndRefusesAWrongOne()
        {
            string path = DeviceLibraryTests.MakeT3File(dir, "5551234", 2);
            bool asked = false, refused = false;
            using (Dialogs d = new Dialogs())
            {
                d.Paths.Enqueue(path);
                d.Forms.Enqueue(f =>
                {
                    asked = f is Validator;
                    f.Controls.Find("TBLicenceKey", true)[0].Text = "AAAABBBBCCCCDDDD";
                    ((Button)f.Controls.Find("BtnOK", true)[0]).PerformClick();
                    refused = f.Visible && !((Validator)f).Valid;
                    ((Button)f.Controls.Find("BtnAbort", true)[0]).PerformClick();
                });
                Click("MenuOpen_Click");
            }
            Assert.True(asked);
            Assert.True(refused);
            Assert.Equal(0, Table.Rows.Count);
        }

        [Fact]
        public void TableFillsAndASecondFileOfTheDeviceIsMerged()
        {
            AddStick("4242", 4);
            Assert.Equal(4, Table.Rows.Count);
            USBStick other = new USBStick("4242");
            other.SetDataSets(new List<T3DataSet> { DeviceLibraryTests.DS(2, 500, TypeDef.layerEN[1], TypeDef.axisEN[1], 800, new DateTime(2025, 7, 1)) });
            Data.AddUSBStick(other);
            Data.ReSetDataSetIDs();
            Call("FillTable", true);
            Assert.Equal(5, Table.Rows.Count);
            Assert.Equal(new[] { 1, 2, 3, 4, 5 }, Table.Rows.Cast<DataGridViewRow>().Select(r => (int)r.Cells[0].Value).OrderBy(i => i));
        }

        [Fact]
        public void MitFormatIsImportedAndExportedRoundTrip()
        {
            AddStick("4243", 3);
            SelectAll();
            string mit = Path.Combine(dir, "out.mit");
            Get<SaveFileDialog>("SaveFile").FilterIndex = 2;
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(mit); Click("MenuExport_Click"); }
            Assert.Equal(4, File.ReadAllLines(mit).Length);
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(mit); Click("MenuImport_Click"); }
            List<T3DataSet> back = Data.GetDataSets("MIT-File"), orig = Data.GetDataSets("4243");
            Assert.Equal(orig.Select(x => x.getLocation() + x.getDate() + x.getClockTime() + x.getDepth() + x.getLayer() + x.getAxis() + x.getGPSAsString()),
                back.Select(x => x.getLocation() + x.getDate() + x.getClockTime() + x.getDepth() + x.getLayer() + x.getAxis() + x.getGPSAsString()));
            Assert.Equal(3, Table.Rows.Count);
        }

        [Fact]
        public void ASecondMitImportShowsTheSecondFilesDataSets()
        {
            AddStick("4245", 3);
            string first = Path.Combine(dir, "first.mit"), second = Path.Combine(dir, "second.mit");
            Get<SaveFileDialog>("SaveFile").FilterIndex = 2;
            SelectAll();
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(first); Click("MenuExport_Click"); }
            Table.ClearSelection();
            Table.Rows[2].Selected = true;
            string secondRow = Table.Rows[2].Cells[1].Value + " " + Table.Rows[2].Cells[2].Value;
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(second); Click("MenuExport_Click"); }
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(first); Click("MenuImport_Click"); }
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(second); Click("MenuImport_Click"); }
            ComboBox combo = Get<ComboBox>("ComboDevice");
            Assert.Equal("second", combo.SelectedItem.ToString().Trim());
            Assert.DoesNotContain("first", combo.Items.Cast<string>().Select(n => n.Trim()));
            Assert.Equal(4, Table.Rows.Count);
            Assert.Contains(secondRow, Table.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[1].Value + " " + r.Cells[2].Value));
        }

        [Fact]
        public void AMitFileLongerThanTheReadersBufferIsImportedOnce()
        {
            AddStick("4262", 24);
            SelectAll();
            string mit = Path.Combine(dir, "long.mit");
            Get<SaveFileDialog>("SaveFile").FilterIndex = 2;
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(mit); Click("MenuExport_Click"); }
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(mit); Click("MenuImport_Click"); }
            Assert.Equal(24, Data.GetDataSets("MIT-File").Count);
        }

        [Fact]
        public void AnEncryptedMitFileIsImported()
        {
            AddStick("4263", 3);
            SelectAll();
            string mit = Path.Combine(dir, "plain.mit"), encrypted = Path.Combine(dir, "encrypted.mit");
            Get<SaveFileDialog>("SaveFile").FilterIndex = 2;
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(mit); Click("MenuExport_Click"); }
            // the legacy encryption: each byte of a line inverted, the line ends kept
            File.WriteAllBytes(encrypted, File.ReadAllBytes(mit).Select(b => b == 10 || b == 13 ? b : (byte)(255 - b)).ToArray());
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(encrypted); Click("MenuImport_Click"); }
            Assert.Equal(Data.GetDataSets("4263").Select(x => x.getLocation() + x.getClockTime() + x.getDepth()),
                Data.GetDataSets("MIT-File").Select(x => x.getLocation() + x.getClockTime() + x.getDepth()));
        }

        [Fact]
        public void SelectedDataSetsAreExportedToXlsx()
        {
            AddStick("4244", 3);
            Table.ClearSelection();
            Table.Rows[1].Selected = true;
            string xlsx = Path.Combine(dir, "sel.xlsx");
            Get<SaveFileDialog>("SaveFile").FilterIndex = 1;
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(xlsx); Click("BtnExportSelDS_Click"); }
            using (XLWorkbook book = new XLWorkbook(xlsx))
            {
                IXLWorksheet ws = book.Worksheet(1);
                Assert.Equal("ID", ws.Cell("B2").GetString());
                Assert.Equal(Table.Rows[1].Cells[0].Value.ToString(), ws.Cell("B3").GetString());
                Assert.Equal(Table.Rows[1].Cells[3].Value.ToString(), ws.Cell("E3").GetString());
                Assert.Equal(Table.Rows[1].Cells[1].Value.ToString(), ws.Cell("C3").GetFormattedString());
                Assert.True(ws.Cell("B4").IsEmpty());
            }
        }

        [Fact]
        public void FiltersSelectByNumberStationLayerAndPositionAndClear()
        {
            AddStick("4245", 6);
            Get<CheckBox>("CBFilterDataSetNumber").Checked = true;
            Get<NumericUpDown>("SpinnerFilterBegin").Value = 2;
            Get<NumericUpDown>("SpinnerFilterEnd").Value = 3;
            Assert.Equal(new[] { 2, 3 }, (Call("GetSelectedIDs") as List<int>).OrderBy(i => i));
            Click("BtnClearFilter_Click");
            Get<CheckBox>("CBFilterLayer").Checked = true;
            ComboBox layer = Get<ComboBox>("ComboFilterLayer");
            layer.SelectedItem = TypeDef.layerEN[5];
            Assert.Equal(new[] { 2, 4, 6 }, (Call("GetSelectedIDs") as List<int>).OrderBy(i => i));
            Get<CheckBox>("CBFilterStation").Checked = true;
            Assert.Equal(3, (Call("GetSelectedIDs") as List<int>).Count);
            Click("BtnClearFilter_Click");
            Get<CheckBox>("CBFilterPosition").Checked = true;
            Get<ComboBox>("ComboFilterPosition").SelectedItem = TypeDef.axisEN[1];
            Assert.Empty(Call("GetSelectedIDs") as List<int>);
            Click("BtnClearFilter_Click");
            Assert.False(Get<CheckBox>("CBFilterPosition").Checked);
        }

        [Fact]
        public void StationLayerAndPositionAreEditedAndDataSetsDeleted()
        {
            AddStick("4246", 3);
            using (Dialogs d = new Dialogs())
            {
                d.Forms.Enqueue(f =>
                {
                    f.Controls.Find("tbBuilding", true)[0].Text = "B96";
                    ((Button)f.Controls.Find("BtnOK", true)[0]).PerformClick();
                });
                Call("Table_CellMouseClick", Table, new DataGridViewCellMouseEventArgs(3, 0, 1, 1, new MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0)));
                Dialogs.Pump(200);
            }
            Assert.Equal("B96", Data.GetDataSetsByID(1).getHighway().Trim());
            Table.ClearSelection();
            Table.Rows[0].Selected = true;
            Call("MenuItemT_Click", new ToolStripMenuItem(TypeDef.layerEN[5]), EventArgs.Empty);
            Call("MenuItemRechts_Click", new ToolStripMenuItem(TypeDef.axisEN[3]), EventArgs.Empty);
            Assert.Equal(5, Data.GetDataSetsByID(1).getLayerByte());
            Assert.Equal(3, Data.GetDataSetsByID(1).getAxisByte());
            Table.ClearSelection();
            Table.Rows[2].Selected = true;
            Call("Table_KeyDown", Table, new KeyEventArgs(Keys.Delete));
            Assert.Equal(2, Data.GetDataSets("4246").Count);
            Assert.Equal(2, Table.Rows.Count);
        }

        string[] SheetRow(int row)
        {
            FormSheet fs = Get<FormSheet>("FormSheet");
            return Enumerable.Range(0, 8).Select(c => fs[FormSheetStyle.FirstStationRow + row, c]).ToArray();
        }

        [Fact]
        public void FormSheetGivesLayerDepthsPerStationInEachUnitSystem()
        {
            GeneralSettings gs = new GeneralSettings();
            gs.SetUnitSystem(UnitSys.meter);
            gs.WriteSettings();
            AddStick("4247", 4);
            SelectAll();
            // station 1,200: surface 40.0 mm, base 41.0 mm; station 1,300: 42.0 and 43.0 mm
            Assert.Equal("1,200", SheetRow(0)[1]);
            Assert.Contains("40", SheetRow(0));
            Assert.Contains("43", SheetRow(1));
            gs.SetUnitSystem(UnitSys.kilometer);
            gs.WriteSettings();
            Call("UpdatePreview", false);
            Assert.Contains("4.0", SheetRow(0));
            Assert.Contains("4.3", SheetRow(1));

            // mixed two- and three-layer data: the user is asked
            USBStick usb = Data.GetUSBStick("4247");
            usb.AddDataSets(new List<T3DataSet> { DeviceLibraryTests.DS(1, 400, TypeDef.layerEN[2], TypeDef.axisEN[2], 500, DateTime.Now),
                DeviceLibraryTests.DS(1, 500, TypeDef.layerEN[6], TypeDef.axisEN[2], 600, DateTime.Now) });
            Data.ReSetDataSetIDs();
            Call("FillTable", true);
            bool asked = false;
            using (Dialogs d = new Dialogs())
            {
                d.Forms.Enqueue(f => { asked = f is TwoOrThreeLayer; ((Button)f.Controls.Find("BtnThreeLayer", true)[0]).PerformClick(); });
                Table.SelectAll();
                Call("UpdatePreview", true);
                Dialogs.Pump(300);
            }
            Assert.True(asked);
            Assert.True(Get<bool>("IsThreeLayer"));
        }

        [Fact]
        public void ASurfaceLayerJoinsTheTwoLayerStationAlsoWhereAThreeLayerStationCameFirst()
        {
            GeneralSettings gs = new GeneralSettings();
            gs.SetUnitSystem(UnitSys.meter);
            gs.WriteSettings();
            USBStick usb = AddStick("4264", 0);
            usb.AddDataSets(new List<T3DataSet> { DeviceLibraryTests.DS(1, 100, TypeDef.layerEN[2], TypeDef.axisEN[2], 300, DateTime.Now),
                DeviceLibraryTests.DS(1, 100, TypeDef.layerEN[1], TypeDef.axisEN[2], 400, DateTime.Now),
                DeviceLibraryTests.DS(1, 100, TypeDef.layerEN[6], TypeDef.axisEN[2], 600, DateTime.Now) });
            Data.ReSetDataSetIDs();
            Call("FillTable", true);
            using (Dialogs d = new Dialogs())
            {
                d.Forms.Enqueue(f => ((Button)f.Controls.Find("BtnTwoLayer", true)[0]).PerformClick());
                Table.SelectAll();
                Call("UpdatePreview", true);
                Dialogs.Pump(300);
            }
            Assert.False(Get<bool>("IsThreeLayer"));
            Assert.Contains("40", SheetRow(0));
        }

        [Fact]
        public void FormSheetZoomsAndHighlightsTheRowsBehindACell()
        {
            AddStick("4248", 4);
            SelectAll();
            FormSheet fs = Get<FormSheet>("FormSheet");
            int width = fs.Width;
            ToolStripComboBox zoom = Get<ToolStripComboBox>("ComboZoom");
            zoom.SelectedItem = "200%";
            Assert.True(fs.Width > width);
            Table.ClearSelection();
            Call("FormSheet_MyCellLeftMouseClick", fs, new MIT_SCAN_TX_Lib.Events.CellClickEventArgs(FormSheetStyle.FirstStationRow, 3));
            Assert.Equal(Table.DefaultCellStyle.SelectionBackColor, Table.Rows[0].Cells[4].Style.SelectionBackColor);
            Assert.NotEqual(Table.DefaultCellStyle.SelectionBackColor, Table.Rows[1].Cells[4].Style.SelectionBackColor);
        }

        [Fact]
        public void FormSheetIsSavedAsXlsxAndPdfWithTheLogoShownAndHidden()
        {
            AddStick("4249", 2);
            SelectAll();
            string logo = Path.Combine(dir, "logo.bmp");
            using (System.Drawing.Bitmap b = new System.Drawing.Bitmap(120, 40)) b.Save(logo, System.Drawing.Imaging.ImageFormat.Bmp);
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(logo); Click("MenuLogo_Click"); }
            FormSheet fs = Get<FormSheet>("FormSheet");
            Assert.True(fs.GetShowLogo());
            SaveFileDialog save = Get<SaveFileDialog>("SaveFile");
            save.FilterIndex = 1;
            // the program saves under the upper-cased name, which the shell can't open here: only that is reported
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(Path.Combine(dir, "sheet.xlsx")); Click("MenuSaveFormSheet_Click"); Assert.Single(d.Messages); }
            using (XLWorkbook book = new XLWorkbook(Path.Combine(dir, "SHEET.XLSX")))
            {
                Assert.Contains(book.Worksheet(1).CellsUsed(), c => c.GetString() == "1,200");
                Assert.Single(book.Worksheet(1).Pictures);
            }
            save.FilterIndex = 2;
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(Path.Combine(dir, "sheet.pdf")); Click("MenuSaveFormSheet_Click"); Dialogs.Pump(1000); Assert.Empty(d.Messages); }
            Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(dir, "sheet.pdf")));
            Assert.Contains(Path.Combine(dir, "sheet.pdf"), File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("HOME"), "opened.txt")));
            Click("MenuLogo_Click");
            Assert.False(fs.GetShowLogo());
        }

        [Fact]
        public void AFailedFormSheetExportGivesTheCultureBack()
        {
            AddStick("4261", 2);
            SelectAll();
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            SaveFileDialog save = Get<SaveFileDialog>("SaveFile");
            try
            {
                // the chosen folder is gone by the time the sheet is saved
                foreach (int filter in new[] { 1, 2 })
                {
                    save.FilterIndex = filter;
                    using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(Path.Combine(dir, "gone", "sheet" + (filter == 1 ? ".xlsx" : ".pdf"))); Click("MenuSaveFormSheet_Click"); Assert.NotEmpty(d.Messages); }
                    Assert.Equal("de-DE", Thread.CurrentThread.CurrentCulture.Name);
                }
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void SettingsChangeLanguageUnitsAndAreSaved()
        {
            using (Dialogs d = new Dialogs())
            {
                d.Forms.Enqueue(f =>
                {
                    ((RadioButton)f.Controls.Find("RBGerman", true)[0]).Checked = true;
                    ((RadioButton)f.Controls.Find("RBIntUnit", true)[0]).Checked = true;
                    ((RadioButton)f.Controls.Find("RBBigUnit", true)[0]).Checked = true;
                    ((RadioButton)f.Controls.Find("RadioTakeLastMeas", true)[0]).Checked = true;
                    ((CheckBox)f.Controls.Find("CBShowPlausibilty", true)[0]).Checked = false;
                    ((CheckBox)f.Controls.Find("CBShowPreview", true)[0]).Checked = false;
                    ((Button)f.Controls.Find("BtnOK", true)[0]).PerformClick();
                });
                Click("MenuSettings_Click");
            }
            Assert.Equal("Datei", Get<ToolStripMenuItem>("MenuFile").Text);
            GeneralSettings gs = new GeneralSettings();
            Assert.Equal(new object[] { 1, UnitSys.kilometer, false, false, false },
                new object[] { gs.GetLanguage(), gs.GetUnitIndicator(), gs.GetAMM(), gs.GetShowPlausibility(), gs.GetShowLiveUpdate() });
            gs.SetLanguage(0);
            gs.SetAMM(true);
            gs.SetShowPlausibility(true);
            gs.SetShowLiveUpdate(true);
            gs.WriteSettings();
        }

        [Fact]
        public void SettingsKeepTheStoredUnboundLayersOnOK()
        {
            GeneralSettings gs = new GeneralSettings();
            gs.setUnboundLayers(true);
            gs.WriteSettings();
            using (Dialogs d = new Dialogs())
            {
                d.Forms.Enqueue(f => ((Button)f.Controls.Find("BtnOK", true)[0]).PerformClick());
                Click("MenuSettings_Click");
            }
            gs = new GeneralSettings();
            Assert.True(gs.getUnboundLayers());
            gs.setUnboundLayers(false);
            gs.WriteSettings();
        }

        [Fact]
        public void CommentsStayAfterTheFormSheetIsExported()
        {
            AddStick("4258", 2);
            SelectAll();
            FormSheet fs = Get<FormSheet>("FormSheet");
            fs[FormSheetStyle.FirstStationRow, FormSheetStyle.LastCol] = "wet";
            Get<SaveFileDialog>("SaveFile").FilterIndex = 1;
            using (Dialogs d = new Dialogs()) { d.Paths.Enqueue(Path.Combine(dir, "c.xlsx")); Click("MenuSaveFormSheet_Click"); }
            Assert.Equal("wet", fs[FormSheetStyle.FirstStationRow, FormSheetStyle.LastCol]);
        }

        [Fact]
        public void FormSheetGivesTheL7DifferenceInMillimetres()
        {
            GeneralSettings gs = new GeneralSettings();
            gs.SetUnitSystem(UnitSys.meter);
            gs.WriteSettings();
            USBStick usb = AddStick("4259", 0);
            usb.AddDataSets(new List<T3DataSet> { DeviceLibraryTests.DS(1, 100, TypeDef.layerEN[2], TypeDef.axisEN[2], 300, DateTime.Now),
                DeviceLibraryTests.DS(1, 100, TypeDef.layerEN[4], TypeDef.axisEN[2], 500, DateTime.Now),
                DeviceLibraryTests.DS(1, 100, TypeDef.layerEN[7], TypeDef.axisEN[2], 700, DateTime.Now) });
            Data.ReSetDataSetIDs();
            Call("FillTable", true);
            SelectAll();
            // L2 30 with L4 50 and with L7 70: only the L7 row gets its difference
            Assert.Equal(new[] { "30", "", "50", "" }, SheetRow(0).Skip(4));
            Assert.Equal(new[] { "30", "", "70", "40" }, SheetRow(1).Skip(4));
        }

        [Fact]
        public void MapShowsAMarkerPerSelectedDataSetColouredByLayer()
        {
            AddStick("4250", 4);
            Table.ClearSelection();
            Table.Rows[0].Selected = true;
            Table.Rows[1].Selected = true;
            Table.Rows[2].Selected = true;
            Click("TabMaps_Enter");
            GMapControl map = (GMapControl)typeof(MyGoogleMapViewer).GetField("MyGMap", All).GetValue(Get("MyGoogleMapView"));
            List<GMapOverlay> shown = map.Overlays.Where(o => o.IsVisibile && o.Markers.Count > 0).ToList();
            Assert.Equal(3, shown.Sum(o => o.Markers.Count));
            Assert.Equal(2, shown.Count);
        }

        static List<T3DataSet> FileDataSets(string path)
        {
            uint err = 0;
            return new DataHandler().ReadAndReturn(path, ref err).GetDataSets();
        }

        [Fact]
        public void MeasuringPointsArePlannedEditedAndWrittenToTheStick()
        {
            GeneralSettings gs = new GeneralSettings();
            gs.SetUnitSystem(UnitSys.meter);
            gs.WriteSettings();
            USBStick usb = AddStick("4251", 1);
            Get<TabControl>("Tabs").SelectedIndex = 1;
            Dialogs.Pump(200);
            MPCreator mp = Get<MPCreator>("MPCreator");
            Func<string, Control> c = n => mp.Controls.Find(n, true)[0];
            c("TBBuilding").Text = "A9";
            c("TBMainStart").Text = "1";
            c("TBSubStart").Text = "0";
            c("TBMainEnd").Text = "1";
            c("TBSubEnd").Text = "300";
            c("TBStep").Text = "100";
            ((CheckBox)c("CBFirst")).Checked = true;
            ((ComboBox)c("ComboFirstRefl")).SelectedIndex = 0;
            ((ComboBox)c("ComboFirstLayer")).SelectedIndex = 1;
            CheckBox[,] pattern = (CheckBox[,])typeof(MPCreator).GetField("Pattern", All).GetValue(mp);
            pattern[0, 1].Checked = true;
            List<T3MeasProc> pre = (List<T3MeasProc>)typeof(MPCreator).GetField("PreMPs", All).GetValue(mp);
            using (Dialogs d = new Dialogs())
            {
                typeof(MPCreator).GetMethod("BtnCreateMP_Click", All).Invoke(mp, new object[] { null, EventArgs.Empty });
                Assert.Empty(d.Messages);
            }
            Assert.Equal(new short[] { 0, 100, 200, 300 }, pre.Select(x => x.getPosSub()).Distinct());
            int planned = pre.Count;
            Call("Main_KeyDown", main, new KeyEventArgs(Keys.Control | Keys.N));
            Assert.Equal(planned + 1, pre.Count);
            typeof(MPCreator).GetMethod("BtnApply_Click", All).Invoke(mp, new object[] { null, EventArgs.Empty });
            uint err = 0;
            List<T3MeasProc> written = new DataHandler().ReadAndReturn(usb.GetFilepath(), ref err).GetMeasProcs();
            Assert.Contains(written, x => x.getHighway() == "A9" && x.getPosMain() == 1 && x.getPosSub() == 300);
        }

        [Fact]
        public void EmptyT3FileIsCreatedForTheChosenDevice()
        {
            AddStick("4252", 1);
            string folder = Directory.CreateDirectory(Path.Combine(dir, "empty")).FullName;
            Get<FolderBrowserDialog>("MyFolderBrowser").SelectedPath = folder;
            using (Dialogs d = new Dialogs()) { d.Forms.Enqueue(f => f.AcceptButton.PerformClick()); Click("MenuEmptyT3_Click"); }
            string file = Directory.GetFiles(folder).Single();
            Assert.Equal(T3FileAccess.FileSize, new FileInfo(file).Length);
            uint err = 0;
            USBStick usb = new DataHandler().ReadAndReturn(file, ref err);
            Assert.Equal("4252", usb.GetT3Settings().getDeviceNumber().Trim());
            Assert.Empty(usb.GetDataSets());
        }

        [Fact]
        public void StickIsSynchronised()
        {
            USBStick usb = AddStick("4253", 2);
            usb.AddDataSets(new List<T3DataSet> { DeviceLibraryTests.DS(3, 100, TypeDef.layerEN[1], TypeDef.axisEN[1], 700, new DateTime(2025, 9, 9)) });
            ToolStripMenuItem sync = Get<ToolStripMenuItem>("MenuSync");
            using (Dialogs d = new Dialogs())
                Call("MenuSync_DropDownItemClicked", sync, new ToolStripItemClickedEventArgs(sync.DropDownItems[sync.DropDownItems.Count - 1]));
            Assert.Equal(3, FileDataSets(usb.GetFilepath()).Count);
        }

        [Fact]
        public void SyncKeepsTheRawDataMeasuredOnTheStick()
        {
            USBStick usb = AddStick("4260", 1);
            uint err = 0;
            // the device measured on 9 Sep after the last PC sync on 1 Sep
            USBStick stick = new DataHandler().ReadAndReturn(usb.GetFilepath(), ref err);
            stick.SetLastPCSync(new DateTime(2025, 9, 1));
            T3DataSet ds = DeviceLibraryTests.DS(3, 100, TypeDef.layerEN[1], TypeDef.axisEN[1], 700, new DateTime(2025, 9, 9));
            stick.AddDataSets(new List<T3DataSet> { ds });
            stick.SetRawDatas(new List<T3RawData> { new T3RawData(ds, 1, 2, 3, 4, 5, 6, new UInt16[200, 24], 9) });
            new DataHandler().WriteT3File(stick, null, stick.GetT3Settings());
            ToolStripMenuItem sync = Get<ToolStripMenuItem>("MenuSync");
            using (Dialogs d = new Dialogs())
                Call("MenuSync_DropDownItemClicked", sync, new ToolStripItemClickedEventArgs(sync.DropDownItems[sync.DropDownItems.Count - 1]));
            Assert.Single(new DataHandler().ReadAndReturn(usb.GetFilepath(), ref err).GetRawDatas());
        }

        [Fact]
        public void ClosingSavesEveryStick()
        {
            USBStick a = AddStick("4254", 2), b = AddStick("4255", 3);
            a.DeleteDataSet(a.GetDataSets()[0].getID());
            b.DeleteDataSet(b.GetDataSets()[0].getID());
            FormClosingEventArgs e = new FormClosingEventArgs(CloseReason.UserClosing, false);
            using (Dialogs d = new Dialogs()) Call("Main_FormClosing", main, e);
            Assert.False(e.Cancel);
            Assert.Single(FileDataSets(a.GetFilepath()));
            Assert.Equal(2, FileDataSets(b.GetFilepath()).Count);
        }

        [Fact]
        public void ClosingStopsWhenAStickCannotBeWritten()
        {
            USBStick a = AddStick("4265", 2);
            a.DeleteDataSet(a.GetDataSets()[0].getID());
            FormClosingEventArgs e = new FormClosingEventArgs(CloseReason.UserClosing, false);
            using (new FileStream(a.GetFilepath(), FileMode.Open, FileAccess.Read, FileShare.None))
            using (Dialogs d = new Dialogs()) Call("Main_FormClosing", main, e);
            Assert.True(e.Cancel);
            Assert.Equal(2, FileDataSets(a.GetFilepath()).Count);
        }

        [Fact]
        public void StickFilesAreOfferedForSelection()
        {
            // Mono never reports a drive as Removable on Linux, so the timer's files are handed to T3FileSelect here
            string one = DeviceLibraryTests.MakeT3File(dir, "4256", 1), two = DeviceLibraryTests.MakeT3File(Directory.CreateDirectory(Path.Combine(dir, "b")).FullName, "4256", 1);
            T3FileSelect select = new T3FileSelect();
            select.Add(one);
            select.Add(two);
            Assert.Single(select.T3Devs);
            Assert.Equal("4256", select.T3Devs[0].DeviceNo);
            foreach (AvailableT3File f in (List<AvailableT3File>)typeof(AvailableT3Devices).GetField("T3Files", All).GetValue(select.T3Devs[0])) f.CBChoose.Checked = true;
            Assert.Contains(two, select.GetSelectedT3Files().Select(f => f.TBPath.Text));
        }
    }
}
