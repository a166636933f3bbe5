/*
 * Plans measurement points for a road building and shows them in one grid together with the points
 * already stored for the selected device. The user enters a building, a start and end position and
 * a step, ticks an axis pattern in the check box grid and chooses up to three reflector/layer
 * pairs. BtnCreateMP_Click expands these into T3MeasProc entries in PreMPs, draws a preview bitmap
 * and appends rows marked "PC" below the device's "USB" rows. The grid index is shared state: rows
 * below GetSelectedDeviceMPCount() map to the device's MPs list, and the rows after them map to
 * PreMPs in order. Devices arrive through AddDevice, and KnownDevices and ComboDevices are kept at
 * matching indices. ReadyToSave merges PreMPs into the device list and turns every row into "USB".
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using MIT_SCAN_TX_Lib;
using MIT_FUNCTIONS;
using System.Text.RegularExpressions;
using System.Resources;
using System.Threading;
using System.Globalization;
using System.Collections;
using Projektsoftware.Events;
using GeneralHelpers;

namespace Projektsoftware
{
    public partial class MPCreator : UserControl
    {
        #region Events

        /// <summary>
        /// Raised from ComboDevices_SelectedIndexChanged with the combo box as sender, before
        /// ChangeDevice reloads the grid.
        /// </summary>
        public event ComboBoxSelectedIndexChangedEventHandler DeviceChanged;
        /// <summary>
        /// Raised with the DeviceNo of the selected device after Init and after ReadyToSave has
        /// merged the planned points.
        /// </summary>
        public event NewDataEventHandler NewData;
        /// <summary>
        /// Raised by BtnApply_Click with the DeviceNo of the selected device, and only when
        /// ComboDevices has at least one entry.
        /// </summary>
        public event SaveUSBStickEventHandler SaveFile;

        #endregion Events

		/// <summary>
		/// Column indices of TableMP, in the order the columns are added: Status holds "PC" or
		/// "USB", and Count equals the seven columns.
		/// </summary>
		private enum TableConst { Status, Building, PosMain, PosSub, Refl, Layer, Axis, Count };

        /// <summary>
        /// Check boxes of the laying scheme indexed [row, axis], where axis 0, 1 and 2 sit under
        /// the left, centre and right labels; only the first CurrRows rows are visible.
        /// </summary>
        private CheckBox[,] Pattern;
        /// <summary>
        /// Number of visible pattern rows, kept between 1 and 10 by Plus_Click and Minus_Click.
        /// </summary>
        private int CurrRows;

        /// <summary>
        /// Lets AddDevice re-invoke itself on the UI thread when it is called from another thread.
        /// </summary>
        private delegate void AddDeviceCallback(Device InDevice, List<T3MeasProc> MPs);

        /// <summary>
        /// Device that was selected before the latest switch; ChangeDevice writes that device's
        /// list back before it moves on.
        /// </summary>
        private Device PreDevice;
        private System.Resources.ResourceManager MyResources;
        /// <summary>
        /// Device list whose order must match the ComboDevices items, because GetSelectedDevice
        /// looks up a device by the combo's SelectedIndex.
        /// </summary>
        public MyDeviceList KnownDevices;
        /// <summary>
        /// Points planned on the PC and not yet merged into a device; the grid rows from
        /// GetSelectedDeviceMPCount() onward mirror this list index by index.
        /// </summary>
        private List<T3MeasProc> PreMPs;
        /// <summary>
        /// Set when a device row is deleted, so NewDataAvailable marks the apply button even when
        /// no "PC" row is left; ReadyToSave clears it.
        /// </summary>
        private bool USBDataDeleted;
        /// <summary>
        /// Unit system last applied to the unit labels by UpdateUnitSystem; OrganizeLanguage
        /// compares the current setting against it to see whether the labels must change.
        /// </summary>
        private UnitSys MyUnitSys;


		/// <summary>
		/// InitializeComponent must run first, because Init maps the designer's check boxes into
		/// Pattern and fills the combo boxes it created.
		/// </summary>
		public MPCreator()
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			InitializeComponent();
            Init();
		}

        /// <summary>
        /// Prepares the runtime state: it builds the check box matrix, sets the row count, fills
        /// the reflector lists and the empty lists, then applies the language texts.
        /// </summary>
        void Init()
        {
            MyResources = new System.Resources.ResourceManager("Projektsoftware.Properties.Resources", typeof(global::Projektsoftware.Properties.Resources).Assembly);

            // Ten rows by three axes; the designer shows rows 0 to 2 and hides rows 3 to 9.
            Pattern = new CheckBox[10, 3];
            Pattern[0, 0] = CB00;
            Pattern[0, 1] = CB01;
            Pattern[0, 2] = CB02;
            Pattern[1, 0] = CB10;
            Pattern[1, 1] = CB11;
            Pattern[1, 2] = CB12;
            Pattern[2, 0] = CB20;
            Pattern[2, 1] = CB21;
            Pattern[2, 2] = CB22;
            Pattern[3, 0] = CB30;
            Pattern[3, 1] = CB31;
            Pattern[3, 2] = CB32;
            Pattern[4, 0] = CB40;
            Pattern[4, 1] = CB41;
            Pattern[4, 2] = CB42;
            Pattern[5, 0] = CB50;
            Pattern[5, 1] = CB51;
            Pattern[5, 2] = CB52;
            Pattern[6, 0] = CB60;
            Pattern[6, 1] = CB61;
            Pattern[6, 2] = CB62;
            Pattern[7, 0] = CB70;
            Pattern[7, 1] = CB71;
            Pattern[7, 2] = CB72;
            Pattern[8, 0] = CB80;
            Pattern[8, 1] = CB81;
            Pattern[8, 2] = CB82;
            Pattern[9, 0] = CB90;
            Pattern[9, 1] = CB91;
            Pattern[9, 2] = CB92;

            // Three matches the rows the designer leaves visible, so Plus and Minus start from the
            // state on screen.
            CurrRows = 3;

            GeneralSettings v = new GeneralSettings();
            // T3MeasProc reads this static language index, so it is set before any entry is
            // created or shown.
            T3MeasProc.currLanguage = v.GetLanguage();

            // Every reflector name goes into the three reflector combos and into the grid column;
            // SetEnabledReflectors narrows these lists later to what a device supports.
            String[] Refls = TypeDef.reflectorT3;
            for (int i = 0; i < Refls.GetLength(0); i++)
            {
                ComboFirstRefl.Items.Add(Refls[i]);
                ComboSecondRefl.Items.Add(Refls[i]);
                ComboThirdRefl.Items.Add(Refls[i]);
                PreReflector.Items.Add(Refls[i]);
            }
            // Selects the first reflector in each combo, but only when the list is not empty,
            // since SelectedIndex 0 on an empty combo would throw.
            if (ComboFirstRefl.Items.Count > 0)
            {
                ComboFirstRefl.SelectedIndex = 0;
                ComboSecondRefl.SelectedIndex = 0;
                ComboThirdRefl.SelectedIndex = 0;
            }

            PreMPs = new List<T3MeasProc>();
            KnownDevices = new MyDeviceList();
            USBDataDeleted = false;

            // Raises NewData only when a handler is attached.
            OnNewData();
            // Fills the layer and axis lists and all captions in the current language; the grid's
            // combo columns get their items here.
            OrganizeLanguage();
        }

        /// <summary>
        /// Re-lays out the control: the left column is stacked from TableMP's top with 10 px gaps,
        /// and the header controls are centred vertically on LabelPreMP.
        /// </summary>
        private void MPCreator_Resize(object sender, EventArgs e)
        {
            // Mono scales the control inside InitializeComponent, before Init has made the pattern.
            if (Pattern == null) return;
            // Panel scrolls automatically, so making it as large as the control lets content
            // beyond the visible area scroll.
            Panel.Size = this.Size;

            // Centring example: LabelPreMP at Y 21 with height 16 has its middle at 29, so a label
            // 14 high goes to Y 29 - 7 = 22.
            LabelDevice.Location = new Point(LabelDevice.Location.X, LabelPreMP.Location.Y + LabelPreMP.Height / 2 - LabelDevice.Height / 2);
            ComboDevices.Location = new Point(LabelDevice.Location.X + LabelDevice.Width + 10, LabelPreMP.Location.Y + LabelPreMP.Height / 2 - ComboDevices.Height / 2);
            PicActiv.Location = new Point(GBPreSettings.Location.X + GBPreSettings.Width - PicActiv.Width, LabelPreMP.Location.Y + LabelPreMP.Height / 2 - PicActiv.Height / 2);
            LabelDeviceActive.Location = new Point(PicActiv.Location.X - 10 - LabelDeviceActive.Width, LabelPreMP.Location.Y + LabelPreMP.Height / 2 - LabelDeviceActive.Height / 2);

            // Each following group box takes the bottom of the box placed just before it, so these
            // lines must keep this order.
            GBPreSettings.Location = new Point(20, TableMP.Location.Y);
            GBScheme.Location = new Point(20, GBPreSettings.Location.Y + GBPreSettings.Height + 10);
            GBLayer.Location = new Point(20, GBScheme.Location.Y + GBScheme.Height + 10);
            BtnCreateMP.Location = new Point(20, GBLayer.Location.Y + GBLayer.Height + 10);
            GBPlanMeasurementPoints.Location = new Point(20, BtnCreateMP.Location.Y + BtnCreateMP.Height + 10);
            // The scheme box may have moved, so the check boxes and the road picture are laid out
            // again.
            OrganizeVirtualRoad();

            // The grid fills the height less 190 px, e.g. 710 px for a 900 px control; the
            // buildings box and the USB box follow 10 px below it.
            TableMP.Height = this.Height - 190;
            GBBuildings.Location = new Point(TableMP.Location.X, TableMP.Location.Y + TableMP.Height + 10);
            GBTransferToUSB.Location = new Point(GBBuildings.Location.X + GBBuildings.Width + 50, GBBuildings.Location.Y);
        }

        /// <summary>
        /// Reads the language index (0 English, 1 German, 2 Lithuanian, 3 Dutch), sets the thread
        /// culture, rebuilds the language-dependent item lists and captions, and reloads the grid.
        /// </summary>
        public void OrganizeLanguage()
        {
            GeneralSettings v = new GeneralSettings();
            T3MeasProc.currLanguage = v.GetLanguage();

            // English arrays are the default, so any other language index keeps English items and
            // leaves the thread culture as it was.
            String[] Layers = TypeDef.layerEN;
            String[] Axis = TypeDef.axisEN;

            if (v.GetLanguage() == 1)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("de-DE");

                Layers = TypeDef.layerDE;
                Axis = TypeDef.axisDE;
            }
            else if (v.GetLanguage() == 0)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("en-US");

                Layers = TypeDef.layerEN;
                Axis = TypeDef.axisEN;
            }
            else if (v.GetLanguage() == 3)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("nl-NL");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("nl-NL");

                Layers = TypeDef.layerNL;
                Axis = TypeDef.axisNL;
            }
            else if (v.GetLanguage() == 2)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("lt-LT");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("lt-LT");

                Layers = TypeDef.layerLT;
                Axis = TypeDef.axisLT;
            }

            // Rows are cleared before the combo column items are replaced, because a combo cell
            // whose value is not among its column's items raises a grid data error; the rows are
            // rebuilt further down.
            ClearMeasProcs();

            PreLayer.Items.Clear();
            PreAxis.Items.Clear();
            ComboFirstLayer.Items.Clear();
            ComboSecondLayer.Items.Clear();
            ComboThirdLayer.Items.Clear();

            for (int i = 0; i < Layers.GetLength(0); i++)
            {
                PreLayer.Items.Add(Layers[i]);

                // The "-" entry goes only into the grid column, so a grid cell can hold "no layer"
                // while the three layer combos cannot.
                if (Layers[i] != "-")
                {
                    ComboFirstLayer.Items.Add(Layers[i]);
                    ComboSecondLayer.Items.Add(Layers[i]);
                    ComboThirdLayer.Items.Add(Layers[i]);
                }
            }
            // These indices refer to the list without "-", so it must keep at least seven entries.
            ComboFirstLayer.SelectedIndex = 6;
            ComboSecondLayer.SelectedIndex = 1;
            ComboThirdLayer.SelectedIndex = 0;

            for (int i = 0; i < Axis.GetLength(0); i++)
            {
                PreAxis.Items.Add(Axis[i]);
            }

            // Device rows come first and "PC" rows after them, which keeps the row-to-list mapping
            // used by EndEdit and the delete handler.
            if (ComboDevices.SelectedItem != null)
            {
                Device v2 = GetSelectedDevice();
                if (v2.Activ)
                {
                    MeasProcsToTable(v2.MPs, TableMP, false);
                }
            }

            MeasProcsToTable(PreMPs, TableMP, true);

            String NxtHwM = "";
            float NxtHwMWert = 0;
            String NxtHwS = "";
            float NxtHwSWert = 0;
            String NxtHwUnit = "";
            int NxtHwFact = 0;

            // GetUnitParams returns the main and sub unit names through its ref arguments; only
            // the names are used here.
            v.GetUnitParams(UnitDim.HwMain, ref NxtHwM, ref NxtHwMWert, ref NxtHwUnit, ref NxtHwFact);
            v.GetUnitParams(UnitDim.HwSub, ref NxtHwS, ref NxtHwSWert, ref NxtHwUnit, ref NxtHwFact);

            LabelDevice.Text = MyResources.GetString("IDS_TRM_TARGET_DEVICE") + ":";
            LabelDeviceActive.Text = MyResources.GetString("IDS_TRM_ACTIVE") + ":";
            GBPreSettings.Text = MyResources.GetString("IDS_TRM_INFORMATION_BUILDING");
            LBuilding.Text = MyResources.GetString("IDS_TRM_BUILDING") + ":";
            LBegin.Text = MyResources.GetString("IDS_TRM_BEGIN") + ":";
            LEnd.Text = MyResources.GetString("IDS_TRM_END") + ":";
            LabelIncr.Text = MyResources.GetString("IDS_TRM_INCREMENT") + ":";
            LMainFrom.Text = NxtHwM;
            LMainTo.Text = NxtHwM;
            LSubFrom.Text = NxtHwS;
            LSubTo.Text = NxtHwS;
            LStepUnit.Text = NxtHwS;
            GBScheme.Text = MyResources.GetString("IDS_TRM_SCHEME_LAYING_PLAN");
            LLeft.Text = MyResources.GetString("IDS_TRM_LEFT");
            LCenter.Text = MyResources.GetString("IDS_TRM_CENTER");
            LRight.Text = MyResources.GetString("IDS_TRM_RIGHT");
            GBLayer.Text = MyResources.GetString("IDS_TRM_REFLECTORS_EACH_MEAS_POINT");
            BtnCreateMP.Text = MyResources.GetString("IDS_TRM_CREATE_MEASUREMENT_PLAN");
            GBPlanMeasurementPoints.Text = MyResources.GetString("IDS_TRM_LAYING_PLAN");
            LabelPreMP.Text = MyResources.GetString("IDS_TRM_PREPARED_MEASUREMENTS_PC");


            // Column headings use fixed unit texts per unit system, and Metric is also the
            // fallback for any other value.
            String HwM = "km";
            String HwS = "m";
            if (v.GetUnitIndicator() == UnitSys.Metric || v.GetUnitIndicator() == UnitSys.Decimal_Metric)
            {
                HwM = "km";
                HwS = "m";
            }
            else if (v.GetUnitIndicator() == UnitSys.Decimal_USC)
            {
                HwM = "*100 ft";
                HwS = "ft";
            }
            else if (v.GetUnitIndicator() == UnitSys.MilesTenth)
            {
                HwM = "mi";
                HwS = "1/10 mi";
            }
            PreSaveLocation.HeaderText = MyResources.GetString("IDS_TRM_STORAGE_PLACE");
            PreBuilding.HeaderText = MyResources.GetString("IDS_TRM_BUILDING");
            PrePosMain.HeaderText = MyResources.GetString("IDS_TRM_POSITION") + " ("+HwM+")";
            PrePosSub.HeaderText = MyResources.GetString("IDS_TRM_POSITION") + " (" + HwS + ")";
            PreReflector.HeaderText = MyResources.GetString("IDS_TRM_REFLECTOR");
            PreLayer.HeaderText = MyResources.GetString("IDS_TRM_LAYER");
            PreAxis.HeaderText = MyResources.GetString("IDS_TRM_AXIS");

            GBBuildings.Text = MyResources.GetString("IDS_TRM_EXISTING_BUILDINGS");
            GBTransferToUSB.Text = MyResources.GetString("IDS_TRM_TRANSFER_TO_USB");
            BtnApply.Text = MyResources.GetString("IDS_TRM_TRANSFER_TO_USB");

            CBDoSort.Text = MyResources.GetString("IDS_TRM_SORT_MEAS_POINTS_POSITION");
            RadioAscending.Text = MyResources.GetString("IDS_TRM_ASCENDING");
            RadioDescending.Text = MyResources.GetString("IDS_TRM_DESCENDING");

            // UpdateUnitSystem runs only when the system has changed, and it then replaces the
            // unit labels set above with its fixed texts.
            if (v.GetUnitIndicator() != MyUnitSys)
            {
                UpdateUnitSystem();
            }
        }

        /// <summary>
        /// Places the visible and hidden check boxes on a grid and paints the road background sized
        /// to the visible rows.
        /// </summary>
        private void OrganizeVirtualRoad()
        {
            //Variables
            int PStart, PStartY, PWidth, PHeight;
            int Indent = 20;
            int DistX = 134;
            int DistY = 61;

            //Positions
            PStart = Picture.Location.X + Indent;
            // A box in row i and axis n lands at (Picture.X + 20 + n*134, Picture.Y + 20 + i*61);
            // e.g. row 1 centre gives (-1+20+134, 0+20+61) = (153, 81).
            PStartY = Picture.Location.Y + Indent;

            //Checkboxes Pattern
            if (CurrRows > 3)
            {
                // With more than three rows the height grows with each row: 5 rows and a 14 px box
                // give 20 + 4*61 + 14 + 20 = 298.
                Picture.Height = Indent + (CurrRows - 1) * DistY + CB00.Height + Indent;
            }
            else
            {
                // Up to three rows keep the three-row height, 20 + 122 + 14 + 20 = 176, the
                // designer's height of the picture.
                Picture.Height = Indent + 2 * DistY + CB00.Height + Indent;
            }
            // The picture is 309 px wide with more than three rows and 326 px otherwise.
            if (CurrRows > 3)
            {
                Picture.Width = 309;
            }
            else
            {
                Picture.Width = 326;
            }
            DrawingHelpers v = new DrawingHelpers();
            Bitmap Res_pic = new Bitmap(Picture.Width, Picture.Height);
            Graphics g = Graphics.FromImage(Res_pic);
            // The background is a raised grey rectangle over the whole bitmap.
            v.DrawSmartRectangle(g, new Rectangle(new Point(0, 0), Picture.Size), Color.Gray, DrawingHelpers.ThreeDStyle.Raised);

            for (int i = 0; i < Pattern.GetLength(0); i++)
            {
                for (int n = 0; n < Pattern.GetLength(1); n++)
                {
                    // Hidden boxes are moved too, so showing a row with Plus needs no further
                    // placement.
                    Pattern[i, n].BackColor = Color.Gray;
                    Pattern[i, n].Location = new Point(PStart + n * DistX, PStartY + i * DistY);
                }
            }
            Picture.Image = Res_pic;
        }

        /// <summary>
        /// Runs the same handler as the button, including its checks and messages.
        /// </summary>
        public void NewCreation()
        {
            BtnCreateMP.PerformClick();
        }

        /// <summary>
        /// Stores the current unit system and sets the five unit labels beside the position and
        /// step boxes to fixed texts for it.
        /// </summary>
        public void UpdateUnitSystem()
        {
            GeneralSettings v = new GeneralSettings();
            MyUnitSys = v.GetUnitIndicator();
            if (v.GetUnitIndicator() == UnitSys.Metric || v.GetUnitIndicator() == UnitSys.Decimal_Metric)
            {
                LMainFrom.Text = "km";
                LSubFrom.Text = "m";
                LMainTo.Text = "km";
                LSubTo.Text = "m";
                LStepUnit.Text = "m";
            }
            else if (v.GetUnitIndicator() == UnitSys.Decimal_USC)
            {
                LMainFrom.Text = "*100 ft";
                LSubFrom.Text = "ft";
                LMainTo.Text = "*100 ft";
                LSubTo.Text = "ft";
                LStepUnit.Text = "ft";
            }
            else if (v.GetUnitIndicator() == UnitSys.MilesTenth)
            {
                LMainFrom.Text = "mi";
                LSubFrom.Text = "1/10 mi";
                LMainTo.Text = "mi";
                LSubTo.Text = "1/10 mi";
                LStepUnit.Text = "1/10 mi";
            }
        }

        /// <summary>
        /// Adds the given points to the selected device's own list, skipping any that Contains
        /// already finds, then appends rows for that whole list to the grid.
        /// </summary>
        public void AddUSBMeasProcs(List<T3MeasProc> MPs)
        {
            List<T3MeasProc> v = GetSelectedDevice().MPs;
            for (int i = 0; i < MPs.Count; i++)
            {
                if (!v.Contains(MPs[i]))
                {
                    v.Add(MPs[i]);
                }
            }

            MeasProcsToTable(v, TableMP, false);
        }

        /// <summary>
        /// Looks the device up by its number and returns its list, or a new empty list when the
        /// stored list is null; the empty list is not stored.
        /// </summary>
        public List<T3MeasProc> GetUSBMeasProcs(String USB_ID)
        {
            if (KnownDevices.MyList[KnownDevices.ExistDevice(USB_ID)].MPs != null)
            {
                return KnownDevices.MyList[KnownDevices.ExistDevice(USB_ID)].MPs;
            }
            else
            {
                return new List<T3MeasProc>();
            }
        }

        /// <summary>
        /// Empties the grid only; PreMPs and the device lists keep their entries.
        /// </summary>
        private void ClearMeasProcs()
        {
            TableMP.Rows.Clear();
        }

        /// <summary>
        /// Each reflector row check box enables its reflector and layer combo; the designer starts
        /// them unchecked and disabled.
        /// </summary>
        private void CBD_CheckedChanged(object sender, EventArgs e)
        {
            ComboFirstRefl.Enabled = CBFirst.Checked;
            ComboFirstLayer.Enabled = CBFirst.Checked;
        }

        private void CBB_CheckedChanged(object sender, EventArgs e)
        {
            ComboSecondRefl.Enabled = CBSecond.Checked;
            ComboSecondLayer.Enabled = CBSecond.Checked;
        }

        private void CBT_CheckedChanged(object sender, EventArgs e)
        {
            ComboThirdRefl.Enabled = CBThird.Checked;
            ComboThirdLayer.Enabled = CBThird.Checked;
        }

        /// <summary>
        /// Builds a new plan: it validates the inputs, discards the previous "PC" plan, expands the
        /// position range by the axis pattern and the enabled reflector rows into PreMPs, draws the
        /// preview and appends the new rows.
        /// </summary>
        private void BtnCreateMP_Click(object sender, EventArgs e)
        {
            // An empty building name stops everything with a message; no point is created.
            if (!TBBuilding.Text.Equals(""))
            {
                // At least one reflector row must be ticked, otherwise a message is shown.
                if (CBFirst.Checked || CBSecond.Checked || CBThird.Checked)
                {
                    PreMPs.Clear();
                    // Removes the old "PC" rows from the end down to the device row count, so
                    // device rows stay and the indices still to be removed stay valid.
                    for (int i = TableMP.Rows.Count - 1; i >= GetSelectedDeviceMPCount(); i--)
                    {
                        TableMP.Rows.RemoveAt(i);
                    }
                    GeneralSettings v = new GeneralSettings();
                    // Number of sub units per main unit; positions are handled as one number, main
                    // * factor + sub.
                    int MainSubFactor = v.GetSubToMainFactor();
                    // Unit code passed to T3MeasProc: 0 by default, 2 for Decimal_USC and 3 for
                    // MilesTenth.
                    byte Unit = 0;
                    if (v.GetUnitIndicator() == UnitSys.Decimal_USC)
                    {
                        Unit = 2;
                    }
                    else if (v.GetUnitIndicator() == UnitSys.MilesTenth)
                    {
                        Unit = 3;
                    }
                    String Bauwerk = TBBuilding.Text;
                    // Carries an overflowing sub value into the main value; with a factor of 1000,
                    // main 1 and sub 2500 become main 3 and sub 500. For the step only the parse
                    // is checked.
                    CheckNumberOfSubDist(TBMainStart, TBSubStart, MainSubFactor);
                    CheckNumberOfSubDist(TBMainEnd, TBSubEnd, MainSubFactor);
                    CheckNumberOfSubDist(TBStep, null, MainSubFactor);

                    // Negative inputs are reset to 0, except under Decimal_USC, which keeps them.
                    if (v.GetUnitIndicator() != UnitSys.Decimal_USC)
                    {
                        if (General.convertToInt32(TBMainStart.Text) < 0)
                        {
                            TBMainStart.Text = "0";
                        }
                        if (General.convertToInt32(TBSubStart.Text) < 0)
                        {
                            TBSubStart.Text = "0";
                        }
                        if (General.convertToInt32(TBMainEnd.Text) < 0)
                        {
                            TBMainEnd.Text = "0";
                        }
                        if (General.convertToInt32(TBSubEnd.Text) < 0)
                        {
                            TBSubEnd.Text = "0";
                        }
                        if (General.convertToInt32(TBStep.Text) < 0)
                        {
                            TBStep.Text = "0";
                        }
                    }
                    int N1 = General.convertToInt32(TBMainStart.Text);
                    int Sub1 = General.convertToInt32(TBSubStart.Text);
                    int N2 = General.convertToInt32(TBMainEnd.Text);
                    int Sub2 = General.convertToInt32(TBSubEnd.Text);
                    int Step = General.convertToInt32(TBStep.Text);

                    // A step of 0 creates nothing and shows no message.
                    if (Step != 0)
                    {
                        // When the start lies beyond the end the step is negated so the loop
                        // counts down; e.g. start 1200, end 800, step 50 becomes -50.
                        if (N1 * MainSubFactor + Sub1 > N2 * MainSubFactor + Sub2)
                        {
                            Step = Step * (-1);
                        }

                        // Returns the ticked pattern rows joined by ';', each row being the short
                        // axis codes of its ticked boxes.
                        String Pattern1 = DetectPattern();

                        Console.WriteLine(Pattern1);
                        // Each element is one pattern row; the positions take these rows in turn.
                        String[] Patterns = Regex.Split(Pattern1, ";");
                        String[] Axis = null;
                        String[] Short = null;
                        Hashtable AxisH = new Hashtable();

                        if (v.GetLanguage() == 1)
                        {
                            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                            System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("de-DE");

                            Axis = TypeDef.axisDE;
                            Short = TypeDef.axisShortDE;
                        }
                        else if (v.GetLanguage() == 0)
                        {
                            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");
                            System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("en-US");

                            Axis = TypeDef.axisEN;
                            Short = TypeDef.axisShortEN;
                        }
                        else if (v.GetLanguage() == 2)
                        {
                            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("lt-LT");
                            System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("lt-LT");

                            Axis = TypeDef.axisLT;
                            Short = TypeDef.axisShortLT;
                        }
                        else if (v.GetLanguage() == 3)
                        {
                            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("nl-NL");
                            System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("nl-NL");

                            Axis = TypeDef.axisNL;
                            Short = TypeDef.axisShortNL;
                        }

                        // Maps each short code to its full axis name, which is what T3MeasProc
                        // receives; Hashtable.Add throws if two short codes are equal.
                        AxisH.Add(Short[1], Axis[1]);
                        AxisH.Add(Short[2], Axis[2]);
                        AxisH.Add(Short[3], Axis[3]);

                        int EndPos = N2 * MainSubFactor + Sub2;
                        int StartPos = N1 * MainSubFactor + Sub1;

                        // The first time, a grey 317 x 338 bitmap is created and filled pixel by
                        // pixel to serve as the base image.
                        if (PictureResult.Image == null)
                        {
                            PictureResult.Image = new Bitmap(317, 338);
                            Bitmap NewBB = new Bitmap(PictureResult.Image);
                            for (int i = 0; i < PictureResult.Image.Width; i++)
                            {
                                for (int j = 0; j < PictureResult.Image.Height; j++)
                                {
                                    NewBB.SetPixel(i, j, Color.Gray);
                                }
                            }
                            PictureResult.Image = NewBB;
                        }

                        // Drawing goes to a copy, and the copy is assigned to the picture box at
                        // the end.
                        Bitmap NewBmp = new Bitmap(PictureResult.Image);

                        // Int32.MaxValue as reflector selects PaintLayer's ruler mode, where the
                        // arguments mean end, start and step; it replaces NewBmp with a bitmap
                        // tall enough for every position and labels each one.
                        PaintLayer(ref NewBmp, EndPos, StartPos, Step, Int32.MaxValue);

                        // Under Decimal_USC the sub value is stored ten times larger, e.g. 7 is
                        // stored as 70; MeasProcsToTable multiplies by 0.1 to show it again.
                        short InterUnit = 1;

                        if (Unit == 2)
                        {
                            InterUnit = 10;
                        }

                        // i2 picks the pattern row for each position and wraps, so with rows "L"
                        // and "R" successive positions alternate left and right.
                        int i2 = 0;
                        if (Step > 0)
                        {
                            // i is the position in sub units; with a factor of 1000, i = 1250
                            // gives main 1 and sub 250.
                            for (int i = N1 * MainSubFactor + Sub1; i <= N2 * MainSubFactor + Sub2; i = i + Step)
                            {
                                // Each character of the row is one axis, and each enabled
                                // reflector row adds one entry for it; Substring(p, 1) takes the
                                // codes as single characters. An empty row adds nothing.
                                for (int p = 0; p < Patterns[i2].Length; p++)
                                {
                                    if (CBFirst.Checked && ComboFirstRefl.SelectedItem != null)
                                    {
                                        PreMPs.Add(new T3MeasProc(Unit, (Int16)(i / MainSubFactor), (Int16)((i % MainSubFactor) * InterUnit), Bauwerk, ComboFirstRefl.SelectedItem.ToString(), ComboFirstLayer.SelectedItem.ToString(), AxisH[Patterns[i2].Substring(p, 1)].ToString(), new float[2], false));
                                        // (i - StartPos) / Step is the bar index of this position:
                                        // 0 for the first, 1 for the next.
                                        PaintLayer(ref NewBmp, (i - StartPos) / Step, PreMPs[PreMPs.Count - 1].getAxisByte(), PreMPs[PreMPs.Count - 1].getLayerByte(), PreMPs[PreMPs.Count - 1].getReflID());
                                    }
                                    if (CBSecond.Checked && ComboSecondRefl.SelectedItem != null)
                                    {
                                        PreMPs.Add(new T3MeasProc(Unit, (Int16)(i / MainSubFactor), (Int16)((i % MainSubFactor) * InterUnit), Bauwerk, ComboSecondRefl.SelectedItem.ToString(), ComboSecondLayer.SelectedItem.ToString(), AxisH[Patterns[i2].Substring(p, 1)].ToString(), new float[2], false));
                                        PaintLayer(ref NewBmp, (i - StartPos) / Step, PreMPs[PreMPs.Count - 1].getAxisByte(), PreMPs[PreMPs.Count - 1].getLayerByte(), PreMPs[PreMPs.Count - 1].getReflID());
                                    }
                                    if (CBThird.Checked && ComboThirdRefl.SelectedItem != null)
                                    {
                                        PreMPs.Add(new T3MeasProc(Unit, (Int16)(i / MainSubFactor), (Int16)((i % MainSubFactor) * InterUnit), Bauwerk, ComboThirdRefl.SelectedItem.ToString(), ComboThirdLayer.SelectedItem.ToString(), AxisH[Patterns[i2].Substring(p, 1)].ToString(), new float[2], false));
                                        PaintLayer(ref NewBmp, (i - StartPos) / Step, PreMPs[PreMPs.Count - 1].getAxisByte(), PreMPs[PreMPs.Count - 1].getLayerByte(), PreMPs[PreMPs.Count - 1].getReflID());
                                    }
                                }
                                i2 = (i2 + 1) % Patterns.GetLength(0);
                            }
                        }
                        else
                        {
                            // Same expansion for a negative step; the bar index stays positive
                            // because both differences are negative, e.g. (1100 - 1200) / -50 = 2.
                            for (int i = N1 * MainSubFactor + Sub1; i >= N2 * MainSubFactor + Sub2; i = i + Step)
                            {
                                for (int p = 0; p < Patterns[i2].Length; p++)
                                {
                                    if (CBFirst.Checked && ComboFirstRefl.SelectedItem != null)
                                    {
                                        PreMPs.Add(new T3MeasProc(Unit, (Int16)(i / MainSubFactor), (Int16)((i % MainSubFactor) * InterUnit), Bauwerk, ComboFirstRefl.SelectedItem.ToString(), ComboFirstLayer.SelectedItem.ToString(), AxisH[Patterns[i2].Substring(p, 1)].ToString(), new float[2], false));
                                        PaintLayer(ref NewBmp, (i - StartPos) / Step, PreMPs[PreMPs.Count - 1].getAxisByte(), PreMPs[PreMPs.Count - 1].getLayerByte(), PreMPs[PreMPs.Count - 1].getReflID());
                                    }
                                    if (CBSecond.Checked && ComboSecondRefl.SelectedItem != null)
                                    {
                                        PreMPs.Add(new T3MeasProc(Unit, (Int16)(i / MainSubFactor), (Int16)((i % MainSubFactor) * InterUnit), Bauwerk, ComboSecondRefl.SelectedItem.ToString(), ComboSecondLayer.SelectedItem.ToString(), AxisH[Patterns[i2].Substring(p, 1)].ToString(), new float[2], false));
                                        PaintLayer(ref NewBmp, (i - StartPos) / Step, PreMPs[PreMPs.Count - 1].getAxisByte(), PreMPs[PreMPs.Count - 1].getLayerByte(), PreMPs[PreMPs.Count - 1].getReflID());
                                    }
                                    if (CBThird.Checked && ComboThirdRefl.SelectedItem != null)
                                    {
                                        PreMPs.Add(new T3MeasProc(Unit, (Int16)(i / MainSubFactor), (Int16)((i % MainSubFactor) * InterUnit), Bauwerk, ComboThirdRefl.SelectedItem.ToString(), ComboThirdLayer.SelectedItem.ToString(), AxisH[Patterns[i2].Substring(p, 1)].ToString(), new float[2], false));
                                        PaintLayer(ref NewBmp, (i - StartPos) / Step, PreMPs[PreMPs.Count - 1].getAxisByte(), PreMPs[PreMPs.Count - 1].getLayerByte(), PreMPs[PreMPs.Count - 1].getReflID());
                                    }
                                }
                                i2 = (i2 + 1) % Patterns.GetLength(0);
                            }
                        }
                        // The picture box takes the bitmap's size; PanelResult scrolls
                        // automatically when it gets taller.
                        PictureResult.Size = new Size(NewBmp.Width, NewBmp.Height);
                        PictureResult.Image = NewBmp;

                        PictureResult.Refresh();
                        // Appends only the new PreMPs rows, after the device rows that were kept.
                        MeasProcsToTable(PreMPs, TableMP, true);
                    }
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show(MyResources.GetString("IDS_MSG_SELECT_LAYER"));
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show(MyResources.GetString("IDS_MSG_ERR_EMPTY_BUILDING"));
            }
        }

        /// <summary>
        /// Draws on the plan bitmap in one of two modes: one reflector box at a bar and lane, or,
        /// when Refl is Int32.MaxValue, a new bitmap with one position label per bar.
        /// </summary>
        private void PaintLayer(ref Bitmap InBM, int Dist, int Axis, int Layer, int Refl)
        {
            int Indent = 10;
            int IndentBottom = 60;
            int DistY = 20;
            int Width = 80;
            int Height = 15;
            // In box mode Dist is the bar index, Axis 1 to 3 chooses the lane, Layer chooses the
            // height offset and Refl indexes the reflector names.
            if (Refl != Int32.MaxValue)
            {
                Graphics g = Graphics.FromImage(InBM);
                Color u = Color.LightGray;
                Color r = Color.Black;
                int P_X = Indent;
                // Axis 1 is left, 2 is centred and 3 sits 60 px from the right edge; any other
                // value stays at the left indent.
                if (Axis == 1)
                {
                    P_X = Indent;
                }
                else if (Axis == 2)
                {
                    // Example for a 317 px bitmap: 10 + (317 - 10 - 60) / 2 - 40 = 93.
                    P_X = Indent + (InBM.Width - Indent - IndentBottom) / 2 - Width / 2;
                }
                else if (Axis == 3)
                {
                    P_X = InBM.Width - Width - IndentBottom;
                }
                int P_Yplus = 0;
                // Layers 1, 3 and 5 use the top slot of a bar, 2, 4 and 6 the middle slot and 7
                // the bottom slot; other values fall back to the top.
                if (Layer == 1 || Layer == 3 || Layer == 5)
                {
                    P_Yplus = 0;
                }
                else if (Layer == 2 || Layer == 6 || Layer == 4)
                {
                    P_Yplus = Height;
                }
                else if (Layer == 7)
                {
                    P_Yplus = 2 * Height;
                }
                String[] Reflectors = TypeDef.reflectorT3;
                // Each bar is 3*15 + 20 = 65 px high; bar 2 with the middle slot starts at 20 +
                // 130 + 15 = 165.
                int P_Y = DistY + Dist * (3*Height + DistY) + P_Yplus;

                using (SolidBrush FillBrush = new SolidBrush(u)) g.FillRectangle(FillBrush, P_X, P_Y, Width, Height);
                using (Pen BorderPen = new Pen(r, 1)) g.DrawRectangle(BorderPen, P_X, P_Y, Width, Height);
                Font CharFont = new Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Pixel);
                StringFormat NewFormat = new StringFormat();
                NewFormat.Alignment = StringAlignment.Center;
                NewFormat.LineAlignment = StringAlignment.Center;
                // The reflector name is centred in the box, 2 px below the middle.
                g.DrawString(Reflectors[Refl], CharFont, Brushes.Black, new PointF(P_X + Width / 2, P_Y + Height / 2 +2), NewFormat);

                g.Flush();
                g.Dispose();
                CharFont.Dispose();
                NewFormat.Dispose();
            }
            else
            {
                // Here Dist, Axis and Layer carry end, start and step; 0 to 1000 with step 50
                // gives 1000/50 + 1 = 21 bars and a height of 20 + 21*65 = 1385.
                int Bars = (Dist - Axis) / Layer + 1;
                // The new bitmap replaces the caller's through ref, so earlier boxes are dropped;
                // only the width is kept.
                InBM = new Bitmap(InBM.Width, Math.Abs(DistY + Bars * (3 * Height + DistY)));

                GeneralSettings As = new GeneralSettings();
                int MainSubFactor = As.GetSubToMainFactor();

                String NxtHwM = "";
                float NxtHwMWert = 0;
                String NxtHwS = "";
                float NxtHwSWert = 0;
                String NxtHwUnit = "";
                int NxtHwFact = 0;
                As.GetUnitParams(UnitDim.HwMain, ref NxtHwM, ref NxtHwMWert, ref NxtHwUnit, ref NxtHwFact);
                As.GetUnitParams(UnitDim.HwSub, ref NxtHwS, ref NxtHwSWert, ref NxtHwUnit, ref NxtHwFact);

                Graphics g = Graphics.FromImage(InBM);

                // The new bitmap is cleared to grey before the labels are drawn.
                g.Clear(Color.Gray);
                //Bar
                for (int i = 0; i < Bars; i++)
                {
                    // Label value of bar i; with a factor of 1000, 12050 prints as main "12" and
                    // sub "050".
                    int TPos = Axis + i * Layer;
                    String HW = String.Format("{0:n0}", TPos / MainSubFactor);
                    // Any ',' from the n0 grouping becomes '.' whatever the thread culture.
                    HW = HW.Replace(',', '.');
                    String HW2 = String.Format("{0:000}", TPos % MainSubFactor);
                    Font CharFont = new Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Pixel);
                    StringFormat NewFormat = new StringFormat();
                    NewFormat.Alignment = StringAlignment.Far;
                    if (As.GetUnitIndicator() == UnitSys.MilesTenth)
                    {
                        // The text is built first, so the format leaves it as it is; with a factor
                        // of 10, position 15 gives "1,5", which becomes "1.5".
                        String HW3 = String.Format("{0:n0}", TPos / MainSubFactor + "," + TPos % MainSubFactor);
                        HW3 = HW3.Replace(',', '.');
                        // Miles are shown as one value 18 px down the bar, right-aligned, with the
                        // unit name beside it.
                        g.DrawString(HW3, CharFont, Brushes.Black, new PointF(InBM.Width - 25, DistY + i * (3 * Height + DistY) + 18), NewFormat);
                        g.DrawString(NxtHwM, CharFont, Brushes.Black, new PointF(InBM.Width - 23, DistY + i * (3 * Height + DistY) + 18));
                    }
                    else
                    {
                        // Other systems show the main value and its unit, and the three-digit sub
                        // value 12 px below.
                        g.DrawString(HW, CharFont, Brushes.Black, new PointF(InBM.Width - 25, DistY + i * (3 * Height + DistY)), NewFormat);
                        g.DrawString(NxtHwM, CharFont, Brushes.Black, new PointF(InBM.Width - 23, DistY + i * (3 * Height + DistY)));
                        g.DrawString(HW2, CharFont, Brushes.Black, new PointF(InBM.Width - 25, DistY + i * (3 * Height + DistY) + 12), NewFormat);
                        g.DrawString(NxtHwS, CharFont, Brushes.Black, new PointF(InBM.Width - 23, DistY + i * (3 * Height + DistY) + 12));
                    }
                    CharFont.Dispose();
                    NewFormat.Dispose();
                }
                g.Flush();
                g.Dispose();
            }
        }

        /// <summary>
        /// Forwards every finished cell edit to EndEdit.
        /// </summary>
        private void TableMP_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
			EndEdit(sender, e);
        }

        /// <summary>
        /// Copies an edited cell back into its entry: rows below the device count edit the device
        /// list, later rows edit PreMPs at row minus that count; e.g. with 4 device entries, row 6
        /// is PreMPs[2].
        /// </summary>
        private void EndEdit(object sender, DataGridViewCellEventArgs e)
        {
            GeneralSettings v = new GeneralSettings();
            int MainSubFactor = v.GetSubToMainFactor();
            int i = e.RowIndex;
            List<T3MeasProc> Pointer = null;
            if (e.RowIndex >= GetSelectedDeviceMPCount())
            {
                Pointer = PreMPs;
                i -= GetSelectedDeviceMPCount();
            }
            else
            {
                Pointer = GetSelectedDevice().MPs;
            }
            // An emptied building cell is set to "-" first, so GetBuildings later finds a value in
            // every row.
            if (e.ColumnIndex == (int)TableConst.Building && TableMP[e.ColumnIndex, e.RowIndex].Value == null)
            {
                TableMP[e.ColumnIndex, e.RowIndex].Value = "-";
            }
            // A null cell value makes ToString throw NullReferenceException, and the handler below
            // then stores a default for that column.
            try
            {
                if (e.ColumnIndex == (int)TableConst.Building)
                {
                    Pointer[i].setHighway(TableMP[e.ColumnIndex, e.RowIndex].Value.ToString());
                }
                else if (e.ColumnIndex == (int)TableConst.PosMain)
                {
                    // CheckDist gives 0 for text that cannot be read; the result is cast to Int16.
                    Pointer[i].setPosMain((Int16)CheckDist(TableMP[e.ColumnIndex, e.RowIndex].Value.ToString(), false, MainSubFactor));
                }
                else if (e.ColumnIndex == (int)TableConst.PosSub)
                {
                    // The sub position is reduced modulo the factor, so 1250 with a factor of 1000
                    // becomes 250.
                    Pointer[i].setPosSub((Int16)CheckDist(TableMP[e.ColumnIndex, e.RowIndex].Value.ToString(), true, MainSubFactor));
                }
                else if (e.ColumnIndex == (int)TableConst.Refl)
                {
                    Pointer[i].SetReflector(TableMP[e.ColumnIndex, e.RowIndex].Value.ToString());
                }
                else if (e.ColumnIndex == (int)TableConst.Layer)
                {
                    Pointer[i].setLayer(TableMP[e.ColumnIndex, e.RowIndex].Value.ToString());
                }
                else if (e.ColumnIndex == (int)TableConst.Axis)
                {
                    Pointer[i].setAxis(TableMP[e.ColumnIndex, e.RowIndex].Value.ToString());
                }
            }
            catch (System.NullReferenceException)
            {
                // Defaults: building "-", positions 0, reflector ID 0, layer 0 and axis 1; the
                // grid cell itself keeps its null.
                if (e.ColumnIndex == (int)TableConst.Building)
                {
                    Pointer[i].setHighway("-");
                }
                else if (e.ColumnIndex == (int)TableConst.PosMain)
                {
                    Pointer[i].setPosMain(0);
                }
                else if (e.ColumnIndex == (int)TableConst.PosSub)
                {
                    Pointer[i].setPosSub(0);
                }
                else if (e.ColumnIndex == (int)TableConst.Refl)
                {
                    Pointer[i].setReflID(0);
                }
                else if (e.ColumnIndex == (int)TableConst.Layer)
                {
                    Pointer[i].setLayer(0);
                }
                else if (e.ColumnIndex == (int)TableConst.Axis)
                {
                    Pointer[i].setAxis(1);
                }
            }
            // A building may have changed, so the building list and the row count label are
            // rebuilt.
            GetBuildings();
        }

        /// <summary>
        /// Parses a position; for sub values it keeps the remainder by the factor, and any
        /// exception while parsing gives 0.
        /// </summary>
        private int CheckDist(String Dist, Boolean Sub, int MainSubFactor)
        {
            int Res = 0;
            try
            {
                Res = General.convertToInt32(Dist);
                if (Sub)
                {
                    Res = Res % (MainSubFactor);
                }
            }
            catch (Exception)
            {
                Res = 0;
            }
            return Res;
        }

        /// <summary>
        /// SaveFile needs a selected device, so it is raised only when the combo has entries; the
        /// button colour is refreshed in any case.
        /// </summary>
        private void BtnApply_Click(object sender, EventArgs e)
        {
            if (ComboDevices.Items.Count > 0)
            {
                OnSaveFile();
            }
            NewDataAvailable();
        }

        /// <summary>
        /// Turns the planned points into device points: it marks the rows "USB", merges PreMPs into
        /// the device list without duplicates, optionally sorts, rebuilds the grid and raises
        /// NewData.
        /// </summary>
        public void ReadyToSave()
        {
            // Must run before the device list grows, since it finds the "PC" rows by the current
            // device count.
            ChangeStatusToUSB();
            List<T3MeasProc> v = GetSelectedDevice().MPs;
            // A null device list is replaced with a new one so the merge can add to it.
            if (v == null)
            {
                v = new List<T3MeasProc>();
            }
            for (int i = 0; i < PreMPs.Count; i++)
            {
                if (!v.Contains(PreMPs[i]))
                {
                    v.Add(PreMPs[i]);
                }
            }
            // Sorting is done only when the sort box is ticked, using the chosen direction.
            if (CBDoSort.Checked)
            {
                SortMeasProcs(ref v);
            }
            GetSelectedDevice().MPs = v;
            // All rows are rebuilt from the merged list, so every row now shows "USB".
            TableMP.Rows.Clear();
            MeasProcsToTable(v, TableMP, false);
            // The deletions are now part of the merged list, so the apply button no longer needs
            // marking for them.
            USBDataDeleted = false;
            OnNewData();
        }


		/// <summary>
		/// Sorts the list in place: entries are grouped by trimmed building in order of first
		/// appearance, each group is insertion-sorted by getLocationToCompare, and the groups are
		/// written back in that order.
		/// </summary>
		private void SortMeasProcs(ref List<T3MeasProc> MyList)
		{
			GetBuildings();
			List<List<T3MeasProc>> v = new List<List<T3MeasProc>>();
			for (int i = 0; i < MyList.Count; i++)
			{
				T3MeasProc v2 = MyList[i];
				int num = 0;
				bool flag = false;
				// Finds the group whose first entry has the same trimmed building, or opens a new
				// group at the end.
				while (!flag)
				{
					if (v.Count <= num)
					{
						v.Add(new List<T3MeasProc>());
						v[num].Add(v2);
						flag = true;
					}
					else if (v[num][0].getHighway().Trim() == v2.getHighway().Trim())
					{
						v[num].Add(v2);
						flag = true;
					}
					else
					{
						num++;
					}
				}
			}
			for (int i = 0; i < v.Count; i++)
			{
				List<T3MeasProc> v3 = new List<T3MeasProc>();
				v3.Add(v[i][0]);
				for (int k = 1; k < v[i].Count; k++)
				{
					T3MeasProc v4 = v[i][k];
					int num2 = 0;
					bool flag2 = false;
					// Walks to the first entry that should follow the new one; entries with equal
					// values stay in their original order, because only a strict comparison
					// inserts.
					while (!flag2)
					{
						if (v3.Count <= num2)
						{
							v3.Add(v4);
							flag2 = true;
						}
						else if (RadioAscending.Checked)
						{
							if (v3[num2].getLocationToCompare() > v4.getLocationToCompare())
							{
								v3.Insert(num2, v4);
								flag2 = true;
							}
							else
							{
								num2++;
							}
						}
						else if (v3[num2].getLocationToCompare() < v4.getLocationToCompare())
						{
							v3.Insert(num2, v4);
							flag2 = true;
						}
						else
						{
							num2++;
						}
					}
				}
				v[i] = v3;
			}
			// The same list object is cleared and refilled, so the caller's reference sees the
			// sorted order.
			MyList.Clear();
			for (int i = 0; i < v.Count; i++)
			{
				for (int k = 0; k < v[i].Count; k++)
				{
					MyList.Add(v[i][k]);
				}
			}
		}

        /// <summary>
        /// Appends one row per entry, marked "PC" when Pre is true and "USB" otherwise, stopping
        /// once the grid holds 304 rows; entries beyond that get no row.
        /// </summary>
        private void MeasProcsToTable(List<T3MeasProc> InMPs, DataGridView Table, Boolean Pre)
        {
			GeneralSettings v = new GeneralSettings();
            double num = 1.0;
			if (v.GetUnitIndicator() == UnitSys.Decimal_USC)
			{
				// Decimal_USC stores sub values ten times larger, so they are shown multiplied by
				// 0.1.
				num = 0.1;
			}
            try
            {
                for (int i = 0; i < InMPs.Count; i++)
				{
					if (Table.Rows.Count < 304)
					{
						T3MeasProc running = InMPs[i];
						Int16[] pos = running.getPos();
						if (Pre)
						{
							Table.Rows.Add(new object[]
							{
								"PC",
								running.getHighway(),
								pos[0],
								pos[1] * num,
								running.getReflector(),
								running.getLayer(),
								running.getAxis()
							});
						}
						else
						{
							Table.Rows.Add(new object[]
							{
								"USB",
								running.getHighway(),
								pos[0],
								pos[1] * num,
								running.getReflector(),
								running.getLayer(),
								running.getAxis()
							});
						}
                    }
                }
                if (Pre && Table.Rows.Count > 0 && InMPs.Count > 0)
                {
                    // Scrolls to the first new row, clamped between 0 and 303; e.g. 10 rows after
                    // adding 4 scrolls to row 6.
                    Table.FirstDisplayedScrollingRowIndex = Math.Max(Math.Min(Table.Rows.Count - InMPs.Count, 303), 0);
                    NewDataAvailable();
                }
                GetBuildings();
            }
            catch (System.InvalidOperationException)
            {
                // The Table tells me, that the main thread is not the one who changes Data...
            }
        }

        /// <summary>
        /// Colours the apply button salmon and returns true when device rows were deleted or any
        /// row is still "PC"; otherwise it restores the default colour and returns false.
        /// </summary>
        private Boolean NewDataAvailable()
        {
            if (USBDataDeleted)
            {
                BtnApply.BackColor = Color.Salmon;
                return true;
            }
            for (int i = 0; i < TableMP.Rows.Count; i++)
            {
                if (TableMP.Rows[i].Cells[(int)TableConst.Status].Value.ToString() == "PC")
                {
                    BtnApply.BackColor = Color.Salmon;
                    return true;
                }
            }
            BtnApply.BackColor = System.Drawing.SystemColors.Control;
            return false;
        }

        /// <summary>
        /// Lists each distinct building of the grid in row order and updates the row count label;
        /// it relies on every building cell holding a value.
        /// </summary>
        private void GetBuildings()
        {
            List<String> Sites = new List<String>();
            for (int i = 0; i < TableMP.Rows.Count; i++)
            {
                if (!Sites.Contains(TableMP.Rows[i].Cells[(int)TableConst.Building].Value.ToString()))
                {
                    Sites.Add(TableMP.Rows[i].Cells[(int)TableConst.Building].Value.ToString());
                }
            }
            LabelPreMP.Text = MyResources.GetString("IDS_TRM_PREPARED_MEASUREMENTS_PC") + " (" + TableMP.Rows.Count + " / 304)";
            ListBoxBuildings.Items.Clear();
            for (int i = 0; i < Sites.Count; i++)
			{
				ListBoxBuildings.Items.Add(Sites[i]);
			}
        }

        /// <summary>
        /// Rows from the device count onward are the "PC" rows; each is marked "USB", and its
        /// PreMPs entry at the same offset gets disableAutomatic.
        /// </summary>
        private void ChangeStatusToUSB()
        {
            for (int i = GetSelectedDeviceMPCount(); i < TableMP.Rows.Count; i++)
            {
                TableMP.Rows[i].Cells[0].Value = "USB";
                PreMPs[i-GetSelectedDeviceMPCount()].disableAutomatic();
            }
        }

        /// <summary>
        /// Registers or refreshes a device: it stores the device and its list, keeps the combo
        /// entry at the same index as the device list, selects the device, loads its rows and
        /// narrows the reflector lists to what it supports.
        /// </summary>
        public void AddDevice(Device InDevice, List<T3MeasProc> MPs)
		{
			// When called from another thread the call is marshalled to the UI thread and runs
			// this method again there.
			if (ComboDevices.InvokeRequired)
			{
				AddDeviceCallback d = new AddDeviceCallback(AddDevice);
				this.Invoke(d, new object[]
				{
					InDevice,
					MPs
				});
			}
			else
			{
				// A result other than -1 is treated as the index of an existing entry to replace;
				// -1 means the device was appended.
				int num = KnownDevices.AddKnownDevice(InDevice);
				KnownDevices.MyList[KnownDevices.ExistDevice(InDevice.DeviceNo)].MPs = MPs;
				if (num != -1)
				{
					// The old text is removed and the new one inserted at the same index, so combo
					// order stays equal to the device list order.
					ComboDevices.Items.RemoveAt(num);
				}
				if (num != -1)
				{
					ComboDevices.Items.Insert(num, InDevice.GetRepresentativeName().Trim());
				}
				else
				{
					ComboDevices.Items.Add(InDevice.GetRepresentativeName().Trim());
				}
				if (ComboDevices.Items.Count > 0)
				{
					// PreDevice is set to the new device before ChangeDevice, so ChangeDevice
					// writes back this device's list, turning a null list into an empty one.
					PreDevice = InDevice;
					if (num != -1)
					{
						ComboDevices.SelectedIndex = num;
					}
					else
					{
						ComboDevices.SelectedItem = InDevice.GetRepresentativeName().Trim();
					}
					ChangeDevice();
					if (InDevice.Activ)
					{
						PicActiv.Image = Properties.Resources.GREEN;
					}
					else
					{
						PicActiv.Image = Properties.Resources.RED;
					}
				}
				// Refls is read by index alongside TypeDef.reflectorT3.
				SetEnabledReflectors(InDevice.Refls);
			}
		}

		/// <summary>
		/// The parameter hides the field of the same name; AddDevice still works on the field. Each
		/// device is added with a null list.
		/// </summary>
		public void AddKnownDevices(List<Device> KnownDevices)
		{
			for (int i = 0; i < KnownDevices.Count; i++)
			{
				this.AddDevice(KnownDevices[i], null);
			}
		}

        public void AddKnownDevice(Device KnownDevice)
        {
            this.AddDevice(KnownDevice, null);
        }

		/// <summary>
		/// Only marks the device inactive; its combo entry and its list stay.
		/// </summary>
		public void RemoveDevice(string DeviceNo, string FriendlyName)
		{
			this.KnownDevices.SetKnownDeviceActiveStatus(DeviceNo, false);
		}

		/// <summary>
		/// Depends on the combo index matching the KnownDevices order that AddDevice keeps.
		/// </summary>
		public Device GetSelectedDevice()
		{
			return this.KnownDevices.GetDevice(this.ComboDevices.SelectedIndex);
		}

        private void ComboDevices_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Mono raises the change also while AddDevice replaces the selected entry (index -1).
            if (ComboDevices.SelectedIndex < 0) return;
            OnComboBoxDeviceSelectedIndexChanged(sender, e);
            ChangeDevice();
        }

        /// <summary>
        /// Raises DeviceChanged only when a handler is attached.
        /// </summary>
        protected virtual void OnComboBoxDeviceSelectedIndexChanged(object sender, EventArgs e)
        {
            if (DeviceChanged != null)
            {
                DeviceChanged(sender, e);
            }
        }

        /// <summary>
        /// Raises NewData with the selected device number, only when a handler is attached.
        /// </summary>
        protected virtual void OnNewData()
        {
            if (NewData != null)
            {
                NewData(GetSelectedDevice().DeviceNo);
            }
        }

        /// <summary>
        /// Raises SaveFile with the selected device number, only when a handler is attached.
        /// </summary>
        protected virtual void OnSaveFile()
        {
            if (SaveFile != null)
            {
                SaveFile(GetSelectedDevice().DeviceNo);
            }
        }

		/// <summary>
		/// Keeps only the reflectors flagged true; SelectedRefls is read at each index of
		/// TypeDef.reflectorT3 and so needs at least that many entries.
		/// </summary>
		public void SetEnabledReflectors(bool[] SelectedRefls)
		{
			this.ComboFirstRefl.Items.Clear();
			this.ComboSecondRefl.Items.Clear();
			this.ComboThirdRefl.Items.Clear();
			this.PreReflector.Items.Clear();
			string[] reflectorT = TypeDef.reflectorT3;
			for (int i = 0; i < reflectorT.GetLength(0); i++)
			{
				if (SelectedRefls[i])
				{
					this.ComboFirstRefl.Items.Add(reflectorT[i]);
					this.ComboSecondRefl.Items.Add(reflectorT[i]);
					this.ComboThirdRefl.Items.Add(reflectorT[i]);
					this.PreReflector.Items.Add(reflectorT[i]);
				}
			}
			if (this.ComboFirstRefl.Items.Count > 0)
			{
				this.ComboFirstRefl.SelectedIndex = 0;
			}
			// Defaults pick different reflectors where possible: with two enabled, the three rows
			// get indices 0, 1 and 1; with one, all get 0.
			if (this.ComboSecondRefl.Items.Count > 1)
			{
				this.ComboSecondRefl.SelectedIndex = 1;
			}
			else if (this.ComboSecondRefl.Items.Count > 0)
			{
				this.ComboSecondRefl.SelectedIndex = 0;
			}
			if (this.ComboThirdRefl.Items.Count > 2)
			{
				this.ComboThirdRefl.SelectedIndex = 2;
			}
			else if (this.ComboThirdRefl.Items.Count > 1)
			{
				this.ComboThirdRefl.SelectedIndex = 1;
			}
			else if (this.ComboThirdRefl.Items.Count > 0)
			{
				this.ComboThirdRefl.SelectedIndex = 0;
			}
		}

		/// <summary>
		/// Removes the matching entry before the grid removes the row, so rows and lists stay
		/// aligned; with 4 device entries, deleting row 5 removes PreMPs[1].
		/// </summary>
		private void TableMP_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
		{
			if (e.Row.Index >= this.GetSelectedDeviceMPCount())
			{
				this.PreMPs.RemoveAt(e.Row.Index - this.GetSelectedDeviceMPCount());
			}
			else
			{
				List<T3MeasProc> mPs = this.GetSelectedDevice().MPs;
				// A removed device entry means the device's data must be written again, so the
				// apply button stays marked.
				this.USBDataDeleted = true;
				mPs.RemoveAt(e.Row.Index);
				this.GetSelectedDevice().MPs = mPs;
			}
			this.NewDataAvailable();
		}

		private void TableUSBMP_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
		{
			List<T3MeasProc> mPs = this.GetSelectedDevice().MPs;
			mPs.RemoveAt(e.Row.Index);
			this.GetSelectedDevice().MPs = mPs;
			this.OnNewData();
		}

        /// <summary>
        /// Validates a main/sub pair and carries an overflowing sub value into main, only when sub
        /// reaches the factor; a FormatException shows a message and resets the boxes to 0.
        /// </summary>
        private void CheckNumberOfSubDist(TextBox Main, TextBox Sub, int MainSub)
        {
            try
            {
                int MainInt = General.convertToInt32(Main.Text);
                if (Sub != null)
                {
                    int SubInt = General.convertToInt32(Sub.Text);
                    if (SubInt >= MainSub)
                    {
                        MainInt = MainInt + SubInt / MainSub;
                        SubInt = SubInt % MainSub;
                        Main.Text = "" + MainInt;
                        Sub.Text = "" + SubInt;
                    }
                }
            }
            catch(FormatException)
            {
                System.Windows.Forms.MessageBox.Show(MyResources.GetString("IDS_MSG_ERR_INPUT"));
                Main.Text = "0";
                if (Sub != null) Sub.Text = "0";
            }
        }
   
        /// <summary>
        /// Builds the axis pattern text: each row's ticked and visible boxes add their short codes
        /// Short[1] to Short[3] for left, centre and right; empty rows are skipped and the rest are
        /// joined by ';'.
        /// </summary>
        private String DetectPattern()
        {
            GeneralSettings v = new GeneralSettings();
            T3MeasProc.currLanguage = v.GetLanguage();

            String[] Short = null;

            if (v.GetLanguage() == 1)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("de-DE");

                Short = TypeDef.axisShortDE;
            }
            else if (v.GetLanguage() == 0)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("en-US");

                Short = TypeDef.axisShortEN;
            }
            else if (v.GetLanguage() == 2)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("lt-LT");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("lt-LT");

                Short = TypeDef.axisShortLT;
            }
             else if (v.GetLanguage() == 3)
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("nl-Nl");
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("nl-NL");

                Short = TypeDef.axisShortNL;
            }

            String Output = "";
            for (int i = 0; i < Pattern.GetLength(0); i++)
            {
                String Tmp = "";
                for (int j = 0; j < Pattern.GetLength(1); j++)
                {
                    if (Pattern[i, j].Checked && Pattern[i, j].Visible)
                    {
                        Tmp = Tmp + Short[(j + 1)];
                    }

                }
                // With nothing ticked the result is ""; splitting it gives one empty row, so
                // BtnCreateMP_Click creates no points.
                if (!Tmp.Equals(""))
                {
                    if (Output.Equals(""))
                    {
                        Output = Output + Tmp;
                    }
                    else
                    {
                        Output = Output + ";" + Tmp;
                    }
                }

            }
            return Output;
        }

        /// <summary>
        /// Saves the previous device's list back into KnownDevices, clears the grid and shows the
        /// new device's rows followed by the "PC" rows; an inactive device shows a red marker and
        /// an empty grid while PreMPs is kept.
        /// </summary>
        private void ChangeDevice()
        {
            GeneralSettings v = new GeneralSettings();
            T3MeasProc.currLanguage = v.GetLanguage();

            KnownDevices.GetDevice(PreDevice.DeviceNo).MPs = GetUSBMeasProcs(PreDevice.DeviceNo);
            ClearMeasProcs();
            PreDevice = GetSelectedDevice();
            if (GetSelectedDevice().Activ)
            {
                PicActiv.Image = Properties.Resources.GREEN;
                if (ComboDevices.SelectedItem != null)
                {
                    MeasProcsToTable(GetSelectedDevice().MPs, TableMP, false);
                }
                MeasProcsToTable(PreMPs, TableMP, true);
            }
            else
            {
                PicActiv.Image = Properties.Resources.RED;
            }
        }

        /// <summary>
        /// A right click opens a menu with one entry at the click point, converted from grid
        /// coordinates to screen coordinates.
        /// </summary>
        private void TableMP_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                MyContextMenu.Items.Clear();
                MyContextMenu.Items.Add(MyResources.GetString("IDS_TRM_NEW_MEASURING_POINT"));
                MyContextMenu.Show(PointToScreen(new Point(TableMP.Location.X + e.Location.X, TableMP.Location.Y + e.Location.Y)));
            }
        }

        /// <summary>
        /// The clicked item is identified by its text, which must equal the same resource string
        /// used when the menu was built.
        /// </summary>
        private void MyContextMenu_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if(e.ClickedItem.Text == MyResources.GetString("IDS_TRM_NEW_MEASURING_POINT")){
                AddEmptyMeasProc();
            }
        }

        /// <summary>
        /// Appends one empty point to both the grid and PreMPs, so the row and entry indices stay
        /// aligned; it uses reflector index 1 and the first layer and axis entries of the current
        /// language. Other language indices add nothing.
        /// </summary>
        public void AddEmptyMeasProc()
        {
            GeneralSettings v = new GeneralSettings();
            int MainSubFactor = v.GetSubToMainFactor();
            byte Unit = 0;
            if (v.GetUnitIndicator() == UnitSys.Decimal_USC)
            {
                Unit = 2;
            }
            if (v.GetUnitIndicator() == UnitSys.MilesTenth)
            {
                Unit = 3;
            }
            if (v.GetLanguage() == 1)
            {
                TableMP.Rows.Add(new object[] { "PC", "-", "0", "0", TypeDef.reflectorT3[1], TypeDef.layerDE[0], TypeDef.axisDE[0] });
                PreMPs.Add(new T3MeasProc(Unit, 0, 0, "-", TypeDef.reflectorT3[1], TypeDef.layerDE[0], TypeDef.axisDE[0], new float[2], false));
            }
            else if (v.GetLanguage() == 0)
            {
                TableMP.Rows.Add(new object[] { "PC", "-", "0", "0", TypeDef.reflectorT3[1], TypeDef.layerEN[0], TypeDef.axisEN[0] });
                PreMPs.Add(new T3MeasProc(Unit, 0, 0, "-", TypeDef.reflectorT3[1], TypeDef.layerEN[0], TypeDef.axisEN[0], new float[2], false));
            }
            else if (v.GetLanguage() == 2)
            {
                TableMP.Rows.Add(new object[] { "PC", "-", "0", "0", TypeDef.reflectorT3[1], TypeDef.layerLT[0], TypeDef.axisLT[0] });
                PreMPs.Add(new T3MeasProc(Unit, 0, 0, "-", TypeDef.reflectorT3[1], TypeDef.layerLT[0], TypeDef.axisLT[0], new float[2], false));
            }
            else if (v.GetLanguage() == 3)
            {
                TableMP.Rows.Add(new object[] { "PC", "-", "0", "0", TypeDef.reflectorT3[1], TypeDef.layerNL[0], TypeDef.axisNL[0] });
                PreMPs.Add(new T3MeasProc(Unit, 0, 0, "-", TypeDef.reflectorT3[1], TypeDef.layerNL[0], TypeDef.axisNL[0], new float[2], false));
            }
        }

        /// <summary>
        /// Number of rows that belong to the selected device: 0 when nothing is selected or its
        /// list is null; it marks where the "PC" rows begin.
        /// </summary>
        private int GetSelectedDeviceMPCount()
        {
            if (ComboDevices.SelectedItem != null)
            {
                List<T3MeasProc> v = GetSelectedDevice().MPs;
                if (v != null)
                {
                    return v.Count;
                }
                return 0;
            }
            return 0;
        }

        /// <summary>
        /// Any removal can change the buildings and the "PC" state, so both are refreshed.
        /// </summary>
        private void TableMP_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            GetBuildings();
            NewDataAvailable();
        }

        /// <summary>
        /// Selects every row of the chosen building; -1 means the list selection was cleared, and
        /// then nothing changes.
        /// </summary>
        private void ListBoxBuildings_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (ListBoxBuildings.SelectedIndex != -1)
            {
                TableMP.ClearSelection();
                String Gather = ListBoxBuildings.SelectedItem.ToString();
                for (int i = 0; i < TableMP.Rows.Count; i++)
                {
                    if (TableMP.Rows[i].Cells[(int)TableConst.Building].Value.ToString() == Gather)
                    {
                        TableMP.Rows[i].Selected = true;
                    }
                }
            }
        }

        /// <summary>
        /// The direction buttons are usable only while sorting is on; the sort itself runs inside
        /// ReadyToSave.
        /// </summary>
        private void CBDoSort_CheckedChanged(object sender, EventArgs e)
        {
            RadioAscending.Enabled = CBDoSort.Checked;
            RadioDescending.Enabled = CBDoSort.Checked;
            if (CBDoSort.Checked)
            {
                SortMeasProcs();
            }
        }

        private void SortMeasProcs()
        {
        }

        /// <summary>
        /// Shows one more pattern row, up to 10; hidden rows keep their ticks but DetectPattern
        /// ignores them.
        /// </summary>
        private void Plus_Click(object sender, EventArgs e)
        {
            if (CurrRows < 10) CurrRows++;

            for (int i = 0; i < 10; i++)
            {
                if (i < CurrRows)
                {
                    Pattern[i, 0].Visible = true;
                    Pattern[i, 1].Visible = true;
                    Pattern[i, 2].Visible = true;
                }
                else
                {
                    Pattern[i, 0].Visible = false;
                    Pattern[i, 1].Visible = false;
                    Pattern[i, 2].Visible = false;
                }
            }
            OrganizeVirtualRoad();
        }

        /// <summary>
        /// Hides the last visible pattern row, keeping at least one, then lays out the scheme
        /// again.
        /// </summary>
        private void Minus_Click(object sender, EventArgs e)
        {
            if (CurrRows > 1) CurrRows--;

            for (int i = 0; i < 10; i++)
            {
                if (i < CurrRows)
                {
                    Pattern[i, 0].Visible = true;
                    Pattern[i, 1].Visible = true;
                    Pattern[i, 2].Visible = true;
                }
                else
                {
                    Pattern[i, 0].Visible = false;
                    Pattern[i, 1].Visible = false;
                    Pattern[i, 2].Visible = false;
                }
            }
            OrganizeVirtualRoad();
        }

        private void RadioAscending_CheckedChanged(object sender, EventArgs e)
        {
            SortMeasProcs();
        }
    }
}
