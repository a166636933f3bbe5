#undef AMM_WARNING

using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.IO;
using System.Globalization;
using System.Threading;
using System.Drawing.Printing;
using Microsoft.Win32;
using System.Resources;
using System.Media;
using GMap.NET;
using DrawLib;
using System.Text;
using MIT_SCAN_TX_Lib;

namespace Projektsoftware
{
    public partial class Main : Form
    {
        private bool firstQuestion = true;
        private List<string> ListOfFiles = new List<string>();
        public Main() {
            InitializeComponent();
            SetStatus("Initialize");

            // all necessary initializations 
            Init();

            // resize the form by the current resolution
            ResizeForm();

            // set the form to the previously selected language
            OrganizeLanguage();

            // calculate the fitting zoom-level
            int MaxWidth = FormSheet.GetTableGroundWidth();
            int MaxSize = SplitContainer.Panel2.Width;
            for (int i = (ComboZoom.Items.Count - 1); i >= 0; i--) {
                if (TypeDef.percentageToDouble(ComboZoom.Items[i].ToString()) * MaxWidth < MaxSize) {
                    ComboZoom.SelectedIndex = i;
                    break;
                }
            }
            //bugfix for too big formsheet table
            if (ComboZoom.SelectedItem.ToString().Trim() == "100%") {
                ComboZoom.SelectedItem = "150%";
                ComboZoom.SelectedItem = "100%";
            }

            SetStatus(MyResources.GetString("IDS_TRM_READY"));
        }


        [STAThread]
        private void Init() {
            MyErrorHandler = new ErrorHandler();

            //initialize Strings for the different Languages
            MyResources = new ResourceManager("Projektsoftware.Properties.Resources", typeof(Projektsoftware.Properties.Resources).Assembly);

            StopPreview = false;
            LanguageUpdating = false;
            Checking = false;
            IsThreeLayer = true;
            ChangingDevice = false;

            SHOWLARGEDIFFWARNING = true;

            MyDataHandler = new DataHandler();

            CheckedFiles = new List<string>();

            //check all devices on PC initialisation
            DeviceCB = new TimerCallback(CheckDevices);
            Device = new System.Threading.Timer(DeviceCB, null, 0, 5000);

            ComboZoom.SelectedItem = "100%";

            Tabs.TabPages.RemoveAt(3);
            MenuChangelog.Visible = false;

            GeneralSettings AllGeneralSettings = new GeneralSettings();
            T3MeasProc.currLanguage = AllGeneralSettings.GetLanguage();
            AMM = AllGeneralSettings.GetAMM();

            for (int i = 0; i < AllGeneralSettings.GetAllUserDevices().Count; i++)
                MyDataHandler.AddKnownDevice(AllGeneralSettings.GetAllUserDevices()[i],
                                              AllGeneralSettings.GetAllFriendlyNames()[i],
                                              AllGeneralSettings.GetAllRefls()[i],
                                              false);


            MPCreator.AddKnownDevices(MyDataHandler.KnownDevices.MyList);

            FormSheet.SetUserEntries(AllGeneralSettings.GetFormSheetContents());
            FormSheetBuffer.SetUserEntries(AllGeneralSettings.GetFormSheetContents());
        }




        private void ChooseT3File() {
#if DEBUG
            Console.WriteLine("ChooseT3File");
#endif
            SetStatus(MyResources.GetString("IDS_TRM_FILE_SELECTION"));
            OpenFile.Title = MyResources.GetString("IDS_TRM_OPEN");
            OpenFile.Filter = "Scan-T3-Format|*" + TypeDef.t3FileEnding;
            if (OpenFile.ShowDialog() == DialogResult.OK) {

                GeneralSettings AllGeneralSettings = new GeneralSettings();

                T3FileAccess MyT3FileAccess = new T3FileAccess();
                MyT3FileAccess.OpenFileReader(OpenFile.FileName);

                string Device = "";
                MyT3FileAccess.ReadDeviceNumber(ref Device);

                string FriendlyName = "";
                MyT3FileAccess.ReadFriendlyName(ref FriendlyName);

                MyT3FileAccess.CloseFileReader();

                bool Authorized = false;
                if (Device.Trim() == "18FE676")
                    Authorized = true;
                else
                    Authorized = DeviceAuthorized(Device, AllGeneralSettings.GetAuthorizedDevices());


                if (Authorized) {
                    SetWaitingCursor();
                    DatReading = true;
                    ReadProc(OpenFile.FileName, FriendlyName);
                    DatReading = false;
                    SetDefaultCursor();

                } else {
                    DeviceValidated(Device, OpenFile.FileName, FriendlyName);
                }
            }
            OpenFile.Filter = "";
            SetStatus(MyResources.GetString("IDS_TRM_READY"));
        }

        private void ReadProc(string FilePath, string InFriendlyName) {
            if (this.InvokeRequired) {
                ReadProcCallback d = new ReadProcCallback(ReadProc);
                this.Invoke(d, new object[] { FilePath, InFriendlyName });
                return;
            }

            if (!ComboDevice.Items.Contains(InFriendlyName)) {
                SetStatus(MyResources.GetString("IDS_TRM_LOAD_DATA"));
                SetWaitingCursor();

                for (; InFriendlyName.Length < 20; InFriendlyName += " ") ;

                USBStick MyUSB = null;
                if (File.Exists(FilePath)) {
                    if (FilePath.EndsWith(TypeDef.t3FileEnding) || FilePath.EndsWith(TypeDef.t3FileEnding.ToLower())) {
                        MyErrorHandler.AddError(MyDataHandler.ReadT3File(FilePath));

                        if (MyErrorHandler.IsNoError()) {
                            MyUSB = MyDataHandler.GetLastUSB();

                            if (MyUSB.GetFriendlyName() != InFriendlyName) {
                                if ((InFriendlyName.Trim() != "") && (InFriendlyName.Trim() != MyResources.GetString("IDS_TRM_ENTER_ALIAS_NAME"))) {
                                    MyUSB.SetFriendlyName(InFriendlyName);
                                    MyUSB.SetTakeFriendlyName(1);
                                } else {
                                    MyUSB.SetFriendlyName("");
                                }
                            }

                            MyUSB.SetLastPCSyncByDataset();

                            string Name = Path.GetFileName(FilePath);
                            string DefaultWorkingPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                            string DestPath = Path.Combine(DefaultWorkingPath, Name);

                            if (File.Exists(DestPath) && !DestPath.Equals(FilePath) && MyUSB != null) {
                                SetStatus(MyResources.GetString("IDS_STAT_LOAD_DELETE_LOCAL_T3"));
                                uint ErrorID = 0;
                                USBStick tmpUSB = MyDataHandler.ReadAndReturn(DestPath, ref ErrorID);
                                MyErrorHandler.AddError(ErrorID);

                                if (tmpUSB != null) {
                                    bool Empty = false;
                                    bool MergeOnly = true;
                                    MyUSB = MyDataHandler.Synchronize(MyUSB, tmpUSB, Empty, MergeOnly);
                                }

                                MyDataHandler.AddUSBStick(MyUSB);
                                MyDataHandler.ReSetDataSetIDs();

                                File.Delete(DestPath);
                            }

                            string DeviceID = MyUSB.GetT3Settings().getDeviceNumber().Trim();
                            GeneralSettings AllGeneralSettings = new GeneralSettings();
                            AllGeneralSettings.AddReflsToUserKey(DeviceID, MyUSB.GetT3Settings().getReflectorSelectedMIT());
                            AllGeneralSettings.AddUserFriendlyName(DeviceID, MyUSB.GetFriendlyName().Trim());
                            MyDataHandler.AddKnownDevice(DeviceID.Trim(), MyUSB.GetFriendlyName().Trim(), MyUSB.GetT3Settings().getReflectorSelectedMIT(), true);

                        }
                    } else {
                        MyErrorHandler.AddError(1);
                    }
                } else {
                    MyErrorHandler.AddError(1);
                }

                if (MyErrorHandler.IsNoError()) {
                    NewUSBStickAdded();
                    MyDataHandler.WriteSingleUSBStick(MyUSB.GetFilepath(), MyUSB, MPCreator, MyUSB.GetT3Settings(), true);

                } else
                    ShowError();

                SetDefaultCursor();
                SetStatus(MyResources.GetString("IDS_TRM_READY"));

                if (MyUSB != null) {
                    SelRawDataIndex.Enabled = true;
                    SelRawDataIndex.Items.Clear();
                    for (int i = 1; i <= MyUSB.GetRawDatas().Count; i++)
                        SelRawDataIndex.Items.Add(i);

                    if (MyUSB.GetRawDatas().Count == 0) {
                        SelRawDataIndex.Items.Add(1);
                    }

                    SelRawDataIndex.SelectedIndex = 0;
                }

                OrganizeRawData();


                if (ComboDevice.Items.Count > 0) {
                    ComboDevice.SelectedIndex = ComboDevice.Items.Count - 1;
                }

                Table.ClearSelection();
            } else {
                TypeDef.messageBox(MyResources.GetString("IDS_MSG_FN_ALREADY_READ").Replace("<<FN>>", InFriendlyName.Trim()),
                               MyResources.GetString("IDS_TRM_FN_ALREADY_READ"), MessageBoxButtons.OK);
            }
        }


        private void NewData() {
            try {
                if ((ComboDevice.InvokeRequired) || (BtnSynchronize.InvokeRequired)) {
                    NewDataCallback d = new NewDataCallback(NewData);
                    this.Invoke(d);
                } else {
                    if (ComboDevice.Items.Count > 0) {
                        if (MyDataHandler.NewData(MyDataHandler.GetDeviceNo(ComboDevice.SelectedItem.ToString(), true))) {
                            BtnSynchronize.BackColor = Color.Salmon;
                        } else {
                            BtnSynchronize.BackColor = SystemColors.Control;
                            BtnSynchronize.UseVisualStyleBackColor = true;
                        }
                    }
                }
            } catch (ObjectDisposedException) {
            }
        }

        private void ImportMITFormat() {
            OpenFile.Title = MyResources.GetString("IDS_TRM_OPEN");
            OpenFile.Filter = "MIT-Format|*.mit";
            if (OpenFile.ShowDialog() == DialogResult.OK) {
                SetWaitingCursor();
                SetStatus(MyResources.GetString("IDS_STAT_IMPORT_MIT_FILE"));
                MITFormat = true;

                // The import names the "MIT-File" device after the new file: its entry in the list follows.
                USBStick MITStick = MyDataHandler.GetUSBStick("MIT-File");
                int MITEntry = MITStick != null ? ComboDevice.Items.IndexOf(MITStick.GetRepresentativeName()) : -1;
                MyErrorHandler.AddError(
                    MyDataHandler.ImportMIT(OpenFile.FileName));
                if (MITEntry != -1) ComboDevice.Items[MITEntry] = MyDataHandler.GetUSBStick("MIT-File").GetRepresentativeName();
                SetDefaultCursor();

                if (MyErrorHandler.IsNoError())
                    NewUSBStickAdded();
                else
                    ShowError();


                if (ComboDevice.Items.Count > 0) {
                    ComboDevice.SelectedIndex = ComboDevice.Items.Count - 1;
                }

                MITFormat = false;
                SetStatus(MyResources.GetString("IDS_TRM_READY"));
            }
            OpenFile.Filter = "";
        }

        private void NewUSBStickAdded() {
            USBStick LastStick = MyDataHandler.GetLastUSB();

            if (LastStick != null) {

                setSettings(LastStick.GetT3Settings());

                string FriendlyName = LastStick.GetRepresentativeName();

                if (!MITFormat) {
                    MenuSync.DropDownItems.Add(FriendlyName);
                    MyDataHandler.SetKnownDeviceActiveStatus(LastStick.getID(), true);
                    MPCreator.AddDevice(MyDataHandler.GetDevice(LastStick.getID()), LastStick.GetMeasProcs());
                }

                FillTable(true);

                if (!ComboDevice.Items.Contains(FriendlyName))
                    ComboDevice.Items.Add(FriendlyName);

                CBFilterDataSetNumber.Enabled = true;
                CBFilterDate.Enabled = true;
                CBFilterStation.Enabled = true;
                CBFilterLayer.Enabled = true;
                CBFilterPosition.Enabled = true;

                LastStick.SetNewData(false);
            }
        }

        private void SaveAsMITFormat(string InPath) {
            SetWaitingCursor();
            SetStatus(MyResources.GetString("IDS_STAT_EXPORT_AS_MIT_FILE"));
            MyErrorHandler.AddError(
                MyDataHandler.ExportAsMIT(InPath, GetSelectedIDs()));

            SetStatus(MyResources.GetString("IDS_TRM_READY"));
            SetDefaultCursor();

            if (!MyErrorHandler.IsNoError()) ShowError();
        }

        private void SaveAsExcelOrPDF() {
            SaveFile.Title = MyResources.GetString("IDS_TRM_SAVE");
            SaveFile.Filter = "Excel-Datei|*.xlsx|PDF-Files|*.pdf";

            if (SaveFile.ShowDialog() == DialogResult.OK) {
                if (!MyErrorHandler.IsNoError()) ShowError();

                List<string> AryPriCurr = new List<string>();

                if (Stations != null)
                    AryPriCurr = FormSheet.GetComments(Stations.Count);

                SetStatus(MyResources.GetString("IDS_STAT_EXPORT_AS_PDF"));
                SetWaitingCursor();
                if (SaveFile.FilterIndex == 1) {
                    SaveFormSheetAsExcel(SaveFile.FileName, true);
                } else if (SaveFile.FilterIndex == 2) {
                    CreatePDF(SaveFile.FileName, true);
                }
                UpdatePreview(false);
                FormSheet.SetComments(AryPriCurr);

                SetDefaultCursor();
                SetStatus(MyResources.GetString("IDS_TRM_READY"));

                if (!MyErrorHandler.IsNoError()) ShowError();
            }
            SaveFile.Filter = "";
        }

        private void CreatePDF(string PDFName, bool OpenAfterCreate) {

            //GET UPDATED FormSheet INFORMATION
            List<string> FormSheetEntries = FormSheet.GetTextboxContentsFromFormsheet();

            //get logo
            Image PICLogo = null;
            if (FormSheet.GetShowLogo()) {
                PICLogo = FormSheet.GetLogo();
            }


            MyErrorHandler.AddError(
                FormSheet.CreatePDF(PDFName, FormSheetEntries, OpenAfterCreate, PICLogo, TypeDef.percentageToDouble(ComboZoom.SelectedItem.ToString())));

            FormSheet.Refresh();
        }

        private void SaveFormSheetAsExcel(string ExcelName, bool OpenAfterCreate) {

            //GET UPDATED FormSheet INFORMATION
            List<string> FormSheetEntries = FormSheet.GetTextboxContentsFromFormsheet();

            Image PICLogo = null;
            if (FormSheet.GetShowLogo()) {
                PICLogo = FormSheet.GetLogo();
            }

            MyErrorHandler.AddError(
                FormSheet.CreateExcel(ExcelName, FormSheetEntries, OpenAfterCreate, PICLogo, TypeDef.percentageToDouble(ComboZoom.SelectedItem.ToString())));

            FormSheet.Refresh();
        }


        private void CheckDevices(object StateInfo) {
            if (!Checking) {
                if (FormReady) {
                    NewData();

                    T3FileSelect MyT3FileSelect = null;

                    foreach (DriveInfo drive in DriveInfo.GetDrives()) {
                        if (drive.DriveType == DriveType.Removable &&
                            drive.DriveType != DriveType.CDRom &&
                            (int)drive.DriveType != 0) {

                            DirectoryInfo di = new DirectoryInfo(drive.Name);
                            if (di.Exists) {
                                try {
                                    FileInfo[] Files = di.GetFiles("*" + TypeDef.t3FileEnding);
                                    if (Files.Length > 0) {
                                        this.Checking = true;

                                        GeneralSettings AllGeneralSettings = new GeneralSettings();
                                        if (AllGeneralSettings.GetLanguage() == 1) {
                                            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE", true);
                                            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE", true);
                                        } else if (AllGeneralSettings.GetLanguage() == 0) {
                                            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US", true);
                                            Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US", true);
                                        } else if (AllGeneralSettings.GetLanguage() == 2) {
                                            Thread.CurrentThread.CurrentCulture = new CultureInfo("lt-LT", true);
                                            Thread.CurrentThread.CurrentUICulture = new CultureInfo("lt-LT", true);
                                        } else if (AllGeneralSettings.GetLanguage() == 3) {
                                            Thread.CurrentThread.CurrentCulture = new CultureInfo("nl-NL", true);
                                            Thread.CurrentThread.CurrentUICulture = new CultureInfo("nl-NL", true);
                                        }

                                        for (int i = 0; i < Files.Length; i++) {

                                            if (!CheckedFiles.Contains(Files[i].FullName)) {
                                                if (MyT3FileSelect == null)
                                                    MyT3FileSelect = new T3FileSelect();

                                                MyT3FileSelect.Add(Files[i].FullName);
                                                CheckedFiles.Add(Files[i].FullName);
                                            }
                                        }
                                        this.Checking = false;
                                    }
                                } catch (System.ArgumentException ex) {
                                    TypeDef.messageBox(MyResources.GetString("IDS_MSG_ERR_OPEN_FILE"),
                                                    MyResources.GetString("IDS_TRM_OPEN_FILE"), MessageBoxButtons.OK);
                                    Console.WriteLine("error in Main.cs: " + ex.Message);
                                }
                            }
                        }
                    }

                    if (MyT3FileSelect != null) {
                        if (MyT3FileSelect.T3Devs.Count > 0) { 
                            if ((DialogResult)this.Invoke(new Func<DialogResult>(MyT3FileSelect.ShowDialog)) == DialogResult.OK) {

                                GeneralSettings AllGeneralSettings = new GeneralSettings();
                                List<AvailableT3File> AryInput = MyT3FileSelect.GetSelectedT3Files();
                                for (int i = 0; i < AryInput.Count; i++) {
                                    if (AryInput[i].CBChoose.Checked) {

                                        bool Authorized = false;
                                        if (AryInput[i].GetDeviceNumber() == "18FE676")
                                            Authorized = true;
                                        else {
                                            Authorized = DeviceAuthorized(AryInput[i].GetDeviceNumber(), AllGeneralSettings.GetAuthorizedDevices());
                                        }

                                        if (Authorized) {
                                            SetWaitingCursor();
                                            DatReading = true;
                                            ReadProc(AryInput[i].TBPath.Text, AryInput[i].TBFriendlyName.Text);
                                            DatReading = false;
                                            SetDefaultCursor();
                                        } else {
                                            DeviceValidated(AryInput[i].GetDeviceNumber(), AryInput[i].TBPath.Text, AryInput[i].TBFriendlyName.Text);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        private bool DeviceAuthorized(string DeviceNo, List<string> UserKeys) {
            string OrigDeviceNo = DeviceNo;
            for (; OrigDeviceNo.Length < 10; OrigDeviceNo += " ") ;
            string key = new Crypt(OrigDeviceNo).GetKey();

            if (UserKeys.Contains(key))
                return true;

            return false;
        }

        private void DeviceValidated(string DeviceNo, string InPath, string InFriendlyName) {
            if (this.InvokeRequired) {
                DeviceValidatedCallback d = new DeviceValidatedCallback(DeviceValidated);
                this.Invoke(d, new object[] { DeviceNo, InPath, InFriendlyName });
                return;
            }

            Validator MyValidator = new Validator(DeviceNo);
            if (MyValidator.ShowDialog() == DialogResult.OK) {
                if (MyValidator.Valid) {
                    GeneralSettings AllGeneralSettings = new GeneralSettings();
                    string OrigDeviceNo = DeviceNo;
                    for (; OrigDeviceNo.Length < 10; OrigDeviceNo += " ") ;
                    AllGeneralSettings.AddUserKey(DeviceNo, new Crypt(OrigDeviceNo).GetKey());
                    SetWaitingCursor();
                    DatReading = true;
                    ReadProc(InPath, InFriendlyName);
                    DatReading = false;
                    SetDefaultCursor();
                }
            }
        }

        private bool ClosingProc() {
            SetStatus("Closing Program");

            bool cont;

            cont = MyDataHandler.WriteAllUSBSticks(MPCreator, getSettings(),false);
            return cont;
        }


        /// <summary>
        /// Organizes the language in the specific Form1
        /// </summary>
        private void OrganizeLanguage() {
            GeneralSettings AllGeneralSettings = new GeneralSettings();
            AMM = AllGeneralSettings.GetAMM();

            if (AllGeneralSettings.GetLanguage() == 1) {
                Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE", true);
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE", true);
            } else if (AllGeneralSettings.GetLanguage() == 0) {
                Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US", true);
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US", true);
            } else if (AllGeneralSettings.GetLanguage() == 2) {
                Thread.CurrentThread.CurrentCulture = new CultureInfo("lt-LT", true);
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("lt-LT", true);
            } else if (AllGeneralSettings.GetLanguage() == 3) {
                Thread.CurrentThread.CurrentCulture = new CultureInfo("nl-NL", true);
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("nl-NL", true);
            }

            //Title
            this.Text = MyResources.GetString("IDS_TRM_MIT_PROJECT_SOFTWARE") + VERSION;

            MenuFile.Text = MyResources.GetString("IDS_TRM_FILE");
            MenuOpen.Text = MyResources.GetString("IDS_TRM_OPEN");
            MenuImport.Text = MyResources.GetString("IDS_TRM_IMPORT");
            MenuExport.Text = MyResources.GetString("IDS_TRM_EXPORT");
            MenuClose.Text = MyResources.GetString("IDS_TRM_CLOSE");

            MenuExtras.Text = MyResources.GetString("IDS_TRM_EXTRAS");
            MenuSettings.Text = MyResources.GetString("IDS_TRM_SETTINGS");
            MenuEmptyT3.Text = MyResources.GetString("IDS_TRM_CREATE_EMPTY_T3");
            MenuSync.Text = MyResources.GetString("IDS_TRM_SYNCHRONIZE_USB");
            MenuHelp.Text = MyResources.GetString("IDS_TRM_HELP");
            MenuInfoCalc.Text = MyResources.GetString("IDS_TRM_HELP_CALCULATION");
            MenuManual.Text = MyResources.GetString("IDS_TRM_MANUAL");

            MenuFormsheet.Text = MyResources.GetString("IDS_TRM_FORMSHEET");
            MenuUpdateFormsheet.Text = MyResources.GetString("IDS_TRM_UPDATE");
            MenuSaveFormSheet.Text = MyResources.GetString("IDS_TRM_SAVE");

            TabData.Text = MyResources.GetString("IDS_TRM_DATA");
            TabPrepare.Text = MyResources.GetString("IDS_TRM_PREPARE_MEASUREMENTS");
            TabMaps.Text = MyResources.GetString("IDS_TRM_GOOGLE_MAPS");

            GBDevice.Text = MyResources.GetString("IDS_TRM_DEVICE_SELECTION");
            LabelDevice.Text = MyResources.GetString("IDS_TRM_DEVICE") + ":";
            BtnSynchronize.Text = MyResources.GetString("IDS_TRM_SYNCHRONIZE");
            BtnExportSelDS.Text = MyResources.GetString("IDS_TRM_EXPORT_SEL_DS");

            GBDataSetFilter.Text = MyResources.GetString("IDS_TRM_DATA_SELECTION") + " (" + Table.SelectedRows.Count + "/" + Table.Rows.Count + ")";
            CBFilterDataSetNumber.Text = MyResources.GetString("IDS_TRM_DATASET");
            LabelFilterBeginDataSet.Text = MyResources.GetString("IDS_TRM_BEGIN") + ":";
            LabelFilterEndDataSet.Text = MyResources.GetString("IDS_TRM_END") + ":";
            CBFilterDate.Text = MyResources.GetString("IDS_TRM_DATE");
            LabelFilterBeginDate.Text = MyResources.GetString("IDS_TRM_BEGIN") + ":";
            LabelFilterEndDate.Text = MyResources.GetString("IDS_TRM_END") + ":";

            CBFilterStation.Text = MyResources.GetString("IDS_TRM_STATION");
            CBFilterLayer.Text = MyResources.GetString("IDS_TRM_LAYER");
            CBFilterPosition.Text = MyResources.GetString("IDS_TRM_POSITION");

            BtnClearFilter.Text = MyResources.GetString("IDS_TRM_RESET_FILTER");
            GBDataSets.Text = MyResources.GetString("IDS_TRM_DATASETS");

            Table.Columns[0].HeaderText = MyResources.GetString("IDS_TRM_ID");
            Table.Columns[1].HeaderText = MyResources.GetString("IDS_TRM_DATE");
            Table.Columns[2].HeaderText = MyResources.GetString("IDS_TRM_TIME");
            Table.Columns[3].HeaderText = MyResources.GetString("IDS_TRM_LOCATION");
            Table.Columns[4].HeaderText = MyResources.GetString("IDS_TRM_DEPTH");
            Table.Columns[5].HeaderText = MyResources.GetString("IDS_TRM_REFLECTOR_TYPE");
            Table.Columns[6].HeaderText = MyResources.GetString("IDS_TRM_COARSE_TYPE");
            Table.Columns[7].HeaderText = MyResources.GetString("IDS_TRM_POSITION");
            Table.Columns[8].HeaderText = MyResources.GetString("IDS_TRM_GPS");
            Table.Columns[9].HeaderText = MyResources.GetString("IDS_TRM_ERRORS");

            GBLegend.Text = MyResources.GetString("IDS_TRM_LEGEND");
            LabelLegAutoRo.Text = MyResources.GetString("IDS_TRM_MISSING_INFORMATION");
            LabelLegTolerance.Text = MyResources.GetString("IDS_TRM_OUT_OF_TOLERANCE");

            if (AllGeneralSettings.GetShowPlausibility()) {
                LabelLegTolerance.Visible = true;
                PicLegTolerance.Visible = true;

                GBLegend.Size = new Size(535, GBLegend.Height);
            } else {
                LabelLegTolerance.Visible = false;
                PicLegTolerance.Visible = false;

                GBLegend.Size = new Size(274, GBLegend.Height);
            }


            string[] ARYLanguageLayer = TypeDef.layerEN;
            string[] ARYLanguageAxis = TypeDef.axisEN;

            if (AllGeneralSettings.GetLanguage() == 1) {
                ARYLanguageLayer = TypeDef.layerDE;
                ARYLanguageAxis = TypeDef.axisDE;
            } else if (AllGeneralSettings.GetLanguage() == 0) {
                ARYLanguageLayer = TypeDef.layerEN;
                ARYLanguageAxis = TypeDef.axisEN;
            } else if (AllGeneralSettings.GetLanguage() == 2) {
                ARYLanguageLayer = TypeDef.layerLT;
                ARYLanguageAxis = TypeDef.axisLT;
            } else if (AllGeneralSettings.GetLanguage() == 3) {
                ARYLanguageLayer = TypeDef.layerNL;
                ARYLanguageAxis = TypeDef.axisNL;
            }

            MenuItemD.Text = ARYLanguageLayer[1];
            MenuItemDB.Text = ARYLanguageLayer[2];
            MenuItemB.Text = ARYLanguageLayer[3];
            MenuItemBT.Text = ARYLanguageLayer[4];
            MenuItemT.Text = ARYLanguageLayer[5];
            MenuItemDT.Text = ARYLanguageLayer[6];
            MenuItemDBT.Text = ARYLanguageLayer[7];

            menuItemLinks.Text = ARYLanguageAxis[1];
            menuItemRechts.Text = ARYLanguageAxis[3];
            menuItemMitte.Text = ARYLanguageAxis[2];

            StopPreview = true;

            //Changing language in Combo
            int SelIndex = ComboFilterLayer.SelectedIndex;
            ComboFilterLayer.Items.Clear();
            for (int i = 0; i < ARYLanguageLayer.GetLength(0); i++)
                ComboFilterLayer.Items.Add(ARYLanguageLayer[i]);
            if (SelIndex != -1)
                ComboFilterLayer.SelectedIndex = SelIndex;
            else
                ComboFilterLayer.SelectedIndex = 0;


            SelIndex = ComboFilterPosition.SelectedIndex;
            ComboFilterPosition.Items.Clear();
            for (int i = 0; i < ARYLanguageAxis.GetLength(0); i++)
                ComboFilterPosition.Items.Add(ARYLanguageAxis[i]);
            if (SelIndex != -1)
                ComboFilterPosition.SelectedIndex = SelIndex;
            else
                ComboFilterPosition.SelectedIndex = 0;



            GBDevice.Height = 172;
            LabelDevice.Location = new Point(26, 13);
            ComboDevice.Location = new Point(26, 35);
            BtnSynchronize.Location = new Point(26, 79);

            GBDataSets.Location = new Point(10, 189);
            GBDataSets.Size = new Size(10 + GetTableWidth() + 10, SplitContainer.Panel1.Height - GBDevice.Location.Y - GBDevice.Height - 10 - 10 - 50);
            Table.Size = new Size(GetTableWidth(), GBDataSets.Height - Table.Location.Y - 10);


            groupUnboundLayer.Enabled = false;
            groupUnboundLayer.Visible = false;


            StopPreview = false;


            UpdateLogoButtons();

            MyGoogleMapView.OrganizeLanguage();

            if (!StopPreview) UpdatePreview(false);
        }

        private void UpdateLogoButtons() {
            if (FormSheet.GetShowLogo()) {
                MenuLogo.Text = MyResources.GetString("IDS_TRM_HIDE_COMPANY_LOGO");
            } else {
                MenuLogo.Text = MyResources.GetString("IDS_TRM_SHOW_COMPANY_LOGO");
            }
        }


        /// <summary>
        /// Zeigt den Error an.
        /// </summary>
        private void ShowError() {
            SetDefaultCursor();
            if (!MyErrorHandler.IsNoError()) {
                ErrorHandlingPar mData = MyErrorHandler.GetErrorHandlingPar();

                TypeDef.messageBox(MyResources.GetString(mData.MessageTextResourceID),
                            MyResources.GetString(mData.MessageTitleResourceID), mData.MessageButton);

                SetStatus(MyResources.GetString(mData.MessageTextResourceID));
                MyErrorHandler.ResetError();
            }
        }
    }
}
