/*
 * Handles calibration work and related events of the main window. It reads .T3 files dropped on
 * the window, loads a reference table from an Excel sheet, lists the tab-separated .txt recordings
 * of a folder and plots a chosen one across six diagram windows, and applies a depth offset to
 * selected table rows. A chosen recording is read into a 200×24 grid, optionally corrected against
 * the mean of its last 20 rows, scaled by gain factors, shifted along the row axis, split into six
 * four-column blocks and drawn on one shared min/max scale. Choosing a file, toggling the
 * white-line box or changing the X offset reruns that pipeline, while the sensor checkboxes only
 * redraw. The Z and Y combos pick a reference row whose four values become maximum lines.
 */
using System;
using System.Windows.Forms;
using MIT_SCAN_TX_Lib;
using System.IO;
using MIT_FUNCTIONS;
using System.Text.RegularExpressions;
using Projektsoftware.Properties;
using System.Data;
using GMap.NET;
using GMap.NET.MapProviders;
using GMap.NET.WindowsForms;
using GMap.NET.WindowsForms.Markers;
using GMap.NET.WindowsForms.ToolTips;

namespace Projektsoftware
{
    public partial class Main : Form
    {

        /* Ereignishandler zum Einlesen der T3 Datei, wenn sie auf das Fenster gezogen wird */
        private void Main_DragDrop(object sender, DragEventArgs e)
        {
            // Several files can be dropped at once, and each path is handled in turn. A single
            // GeneralSettings instance serves all authorization lookups.
            string[] s = (string[])e.Data.GetData(DataFormats.FileDrop);
            GeneralSettings MyXmlSet = new GeneralSettings();
            foreach (string filepath in s)
            {
                // Wenn die T3 Datei verschoben wird
                if (Path.GetExtension(filepath) == ".T3")
                {
                    // The reader is opened only to fetch the device number and friendly name, and
                    // it is closed again before the path is handed to ReadProc.
                    T3FileAccess f = new T3FileAccess();
                    f.OpenFileReader(filepath);
                    string deviceNo = "";
                    f.ReadDeviceNumber(ref deviceNo);
                    string friendlyName = "";
                    f.ReadFriendlyName(ref friendlyName);
                    f.CloseFileReader();
                    bool authorized = false;
                    // This one device number is accepted without consulting the list of authorized
                    // devices.
                    if (deviceNo.Trim() == "18FE676") {   // ganz altes verknotetes T2-Device
                        authorized = true;
                    }
                    else {
                        authorized = DeviceAuthorized(deviceNo, MyXmlSet.GetAuthorizedDevices());
                    }
                    // DatReading stays true only while ReadProc runs, and the waiting cursor is
                    // shown for the same span.
                    if (authorized) {
                        this.SetWaitingCursor();
                        DatReading = true;
                        this.ReadProc(filepath, friendlyName); // T3 Datei auslesen
                        DatReading = false;
                        this.SetDefaultCursor();
                    }
                    else {
                        // For an unlisted device, the number, path and friendly name go to
                        // DeviceValidated instead of the file being read here.
                        this.DeviceValidated(deviceNo, filepath, friendlyName);
                    }
                }
            }
        }

        /* Einlesen der als Vorlage dienenden Datei */
        private void BtnLoadEichTab_Click(object sender, EventArgs e)
        {
            if (OpenFile.ShowDialog() == DialogResult.OK)
            {
                this.SetWaitingCursor();
                string filepath = OpenFile.FileName;
                // The sheet is read from cell A3 into a buffer of at most 1500 rows by 6 columns.
                // EndNo starts at 1499 and is passed by reference, and afterwards it sizes
                // this.Vals, so it is taken as the row count after the call.
                ExcelImport MyImport = new ExcelImport(filepath);
                string[,] Vals = new String[1500, 6];
                int EndNo = 1499;
                MyImport.readExcelSheet("A3", 0, 0, Vals, 0, ref EndNo, 0, 6);
                MyImport.close();
                // Vals without "this." is the local string buffer, while this.Vals is the form's
                // integer table. The combos collect the distinct texts of column 0 (Z) and column
                // 1 (Y) in order of first appearance. For example, rows ("5","3") and ("5","4")
                // give ComboZ {5} and ComboY {3,4}.
                this.ComboZ.Items.Clear();
                this.ComboY.Items.Clear();
                this.Vals = new int[EndNo, 6];
                for (int row = 0; row < this.Vals.GetLength(0); ++row)
                {
                    for (int col = 0; col < this.Vals.GetLength(1); ++col)
                    {
                        this.Vals[row, col] = General.convertToInt32(Vals[row, col]);
                        if((col == 0) && (!this.ComboZ.Items.Contains(Vals[row, col])))
                        {
                            this.ComboZ.Items.Add(Vals[row, col]);
                        }
                        if ((col == 1) && (!this.ComboY.Items.Contains(Vals[row, col])))
                        {
                            this.ComboY.Items.Add(Vals[row, col]);
                        }
                    }
                }
                this.SetDefaultCursor();
            }
        }

        /* Auffinden der Dateien zum Überprüfen bzw. Einmessen in einem Ordner */
        private void BtnLoadEichFiles_Click(object sender, EventArgs e)
        {
            // Only *.txt files are listed. The list is sorted before the names are added, so combo
            // index i always names ListOfFiles[i], which DoEichDateien relies on.
            if (MyFolderBrowser.ShowDialog() == DialogResult.OK)
            {
                // Auswahlbox löschen
                this.CBEichfiles.Items.Clear();
                // Liste der Dateinamen aktualisieren
                this.ListOfFiles.Clear();
                // Alle Dateinamen, die auf .txt enden in einem Array
                string[] fileList = Directory.GetFiles(this.MyFolderBrowser.SelectedPath,"*.txt");
                for (int i = 0; i < fileList.GetLength(0); ++i )
                {
                    // Alle .txt Dateien in die Liste hängen
                    this.ListOfFiles.Add(fileList[i]);
                }
                // Liste sortieren
                ListOfFiles.Sort();
                // In der Auswahlbox anzeigen
                for (int i = 0; i < this.ListOfFiles.Count; ++i)
                {
                    // ohne .txt Endung
                    this.CBEichfiles.Items.Add(Path.GetFileNameWithoutExtension(this.ListOfFiles[i]));
                }
            }
        }

        /* Einzelne Eichdateien einlesen */
        private void DoEichDateien()
        {
            // The index check covers an empty selection (-1) and an index beyond the current file
            // list.
            OrganizeRawData();
            if (CBEichfiles.SelectedIndex < 0 || CBEichfiles.SelectedIndex >= this.ListOfFiles.Count)
            {
                return;
            }
            string file = this.ListOfFiles[CBEichfiles.SelectedIndex];
            int start = 0, end = 0;
            int Offset = General.convertToInt32(UpDownXOffset.Value);
            // RowCount counts every line, including single-field ones. A line with 25
            // tab-separated fields fills columns 0–23, and a line with 24 fields fills columns
            // 0–22 and leaves column 23 at 0, because the last field is always skipped. A
            // single-field line at index 200 sets start, and one at index 201 sets end. The
            // finally block closes the reader even when Convert.ToInt32 throws on a non-numeric
            // field.
            System.IO.StreamReader sr = new StreamReader(new FileStream(file, FileMode.Open, FileAccess.Read));
            int[,] data = new int[200,24];
            int RowCount = -1;
            String[] sSeps;
            int i;
            try
            {
            while (!sr.EndOfStream)
            {
                RowCount++;
                sSeps = Regex.Split(sr.ReadLine(), "\t");
                // Wenn mindestens einer der Sensorwerte nicht gelesen werden konnte,
                // Leerzeichen \t   in der Datei
                if ((sSeps.GetLength(0) == 25) || (sSeps.GetLength(0) == 24))
                {
                    for (i = 0; i < sSeps.GetLength(0) - 1; ++i)
                    {
                        data[RowCount, i] = Convert.ToInt32(sSeps[i]);
                    }
                }
                else if (sSeps.GetLength(0) == 1)
                {
                    if (RowCount == 200)
                    {
                        start = Convert.ToInt32(sSeps[0]);
                    }
                    if (RowCount == 201)
                    {
                        end = Convert.ToInt32(sSeps[0]);
                    }
                }
            }
            }
            finally
            {
                sr.Close();
            }
            // The copy lets the scaling and shifting below work in place while the raw data stays
            // unchanged for CalculateZeroData.
            int[,] work = (int[,])(data.Clone());

            // These are the default gain factors. With the T2 box checked they become 11 and 121,
            // and every value is also doubled below.
            double AmpFactor = 7.8;
            double AmpFactor_T14 = 60.8;
            if (CBIsT2.Checked)
            {
                AmpFactor = 11;
                AmpFactor_T14 = 121;
            }


            // Scaling runs only when both the zero and the amplifier boxes are checked. With
            // start=50 and end=120, rows 51–120 are multiplied by AmpFactor, rows 121–199 by
            // AmpFactor_T14, and rows 0–50 stay as they are. With start=0, no row gets AmpFactor,
            // and rows after a nonzero end still get AmpFactor_T14. Convert.ToInt32 rounds to the
            // nearest integer, with halves going to the even value.
            if (CBCalcZero.Checked)
            {
                work = CalculateZeroData(data);
                if (CBCalcAmplifer.Checked)
                {
                    for (int i1 = 0; i1 < work.GetLength(0); ++i1)
                    {
                        for (int i2 = 0; i2 < work.GetLength(1); ++i2)
                        {
                            if (i1 > start)
                            {
                                if (i1 <= end || end == 0)
                                {
                                    if (start != 0)
                                    {
                                        work[i1, i2] = Convert.ToInt32(work[i1, i2] * AmpFactor);
                                    }
                                }
                            }
                            if (i1 > end && end != 0)
                            {
                                work[i1, i2] = Convert.ToInt32(work[i1, i2] * AmpFactor_T14);
                            }
                            if (CBIsT2.Checked)
                            {
                                work[i1, i2] *= 2;
                            }
                        }
                    }
                }
            }
            // A negative offset moves the data up, so the loop runs top-down and still reads rows
            // below that are not yet overwritten. With Offset=-2, row 0 takes row 2, and rows
            // 198–199 repeat row 199. A positive offset moves the data down, so the loop runs
            // bottom-up. With Offset=3, row 199 takes row 196, and rows 0–2 all take row 0.
            if (Offset != 0)
            {
                if (Offset < 0)
                {
                    for (int i1 = 0; i1 < work.GetLength(0); ++i1)
                    {
                        for (int i2 = 0; i2 < work.GetLength(1); ++i2)
                        {
                            if (i1 + Math.Abs(Offset) < work.GetLength(0))
                            {
                                work[i1, i2] = work[i1 + Math.Abs(Offset), i2];
                            }
                            else
                            {
                                work[i1, i2] = work[work.GetLength(0) - 1, i2];
                            }
                        }
                    }
                }
                else
                {
                    for (int i1 = work.GetLength(0) - 1; i1 >= 0; --i1)
                    {
                        for (int i2 = 0; i2 < work.GetLength(1); ++i2)
                        {
                            if (i1 - Offset >= 0)
                            {
                                work[i1, i2] = work[i1 - Offset, i2];
                            }
                            else
                            {
                                work[i1, i2] = work[0, i2];
                            }
                        }
                    }
                }
            }
            // Columns 4k to 4k+3 form the block for diagram k+1. The min and max start from
            // diagramWindow1's current GlobalMin and GlobalMax and are only ever widened over all
            // 24 columns, so all six diagrams share one scale.
            int[,] global = (int[,])(work.Clone());

            int[,] S1comp = new int[200, 4];
            int[,] S2comp = new int[200, 4];
            int[,] S3comp = new int[200, 4];
            int[,] S4comp = new int[200, 4];
            int[,] S5comp = new int[200, 4];
            int[,] S6comp = new int[200, 4];

            int min = diagramWindow1.GlobalMin;
            int max = diagramWindow1.GlobalMax;

            for (int i1 = 0; i1 < global.GetLength(0); ++i1)
            {
                S1comp[i1, 0] = global[i1,0];
                S1comp[i1, 1] = global[i1,1];
                S1comp[i1, 2] = global[i1,2];
                S1comp[i1, 3] = global[i1,3];
                S2comp[i1, 0] = global[i1,4];
                S2comp[i1, 1] = global[i1,5];
                S2comp[i1, 2] = global[i1,6];
                S2comp[i1, 3] = global[i1,7];
                S3comp[i1, 0] = global[i1,8];
                S3comp[i1, 1] = global[i1,9];
                S3comp[i1, 2] = global[i1,10];
                S3comp[i1, 3] = global[i1,11];
                S4comp[i1, 0] = global[i1,12];
                S4comp[i1, 1] = global[i1,13];
                S4comp[i1, 2] = global[i1,14];
                S4comp[i1, 3] = global[i1,15];
                S5comp[i1, 0] = global[i1,16];
                S5comp[i1, 1] = global[i1,17];
                S5comp[i1, 2] = global[i1,18];
                S5comp[i1, 3] = global[i1,19];
                S6comp[i1, 0] = global[i1,20];
                S6comp[i1, 1] = global[i1,21];
                S6comp[i1, 2] = global[i1,22];
                S6comp[i1, 3] = global[i1,23];

                for (int i2 = 0; i2 < global.GetLength(1); ++i2)
                {
                    if (global[i1, i2] > max)
                    {
                        max = global[i1, i2];
                    }
                    if (global[i1, i2] < min)
                    {
                        min = global[i1, i2];
                    }
                }
            }

            // Each diagram gets its data, scale, sensor visibility and white-line flag before
            // DrawPicture, so the drawing uses the values just set.
            bool[] showsens = new bool[4] { CBS1.Checked, CBS2.Checked, CBS3.Checked, CBS4.Checked };

            diagramWindow1.AddCompareData(S1comp);
            diagramWindow1.EnableGlobalValue(max, min);
            diagramWindow1.ShowSensors = showsens;
            diagramWindow1.WhiteLine = CBWhiteLine.Checked;
            diagramWindow1.DrawPicture();
            diagramWindow2.AddCompareData(S2comp);
            diagramWindow2.EnableGlobalValue(max, min);
            diagramWindow2.ShowSensors = showsens;
            diagramWindow2.WhiteLine = CBWhiteLine.Checked;
            diagramWindow2.DrawPicture();
            diagramWindow3.AddCompareData(S3comp);
            diagramWindow3.EnableGlobalValue(max, min);
            diagramWindow3.ShowSensors = showsens;
            diagramWindow3.WhiteLine = CBWhiteLine.Checked;
            diagramWindow3.DrawPicture();
            diagramWindow4.AddCompareData(S4comp);
            diagramWindow4.EnableGlobalValue(max, min);
            diagramWindow4.ShowSensors = showsens;
            diagramWindow4.WhiteLine = CBWhiteLine.Checked;
            diagramWindow4.DrawPicture();
            diagramWindow5.AddCompareData(S5comp);
            diagramWindow5.EnableGlobalValue(max, min);
            diagramWindow5.ShowSensors = showsens;
            diagramWindow5.WhiteLine = CBWhiteLine.Checked;
            diagramWindow5.DrawPicture();
            diagramWindow6.AddCompareData(S6comp);
            diagramWindow6.EnableGlobalValue(max, min);
            diagramWindow6.ShowSensors = showsens;
            diagramWindow6.WhiteLine = CBWhiteLine.Checked;
            diagramWindow6.DrawPicture();
        }

        private void CBEichfiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            DoEichDateien();
        }

        /// <summary>
        /// The baseline of each column is the integer mean of the last MeasCount rows, which are
        /// rows 180–199 of a 200-row grid, and it is subtracted from every row. For example, a
        /// column sum of 2010 gives 2010/20 = 100. Rows left at zero because the file was shorter
        /// also count toward the mean.
        /// </summary>
        private int[,] CalculateZeroData(int[,] Data)
        {
            int MeasCount = 20;
            int[] SumData = new int[Data.GetLength(1)];
            int[,] ReturnData = new int[Data.GetLength(0), Data.GetLength(1)];
            for (int i = Data.GetLength(0) - MeasCount; i < Data.GetLength(0); ++i)
            {
                for (int j = 0; j < Data.GetLength(1); ++j)
                {
                    SumData[j] += Data[i, j];
                }
            }
            for (int i = 0; i < SumData.GetLength(0); ++i)
            {
                SumData[i] /= MeasCount;
            }
            for (int i = 0; i < Data.GetLength(0); ++i)
            {
                for (int j = 0; j < Data.GetLength(1); ++j)
                {
                    ReturnData[i, j] = Data[i, j] - SumData[j];
                }
            }
            return ReturnData;
        }

        /// <summary>
        /// This method changes only visibility. It redraws the main diagram and its maximum lines,
        /// then redraws the six windows with the data they already hold, without reading the file
        /// again.
        /// </summary>
        private void InternShowSensorCheckedChanged()
        {
            bool[] showsens = new bool[4] { CBS1.Checked, CBS2.Checked, CBS3.Checked, CBS4.Checked };
            this.Diagram.ShowSensors = showsens;
            this.Diagram.DrawPicture();
            
            DoEichComboIndexChanged();

            diagramWindow1.ShowSensors = showsens;
            diagramWindow1.DrawPicture();
            diagramWindow2.ShowSensors = showsens;
            diagramWindow2.DrawPicture();
            diagramWindow3.ShowSensors = showsens;
            diagramWindow3.DrawPicture();
            diagramWindow4.ShowSensors = showsens;
            diagramWindow4.DrawPicture();
            diagramWindow5.ShowSensors = showsens;
            diagramWindow5.DrawPicture();
            diagramWindow6.ShowSensors = showsens;
            diagramWindow6.DrawPicture();
        }

        /// <summary>
        /// All four sensor checkboxes go through InternShowSensorCheckedChanged, so they behave the
        /// same.
        /// </summary>
        private void CBS1_CheckedChanged(object sender, EventArgs e)
        {
            InternShowSensorCheckedChanged();
        }

        private void CBS2_CheckedChanged(object sender, EventArgs e)
        {
            InternShowSensorCheckedChanged();
        }

        private void CBS3_CheckedChanged(object sender, EventArgs e)
        {
            InternShowSensorCheckedChanged();
        }

        private void CBS4_CheckedChanged(object sender, EventArgs e)
        {
            InternShowSensorCheckedChanged();
        }





        /// <summary>
        /// Nothing is drawn until both combos have a selection. The whole table is scanned, so the
        /// last row matching both Z and Y wins, and with no match four zeros are drawn.
        /// </summary>
        private void DoEichComboIndexChanged()
        {
            if (this.ComboZ.SelectedIndex != -1 && this.ComboY.SelectedIndex != -1)
            {
                int z = General.convertToInt32(ComboZ.SelectedItem.ToString());
                int y = General.convertToInt32(ComboY.SelectedItem.ToString());
                int[] maxvals = new int[4];
                for (int i = 0; i < this.Vals.GetLength(0); ++i)
                {
                    if ((this.Vals[i, 0] == z) && (this.Vals[i, 1] == y))
                    {
                        maxvals[0] = this.Vals[i, 2];
                        maxvals[1] = this.Vals[i, 3];
                        maxvals[2] = this.Vals[i, 4];
                        maxvals[3] = this.Vals[i, 5];
                    }
                }
                this.Diagram.DrawMaxLines(maxvals);
            }
        }

        private void ComboZ_SelectedIndexChanged(object sender, EventArgs e)
        {
            DoEichComboIndexChanged();
        }

        private void ComboY_SelectedIndexChanged(object sender, EventArgs e)
        {
            DoEichComboIndexChanged();
        }

        private void CBWhiteLine_CheckedChanged(object sender, EventArgs e)
        {
            DoEichDateien();
        }

        private void UpDownXOffset_ValueChanged(object sender, EventArgs e)
        {
            DoEichDateien();
        }

        #region Akkumanagement

        private void ShowAkkuInfos()
        {
        }

        #endregion

        private void ComboLoadAkkuPos_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.ShowAkkuInfos();
        }

        private void MenuRemoveUSB_Click(object sender, EventArgs e)
        {
            // The text of the selected device entry is turned into a device number, whose USB
            // stick is removed. The data set IDs are reset before OrganizeRawData runs.
            USBStick UsbStick = MyDataHandler.GetUSBStick(MyDataHandler.GetDeviceNo(ComboDevice.SelectedItem.ToString(), true));
            MyDataHandler.RemoveUSBStick(UsbStick);
            MyDataHandler.ReSetDataSetIDs();
            OrganizeRawData();
        }

        /// <summary>
        /// The apply button is enabled only for a nonzero value while the box is checked.
        /// Unchecking the box calls changeOffsets at once, and because Checked is then false, every
        /// row's offset is reset to 0.
        /// </summary>
        private void checkBoxOffset_CheckedChanged(object sender, EventArgs e)
        {
            upDownOffset.Enabled = checkBoxOffset.Checked;
            if (upDownOffset.Value != 0 && checkBoxOffset.Checked)
            {
                btnApplyOffset.Enabled = true;
            }
            if (!checkBoxOffset.Checked)
            {
                changeOffsets();
            }
        }

        /// <summary>
        /// Any value change or keypress in the offset field enables the apply button again.
        /// </summary>
        private void upDownOffset_ValueChanged(object sender, EventArgs e)
        {
            btnApplyOffset.Enabled = true;
        }

        private void upDownOffset_KeyPress(object sender, KeyPressEventArgs e)
        {
            btnApplyOffset.Enabled = true;
        }

        private void btnApplyOffset_Click(object sender, EventArgs e)
        {
            // The button is disabled until the value changes again, and then the offset is
            // applied.
            btnApplyOffset.Enabled = false;
            changeOffsets();
        }

        /// <summary>
        /// Each row's ID comes from cell 0. A selected row gets the value from the offset field,
        /// but only while the unbound-layers setting and the offset box are both on. Every other
        /// row is reset to 0. The preview is refreshed when a selected row was set, or when a row
        /// lost a nonzero offset.
        /// </summary>
        private void changeOffsets()
        {
            bool updatePreview = false;
            GeneralSettings MyXmlSet = new GeneralSettings();
            for (int z = 0; z < Table.Rows.Count; z++)
            {
                int row = z;
                int id = General.convertToInt32(Table.Rows[row].Cells[0].Value.ToString());
                T3DataSet tmpDataSet = MyDataHandler.GetDataSetsByID(id);
                if (Table.Rows[row].Selected && MyXmlSet.getUnboundLayers() && checkBoxOffset.Checked)
                {
                    if (Table.Rows[row].Cells[0].Value != null && tmpDataSet != null)
                    {
                        ushort newOffset = General.convertToUInt16(upDownOffset.Value);
                        MyDataHandler.setOffset(id, newOffset);
                        updatePreview = true;
                    }
                }
                else
                {
                    if (tmpDataSet.getOffset() != 0) {
                        updatePreview = true;
                    }
                    MyDataHandler.setOffset(id, 0);
                }
                // The "f1" format does not change a string argument, so the depth text is shown as
                // returned, with commas turned into dots.
                Table.Rows[row].Cells[4].Value = String.Format("{0:f1}", tmpDataSet.getDepthAsString()).Replace(',', '.');
            }
            if (updatePreview)
            {
                UpdatePreview(false);
            }
        }

        // Filtert Mausklicks (links und rechts) aus, solange er aktiv ist
        public class MouseMessageFilter : IMessageFilter
        {
            /// <summary>
            /// Per their names, these are the down, up and double-click messages of the left and
            /// right mouse buttons.
            /// </summary>
            private const int LMOUSEDN = 0x0201;
            private const int LMOUSEUP = 0x0202;
            private const int LMOUSEDC = 0x0203;
            private const int RMOUSEDN = 0x0204;
            private const int RMOUSEUP = 0x0205;
            private const int RMOUSEDC = 0x0206;

            public MouseMessageFilter()
            {
            }

            /// <summary>
            /// Returning true stops the message before it is dispatched, so these clicks never
            /// reach a control while the filter is installed.
            /// </summary>
            public bool PreFilterMessage(ref Message m)
            {
                if (m.Msg == LMOUSEDN || m.Msg == LMOUSEUP || m.Msg == LMOUSEDC)
                {
                    return true;
                }
                if (m.Msg == RMOUSEDN || m.Msg == RMOUSEUP || m.Msg == RMOUSEDC)
                {
                    return true;
                }
                return false;
            }

            /// <summary>
            /// Installing the filter disables the mouse, and removing it enables the mouse again.
            /// The filter acts on the message loop of the calling thread.
            /// </summary>
            public void EnableMouse()
            {
                Application.RemoveMessageFilter(this);
            }

            public void DisableMouse()
            {
                Application.AddMessageFilter(this);
            }
        }

        /// <summary>
        /// The parameter lists of DeviceValidatedCallback and ReadProcCallback match the calls
        /// DeviceValidated(deviceNo, filepath, friendlyName) and ReadProc(filepath, friendlyName)
        /// above.
        /// </summary>
        private delegate void DeviceValidatedCallback(string DeviceNumber, string InPath, string InFriendlyName);
        private delegate void FillFormSheetCallback(bool ask4LayerType);
        private delegate void FillTableCallback(bool Select);
        private delegate void NewDataCallback();
        private delegate void ReadProcCallback(string Filepath, string InFriendlyName);
        private delegate void SetStatusCallback(string Status);

        /// <summary>
        /// COUNT equals the number of tab entries declared before it.
        /// </summary>
        private enum TabControlIdx
        {
            MainTab = 0,
            PrepareMeasurements = 1,
            GoogleMaps = 2,
            Intern = 3,
            COUNT = 4
        }

    }
}
