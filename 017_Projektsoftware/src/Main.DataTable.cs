/*
 * Fills the main form's dataset grid for the chosen device, builds filter choices from the rows it
 * adds, and selects the rows that match the filter controls. A device change sets ChangingDevice
 * and StopPreview, resets the filters, calls FillTable, resets the data set number range and then
 * calls OrganizeSelection once. Filter handlers call OrganizeSelection directly unless
 * LanguageUpdating or ChangingDevice is set. OrganizeSelection selects matching rows, scrolls to
 * the first one and refreshes the preview. The file also lays out the form, marks implausible
 * depths, turns error bytes into text and lets a right click edit a data set's location.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Resources;
using System.Drawing;
using System.Collections.Generic;
using MIT_SCAN_TX_Lib;
using MIT_FUNCTIONS;

namespace Projektsoftware
{
    /// <summary>
    /// MAIN FORM FOR THE PROGRAM
    /// CONTAINS CTLTABLE FOR DISPLAYING DATASETS
    /// TABS FOR HEADER INFORMATION
    /// DEVICE AND FILTER SETTINGS
    /// </summary>
    public partial class Main : Form
    {
        /// <summary>
        /// Lays out the tab pages, split container, group boxes and the two form sheets. Sizes are
        /// derived from the screen working area. The form sheet row count is recomputed here and
        /// both sheets are repainted, so this must run again whenever the available height changes.
        /// </summary>
        private void ResizeForm()
        {
            // Setting both MaximumSize and MinimumSize to the working area fixes the form at
            // screen-filling size.
            this.MaximumSize = new Size(SystemInformation.WorkingArea.Width, SystemInformation.WorkingArea.Height);
            this.MinimumSize = new Size(SystemInformation.WorkingArea.Width, SystemInformation.WorkingArea.Height);

            // The tab control and the prepare tab take the form size less 10 px of width and 82 px
            // of height.
            Tabs.Size = new Size(this.Width - 10, this.Height - 82);
            TabPrepare.Size = new Size(this.Width - 10, this.Height - 82);

            SplitContainer.Location = new System.Drawing.Point(0, 0);
            // The split container fills the tab page, less 10 px of width and 28 px of height.
            SplitContainer.Size = new Size(Tabs.Width - 10, Tabs.Height - 28);

            GBDevice.Location = new System.Drawing.Point(Table.Location.X, 10);
            // The filter group sits 5 px to the right of the device group, with the same top edge.
            GBDataSetFilter.Location = new System.Drawing.Point(GBDevice.Location.X + GBDevice.Width + 5, GBDevice.Location.Y);
            GBDataSets.Location = new System.Drawing.Point(GBDataSets.Location.X, GBDevice.Location.Y + GBDevice.Height + 10);
            // Width is the table width plus a 10 px margin on each side. Height is what remains of
            // panel 1 below the device group, less 70 px. Example: panel height 900, device group
            // at Y 10 with height 150, gives 900 - 10 - 150 - 70 = 670.
            GBDataSets.Size = new Size(10 + GetTableWidth() + 10, SplitContainer.Panel1.Height - GBDevice.Location.Y - GBDevice.Height - 10 - 10 - 50);
            // The table fills the group below its own top offset and keeps a 10 px bottom margin.
            Table.Size = new Size(GetTableWidth(), GBDataSets.Height - Table.Location.Y - 10);

            GBLegend.Location = new Point(GBDataSets.Location.X, GBDataSets.Location.Y + GBDataSets.Height + 5);
            // The export button is right-aligned with the datasets group and sits 10 px above the
            // bottom of panel 1.
            BtnExportSelDS.Location = new Point(GBDataSets.Location.X + GBDataSets.Width - BtnExportSelDS.Width, SplitContainer.Panel1.Height - BtnExportSelDS.Height - 10);

            // The splitter is placed 12 px right of the datasets group, so panel 1 is just wide
            // enough for it.
            SplitContainer.SplitterDistance = GBDataSets.Location.X + GBDataSets.Width + 12;
            // Panel 2's minimum size is its current width less 20, so the splitter can move only
            // slightly toward panel 2.
            SplitContainer.Panel2MinSize = SplitContainer.Panel2.Width - 20;

            FormSheet.Location = new Point(10, 10);
            FormSheetBuffer.Location = new Point(10, 10);
            // Integer division gives the number of whole measurement rows that fit. Example: panel
            // 2 height 1000 and row height 20 give (1000 - 20 - 418) / 20 = 28 rows, and the sheet
            // height becomes 28 * 20 + 418 = 978.
            int MaxRows = (SplitContainer.Panel2.Height - 20 - 418) / FormSheetStyle.TableMeasValueRowHeight;
            FormSheet.OnePageRowsDTS = MaxRows;
            FormSheet.Height = MaxRows * FormSheetStyle.TableMeasValueRowHeight + 418;
            FormSheetBuffer.Height = MaxRows * FormSheetStyle.TableMeasValueRowHeight + 418;
            // Both sheets are repainted with the same row count, so the buffer sheet keeps the
            // visible sheet's geometry.
            FormSheet.RePaintTable(FormSheet.OnePageRowsDTS);
            FormSheetBuffer.RePaintTable(FormSheet.OnePageRowsDTS);

            MPCreator.Size = new Size(TabPrepare.Size.Width - 15, TabPrepare.Size.Height - 33);

            ResizeInternTab();
        }

        private void ResizeInternTab()
        {
        }

        /// <summary>
        /// May be called from any thread. Off the UI thread it re-invokes itself through Invoke,
        /// which blocks until the UI thread has set the label.
        /// </summary>
        private void SetStatus(string Status)
        {
            // SET STATUS AT MAIN FORM FOOTER
            if (ProgrammStatus.InvokeRequired)
            {
                SetStatusCallback s = new SetStatusCallback(SetStatus);
                this.Invoke(s, new object[] { Status });
                return;
            }

            ProgrammStatusLabel.Text = Status;
            // Refresh paints the status strip immediately, so the text shows even while the UI
            // thread stays busy with the work that follows.
            ProgrammStatus.Refresh();
        }

        /// <summary>
        /// Clearing the filter unchecks every filter box. The selection then falls back to all rows
        /// through OrganizeSelection.
        /// </summary>
        private void BtnClearFilter_Click(object sender, EventArgs e)
        {
            DisableAllFilterOptions();
        }

        private void CBFilterDataSetNumber_CheckedChanged(object sender, EventArgs e)
        {
            UpdateFilterByDataSetNumber(false);
        }

        /// <summary>
        /// Scans the ID column for the smallest and largest data set ID and applies them as the
        /// bounds of both spinners. Example: IDs 5, 12 and 9 give the range 5..12. With no rows the
        /// range becomes 1..1.
        /// </summary>
        private void UpdateFilterByDataSetNumber(bool DeleteSelection)
        {
            SpinnerFilterBegin.Enabled = CBFilterDataSetNumber.Checked;
            SpinnerFilterEnd.Enabled = CBFilterDataSetNumber.Checked;

            // These seeds are replaced by the first row's ID, because any real ID is below the
            // minimum seed and above the maximum seed.
            int MinVal = 99999999;
            int MaxVal = 1;

            for (int i = 0; i < Table.Rows.Count; i++)
            {
                int ID = General.convertToInt32(Table.Rows[i].Cells[0].Value.ToString());
                if (ID < MinVal) MinVal = ID;
                if (ID > MaxVal) MaxVal = ID;
            }

            // With no rows MinVal would stay at its seed. Forcing it to 1 gives a valid 1..1 range
            // together with MaxVal 1.
            if (Table.Rows.Count == 0) MinVal = 1;

            // A full reset happens when asked for, or when the end spinner still shows the 1..1
            // state of an empty table. In that case the spinner values span the whole range.
            if (DeleteSelection || (SpinnerFilterEnd.Value == 1 && SpinnerFilterEnd.Maximum == 1))
            {
                SpinnerFilterBegin.Minimum = MinVal;
                SpinnerFilterBegin.Maximum = MaxVal;
                SpinnerFilterEnd.Minimum = MinVal;
                SpinnerFilterEnd.Maximum = MaxVal;

                SpinnerFilterBegin.Value = MinVal;
                SpinnerFilterEnd.Value = MaxVal;
            }
            else
            {
                // Otherwise only the bounds change. The spinner keeps its values, clamped by
                // NumericUpDown into the new range, so a user's choice survives a refresh.
                SpinnerFilterBegin.Minimum = MinVal;
                SpinnerFilterBegin.Maximum = MaxVal;
                SpinnerFilterEnd.Minimum = MinVal;
                SpinnerFilterEnd.Maximum = MaxVal;

                // Skipped during a language update or device change, where the caller runs
                // OrganizeSelection itself.
                if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
            }
        }

        /// <summary>
        /// The spinner value handlers check only LanguageUpdating, not ChangingDevice. Values set
        /// during a device change therefore also trigger OrganizeSelection.
        /// </summary>
        private void SpinnerFilterBegin_ValueChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating)
            {
                OrganizeSelection();
                // Raising the end spinner's minimum to the begin value keeps begin at or below
                // end.
                SpinnerFilterEnd.Minimum = SpinnerFilterBegin.Value;
            }
        }

        private void SpinnerFilterEnd_ValueChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating)
            {
                OrganizeSelection();
                // Lowering the begin spinner's maximum to the end value keeps the two spinners
                // from crossing.
                SpinnerFilterBegin.Maximum = SpinnerFilterEnd.Value;
            }
        }

        /// <summary>
        /// Each filter checkbox enables its own input controls and then reapplies the selection.
        /// The combo handlers below only reapply it.
        /// </summary>
        private void CBFilterDate_CheckedChanged(object sender, EventArgs e)
        {
            ComboFilterDateBegin.Enabled = CBFilterDate.Checked;
            ComboFilterDateEnd.Enabled = CBFilterDate.Checked;

            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void ComboFilterDateBegin_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void ComboFilterDateEnd_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void CBFilterStation_CheckedChanged(object sender, EventArgs e)
        {
            ComboFilterStation.Enabled = CBFilterStation.Checked;

            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void ComboFilterStation_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void CBFilterLayer_CheckedChanged(object sender, EventArgs e)
        {
            ComboFilterLayer.Enabled = CBFilterLayer.Checked;

            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void ComboFilterLayer_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void CBFilterPosition_CheckedChanged(object sender, EventArgs e)
        {
            ComboFilterPosition.Enabled = CBFilterPosition.Checked;

            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        private void ComboFilterPosition_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating && !ChangingDevice) OrganizeSelection();
        }

        /// <summary>
        /// SET ALL BUTTONS/FORMS ETC. TO DEFAULT
        /// </summary>
        private void DisableAllFilterOptions()
        {
            // Unchecking a box raises its CheckedChanged handler only if it was checked. Those
            // handlers call OrganizeSelection unless LanguageUpdating or ChangingDevice is set.
            CBFilterDataSetNumber.Checked = false;
            CBFilterDate.Checked = false;
            CBFilterStation.Checked = false;
            CBFilterLayer.Checked = false;
            CBFilterPosition.Checked = false;

            SpinnerFilterBegin.Enabled = false;
            SpinnerFilterEnd.Enabled = false;
            ComboFilterDateBegin.Enabled = false;
            ComboFilterDateEnd.Enabled = false;
            ComboFilterStation.Enabled = false;
            ComboFilterLayer.Enabled = false;
            ComboFilterPosition.Enabled = false;

            // One final reselection with all filters off. During a device change it is left to the
            // caller.
            if (!ChangingDevice) OrganizeSelection();
        }

        private void UpdateGbDataFilterText()
        {
            // The group title shows the selected and total row counts, for example "(3/40)" after
            // the localized caption.
            GBDataSetFilter.Text = MyResources.GetString("IDS_TRM_DATA_SELECTION") + " (" + Table.SelectedRows.Count + "/" + Table.Rows.Count + ")";
        }

        /// <summary>
        /// FILLS TABLE WITH DATASETS FROM DATAHANDLER
        /// </summary>
        private void FillTable(bool Select)
        {
            // Rows must be added on the UI thread. Calls from other threads are marshalled with
            // Invoke and return once the table is filled.
            if (Table.InvokeRequired)
            {
                FillTableCallback s = new FillTableCallback(FillTable);
                this.Invoke(s, new object[] { Select });
                return;
            }

            // With no device selected nothing is loaded, and the table and filter lists keep their
            // current content.
            if (ComboDevice.SelectedIndex != -1)
            {
                SetStatus("Fill Table");

                // The settings are read fresh on each fill. The language is passed to the
                // processing class before any data set text is formatted.
                GeneralSettings MyConfigFile = new GeneralSettings();
                T3MeasProc.currLanguage = MyConfigFile.GetLanguage();

                // SHOW UPDATE BUTTON IN MENU FOR CALCULATING FORMSHEET DEPTHS

                if (MyConfigFile.GetShowLiveUpdate())
                {
                    // The manual update menu entry is shown only when the live update setting is
                    // off.
                    MenuUpdateFormsheet.Visible = false;
                }
                else
                {
                    MenuUpdateFormsheet.Visible = true;
                }

                List<T3DataSet> DataSets = null;
                // The combo text is resolved to a device number, and all data sets of that device
                // are fetched.
                DataSets = MyDataHandler.GetDataSets(MyDataHandler.GetDeviceNo(ComboDevice.SelectedItem.ToString(), true));

                // Create LIST OF POSSIBLE FILTER OPTIONS
                List<string> StationsList = new List<string>();
                List<string> DatesList = new List<string>();

                // Existing rows are cleared, so each fill rebuilds the grid from the fetched list.
                Table.Rows.Clear();

                // Column 8 is 120 px wide when there are more than 31 data sets and 137 px
                // otherwise.
                if (DataSets.Count > 31)
                {
                    Table.Columns[8].Width = 120;
                }
                else
                {
                    Table.Columns[8].Width = 137;
                }

                // Only data sets whose measurement time reports a nonzero year get a row.
                // AddRowsCount therefore tracks the grid row index, not the list index i. It
                // starts at -1, so the first added row gets index 0.
                int AddRowsCount = -1;
                for (int i = 0; i < DataSets.Count; i++)
                {
                    T3DataSet ThisDS = DataSets[i];
                    if (ThisDS.getMeasTime().Year != 0)
                    {
                        // Add to Table
                        AddRowsCount++;
                        // Column order: 0 ID, 1 date, 2 time, 3 location, 4 depth, 5 reflector, 6
                        // layer, 7 axis, 8 GPS, 9 short error text. Later code reads cells by
                        // these indexes. Any comma in the depth text is replaced with a dot.
                        Table.Rows.Add(ThisDS.getID(),
                                        ThisDS.getDate(),
                                        ThisDS.getClockTime(),
                                        ThisDS.getLocation(),
                                        string.Format("{0:f1}", ThisDS.getDepthAsString()).Replace(',', '.'),
                                        ThisDS.getReflector(),
                                        ThisDS.getLayer(),
                                        ThisDS.getAxis(),
                                        ThisDS.getGPSAsString(),
                                        ErrorToShortString(ThisDS.getErrorCode())
                             );
                        // Every second added row (indexes 1, 3, 5 …) gets a light background for
                        // striping.
                        if (AddRowsCount % 2 == 1)
                        {
                            Table.Rows[AddRowsCount].DefaultCellStyle.BackColor = Color.GhostWhite;
                        }

                        // A depth outside the reflector's range is marked in the depth cell, but
                        // only when the plausibility setting is enabled.
                        if (!CheckPlausibility(ThisDS)) // new warnings
                        {
                            if (MyConfigFile.GetShowPlausibility())
                            {
                                Table.Rows[AddRowsCount].Cells[4].Style.BackColor = Color.Salmon;
                                // SelectionBackColor is set as well, so the mark stays visible on
                                // selected rows.
                                Table.Rows[AddRowsCount].Cells[4].Style.SelectionBackColor = Color.Salmon;
                            }
                        }

                        // An axis byte of 0 marks the axis cell, and a layer byte of 0 below marks
                        // the layer cell, both in light yellow.
                        if (ThisDS.getAxisByte() == 0)
                        {
                            Table.Rows[AddRowsCount].Cells[7].Style.BackColor = Color.LightYellow;
                            Table.Rows[AddRowsCount].Cells[7].Style.SelectionBackColor = Color.LightYellow;
                        }

                        if (ThisDS.getLayerByte() == 0)
                        {
                            Table.Rows[AddRowsCount].Cells[6].Style.BackColor = Color.LightYellow;
                            Table.Rows[AddRowsCount].Cells[6].Style.SelectionBackColor = Color.LightYellow;
                        }

                        // automatic measurement
                        if (ThisDS.isAutomatic())
                        {
                            // Automatic measurements get " (A)" appended to the reflector cell
                            // text.
                            Table.Rows[AddRowsCount].Cells[5].Value = Table.Rows[AddRowsCount].Cells[5].Value.ToString() + " (A)";
                        }

                        // Add to filter options
                        if (StationsList.IndexOf(ThisDS.getHighway()) == -1)
                        {
                            // Stations and dates are collected without duplicates, in order of
                            // first appearance, using a linear IndexOf search.
                            StationsList.Add(ThisDS.getHighway());
                        }
                        if (DatesList.IndexOf(ThisDS.getDate()) == -1)
                        {
                            DatesList.Add(ThisDS.getDate());
                        }
                    }
                }

                // Organize filter options
                ComboFilterStation.Items.Clear();
                for (int i = 0; i < StationsList.Count; i++)
                {
                    ComboFilterStation.Items.Add(StationsList[i]);
                }
                // The first station becomes the default choice, so the station filter never reads
                // index -1 when stations exist.
                if (ComboFilterStation.Items.Count > 0) ComboFilterStation.SelectedIndex = 0;
                
                // Both date combos are rebuilt from the distinct dates, in DatesList order, so
                // list index i matches combo index i.
                ComboFilterDateBegin.Items.Clear();
                ComboFilterDateEnd.Items.Clear();

                // DateMax is lowered to the earliest date and DateMin raised to the latest.
                // ItemMaxDate therefore indexes the earliest date and ItemMinDate the latest.
                // Example: 03.05.2021, 01.02.2021 and 10.06.2021 give begin index 1 (01.02.2021)
                // and end index 2 (10.06.2021).
                DateTime DateMax = TypeDef.maximalDate;
                DateTime DateMin = TypeDef.minimalDate;
                int ItemMaxDate = -1;
                int ItemMinDate = -1;
                for (int i = 0; i < DatesList.Count; i++)
                {
                    // The date text is split on dots and read as day.month.year. Text with fewer
                    // than three parts makes the indexing below throw.
                    string[] DateParts = DatesList[i].Split('.');

                    // DateTime throws ArgumentOutOfRangeException if the parsed day, month or year
                    // is outside its valid range.
                    DateTime ConvertedDate = new DateTime(General.convertToInt32(DateParts[2]), General.convertToInt32(DateParts[1]), General.convertToInt32(DateParts[0]));

                    if (ConvertedDate < DateMax)
                    {
                        DateMax = ConvertedDate;
                        ItemMaxDate = i;
                    }
                    if (ConvertedDate > DateMin)
                    {
                        DateMin = ConvertedDate;
                        ItemMinDate = i;
                    }

                    ComboFilterDateBegin.Items.Add(ConvertedDate.ToString("dd.MM.yyyy"));
                    ComboFilterDateEnd.Items.Add(ConvertedDate.ToString("dd.MM.yyyy"));
                }
                // The defaults span the full date range, from the earliest date at the begin to
                // the latest at the end.
                if (DatesList.Count > 0)
                {
                    ComboFilterDateBegin.SelectedIndex = ItemMaxDate;
                    ComboFilterDateEnd.SelectedIndex = ItemMinDate;
                }
            }
        }

        /// <summary>
        /// Checks the depth in millimetres against an inclusive range chosen by reflector ID.
        /// Example: a Base reading of 30 mm is below 40 and fails, while a Reflector reading of
        /// exactly 120 mm passes.
        /// </summary>
        private bool CheckPlausibility(T3DataSet DS)
        {
            double measval = DS.getDepthInMM();

            // For a reflector ID matched by none of the branches, both limits stay 0. Only a depth
            // of exactly 0 then passes.
            double lower_limit = 0;
            double upper_limit = 0;

            if (DS.getReflID() == (int)UnitReflId.Reflector)
            {
                lower_limit = 15;
                upper_limit = 120;
            }
            else if (DS.getReflID() == (int)UnitReflId.ReferenceProbe)
            {
                lower_limit = 15;
                upper_limit = 180;
            }
            else if (DS.getReflID() == (int)UnitReflId.Base)
            {
                lower_limit = 40;
                upper_limit = 350;
            }
            else if (DS.getReflID() == (int)UnitReflId.Double2)
            {
                lower_limit = 15;
                upper_limit = 400;
            }
            else if (DS.getReflID() == (int)UnitReflId.ADD3
                  || DS.getReflID() == (int)UnitReflId.ADD4)
            {
                lower_limit = 15;
                upper_limit = 500;
            }
            else if (DS.getReflID() == (int)UnitReflId.ADD5)
            {
                lower_limit = 15;
                upper_limit = 500;
            }
            else if (DS.getReflID() == (int)UnitReflId.ADD6)
            {
                lower_limit = 15;
                upper_limit = 300;
            }
            else if (DS.getReflID() == (int)UnitReflId.ADD7)
            {
                lower_limit = 15;
                upper_limit = 400;
            }
            else if (DS.getReflID() == (int)UnitReflId.Reflector_Sonda)
            {
                lower_limit = 15;
                upper_limit = 120;
            }
            else if (DS.getReflID() == (int)UnitReflId.ReferenceProbe_Sonda)
            {
                lower_limit = 15;
                upper_limit = 180;
            }
            else if (DS.getReflID() == (int)UnitReflId.Base_Sonda)
            {
                lower_limit = 40;
                upper_limit = 350;
            }
            else if (DS.getReflID() == (int)UnitReflId.ADD5_Sonda)
            {
                lower_limit = 15;
                upper_limit = 500;
            }
            else if (DS.getReflID() == (int)UnitReflId.Testing200_Sonda)
            {
                lower_limit = 15;
                upper_limit = 180;
            }
            else if (DS.getReflID() == (int)UnitReflId.Testing500_Sonda)
            {
                lower_limit = 40;
                upper_limit = 350;
            }

            // Both limits are inclusive.
            if (measval >= lower_limit && measval <= upper_limit)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Builds a compact error text for the grid's error column. Each set bit adds its short
        /// text, joined with " , " in the fixed order of the tests below. Example: two flags set
        /// give "X , Y".
        /// </summary>
        private string ErrorToShortString(byte InError)
        {
            string Output = "";

            // A zero error byte has no flags and returns an empty string without resource lookups.
            if (InError == 0)
            {
                return Output;
            }

            if ((InError & (byte)UnitError.ExterneInterferenz) == (byte)UnitError.ExterneInterferenz)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_EXTERNAL_INTERFERENCE_SHORT"), false);
            }
            if ((InError & (byte)UnitError.KeinReflektor) == (byte)UnitError.KeinReflektor)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_NO_REFLECTOR_SHORT"), false);
            }
            if ((InError & (byte)UnitError.MaxFalschePos) == (byte)UnitError.MaxFalschePos)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_MAX_WRONG_POS_SHORT"), false);
            }
            if ((InError & (byte)UnitError.Geschwindigkeit1) == (byte)UnitError.Geschwindigkeit1)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_SPEED1_SHORT"), false);
            }
            if ((InError & (byte)UnitError.Geschwindigkeit2) == (byte)UnitError.Geschwindigkeit2)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_SPEED2_SHORT"), false);
            }
            if ((InError & (byte)UnitError.ReferenzTemp) == (byte)UnitError.ReferenzTemp)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_REFERENCE_TOO_HIGH_SHORT"), false);
            }
            if ((InError & (byte)UnitError.FalscherLaufReflektor) == (byte)UnitError.FalscherLaufReflektor)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_REFLECTOR_RUN_WRONG_SHORT"), false);
            }
            if ((InError & (byte)UnitError.MaterialQualitaet) == (byte)UnitError.MaterialQualitaet)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_MATERIAL_QUALITY_SHORT"), false);
            }
            return Output;
        }

        /// <summary>
        /// Same bit tests as ErrorToShortString, but each entry reads "short - long" and the
        /// entries are joined by CRLF, one per line.
        /// </summary>
        private string ErrorToString(byte InError)
        {
            string Output = "";

            if (InError == 0)
            {
                return Output;
            }

            if ((InError & (byte)UnitError.ExterneInterferenz) == (byte)UnitError.ExterneInterferenz)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_EXTERNAL_INTERFERENCE_SHORT") + " - " + MyResources.GetString("IDS_TRM_EXTERNAL_INTERFERENCE"), true);
            }
            if ((InError & (byte)UnitError.KeinReflektor) == (byte)UnitError.KeinReflektor)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_NO_REFLECTOR_SHORT") + " - " + MyResources.GetString("IDS_TRM_NO_REFLECTOR"), true);
            }
            if ((InError & (byte)UnitError.MaxFalschePos) == (byte)UnitError.MaxFalschePos)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_MAX_WRONG_POS_SHORT") + " - " + MyResources.GetString("IDS_TRM_MAX_WRONG_POS"), true);
            }
            if ((InError & (byte)UnitError.Geschwindigkeit1) == (byte)UnitError.Geschwindigkeit1)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_SPEED1_SHORT") + " - " + MyResources.GetString("IDS_TRM_SPEED1"), true);
            }
            if ((InError & (byte)UnitError.Geschwindigkeit2) == (byte)UnitError.Geschwindigkeit2)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_SPEED2_SHORT") + " - " + MyResources.GetString("IDS_TRM_SPEED2"), true);
            }
            if ((InError & (byte)UnitError.ReferenzTemp) == (byte)UnitError.ReferenzTemp)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_REFERENCE_TOO_HIGH_SHORT") + " - " + MyResources.GetString("IDS_TRM_REFERENCE_TOO_HIGH"), true);
            }
            if ((InError & (byte)UnitError.FalscherLaufReflektor) == (byte)UnitError.FalscherLaufReflektor)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_REFLECTOR_RUN_WRONG_SHORT") + " - " + MyResources.GetString("IDS_TRM_REFLECTOR_RUN_WRONG"), true);
            }
            if ((InError & (byte)UnitError.MaterialQualitaet) == (byte)UnitError.MaterialQualitaet)
            {
                Append(ref Output, MyResources.GetString("IDS_TRM_MATERIAL_QUALITY_SHORT") + " - " + MyResources.GetString("IDS_TRM_MATERIAL_QUALITY"), true);
            }
            return Output;
        }

        /// <summary>
        /// Joins ToAdd onto Base, with CRLF for long texts and " , " for short ones. An empty Base
        /// takes ToAdd alone, so no leading separator appears.
        /// </summary>
        private void Append(ref string Base, string ToAdd, bool DoLong)
        {
            if (DoLong)
            {
                if (Base == "")
                {
                    Base = ToAdd;
                }
                else
                {
                    Base = Base + "\r\n" + ToAdd;
                }
            }
            else
            {
                if (Base == "")
                {
                    Base = ToAdd;
                }
                else
                {
                    Base = Base + " , " + ToAdd;
                }
            }
        }

        /// <summary>
        /// Keeps the "(selected/total)" count in the filter group title current on every selection
        /// change.
        /// </summary>
        private void Table_SelectionChanged(object sender, EventArgs e)
        {
            UpdateGbDataFilterText();
        }

        /// <summary>
        /// Writes Selected on every row: true when the row's ID is in the list, false otherwise.
        /// Convert.ToInt32 throws FormatException on non-numeric ID text. Contains is linear, so
        /// the cost grows with rows times IDs.
        /// </summary>
        private void SelectTableDataSetsByID(List<int> IDs)
        {
            for (int i = 0; i < Table.Rows.Count; i++)
            {
                if (IDs.Contains(Convert.ToInt32(Table.Rows[i].Cells[0].Value.ToString()))) Table.Rows[i].Selected = true;
                else Table.Rows[i].Selected = false;
            }
        }

        /// <summary>
        /// Collects the IDs from column 0 of the currently selected rows.
        /// </summary>
        private List<int> GetSelectedIDs()
        {
            List<int> IDs = new List<int>();
            DataGridViewSelectedRowCollection SelectedRows = Table.SelectedRows;

            for (int i = 0; i < SelectedRows.Count; i++)
            {
                IDs.Add(General.convertToInt32(SelectedRows[i].Cells[0].Value));
            }

            return IDs;
        }

        /// <summary>
        /// Ignored during a language update, where the combo is being refilled rather than changed
        /// by the user.
        /// </summary>
        private void ComboDevice_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!LanguageUpdating)
            {
                bool ByInstanceID = true;
                // The selected combo text is resolved to a device number by instance ID. Without a
                // matching stick, both sheets keep their last service values.
                USBStick Stick = MyDataHandler.GetUSBStick(MyDataHandler.GetDeviceNo(ComboDevice.SelectedItem.ToString(), ByInstanceID));
                if (Stick != null)
                {
                    FormSheetBuffer.SetLastService(Stick.GetLastService());
                    FormSheet.SetLastService(Stick.GetLastService());
                }

                SetWaitingCursor();

                StopPreview = true;

                // ChangingDevice keeps the filter handlers fired by the next steps from
                // reselecting rows on partial data.
                ChangingDevice = true;
                DisableAllFilterOptions();

                // Must run before the range reset, because UpdateFilterByDataSetNumber reads the
                // IDs from the freshly filled table.
                FillTable(true);

                // With true the ID range is reset to the new device's full range.
                UpdateFilterByDataSetNumber(true);
                
                // One explicit reselection on the final filter state, followed by the preview
                // update.
                OrganizeSelection();

                // Both flags are cleared only after the refill and reselection are complete.
                StopPreview = false;
                ChangingDevice = false;

                SetDefaultCursor();

            }
        }

        /// <summary>
        /// Selects every row that passes all enabled filters, scrolls to the first selected row and
        /// refreshes the preview and counter. An unchecked filter becomes a pass-all value: ID 1 up
        /// to the end spinner's maximum, the full date range, and "*" for the text filters.
        /// </summary>
        private void OrganizeSelection()
        {
            if (Table.Rows.Count > 0)
            {
                // StopPreview stays set while rows are selected one by one. It is cleared before
                // the single UpdatePreview call further down.
                StopPreview = true;

                // Filter dataset IDs
                int DSMin = 1;
                // Without the ID filter the upper bound is the spinner maximum, which
                // UpdateFilterByDataSetNumber sets to the largest ID.
                int DSMax = General.convertToInt32(SpinnerFilterEnd.Maximum);
                if (CBFilterDataSetNumber.Checked)
                {
                    DSMin = General.convertToInt32(SpinnerFilterBegin.Value);
                    DSMax = General.convertToInt32(SpinnerFilterEnd.Value);
                }

                // Filter dates
                DateTime DateMin = TypeDef.minimalDate;
                DateTime DateMax = TypeDef.maximalDate;
                // Date filter bounds come from the combo texts, so they share the dd.MM.yyyy
                // format used in FillTable.
                if (CBFilterDate.Checked)
                {
                    DateMin = General.convertToDateTime(ComboFilterDateBegin.Items[ComboFilterDateBegin.SelectedIndex].ToString());
                    DateMax = General.convertToDateTime(ComboFilterDateEnd.Items[ComboFilterDateEnd.SelectedIndex].ToString());
                }

                // Filter stations
                string StationName = "*";
                // Station, layer and position filters use "*" as the pass-all value.
                if (CBFilterStation.Checked)
                {
                    StationName = ComboFilterStation.Items[ComboFilterStation.SelectedIndex].ToString();
                }
                // Filter layer
                string Layer = "*";
                if (CBFilterLayer.Checked)
                {
                    Layer = ComboFilterLayer.Items[ComboFilterLayer.SelectedIndex].ToString();
                }
                // Filter position
                string Position = "*";
                if (CBFilterPosition.Checked)
                {
                    Position = ComboFilterPosition.Items[ComboFilterPosition.SelectedIndex].ToString();
                }

                // The selection is cleared first, so rows that no longer match lose their
                // selection.
                Table.ClearSelection();

                for (int i = 0; i < Table.Rows.Count; i++)
                {
                    int ID = General.convertToInt32(Table.Rows[i].Cells[0].Value.ToString());
                    DateTime Date = General.convertToDateTime(Table.Rows[i].Cells[1].Value.ToString());

                    // ID and date bounds are inclusive. All five conditions must hold for a row to
                    // be selected.
                    if (ID >= DSMin && ID <= DSMax && Date >= DateMin && Date <= DateMax)
                    {
                        // Only the text before the first comma of the location cell is compared
                        // with the station. Example: "X, 12" is compared as "X".
                        string TableStation = Table.Rows[i].Cells[3].Value.ToString().Split(',')[0].Trim();

                        if (StationName == "*" || TableStation == StationName.Trim())
                        {
                            if (Layer == "*" || Table.Rows[i].Cells[6].Value.ToString().Trim() == Layer.Trim())
                            {
                                if (Position == "*" || Table.Rows[i].Cells[7].Value.ToString().Trim() == Position.Trim())
                                {
                                    Table.Rows[i].Selected = true;
                                }
                            }
                        }
                    }
                }

                StopPreview = false;
            }

            // Scrolls so that the first selected row is the top visible row. Nothing happens when
            // no row is selected.
            for (int i = 0; i < Table.Rows.Count; i++)
            {
                if (Table.Rows[i].Selected)
                {
                    Table.FirstDisplayedScrollingRowIndex = i;
                    break;
                }
            }
            
            // While DatReading is set the preview is not refreshed. The counter below is still
            // updated.
            if (!DatReading)
            {
                UpdatePreview(true);
            }
            
            UpdateGbDataFilterText();
        }

        /// <summary>
        /// A right click on a data cell of the location column (column 3, not the header) opens a
        /// dialog at the mouse to edit station and positions.
        /// </summary>
        private void Table_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right && e.ColumnIndex == 3 && e.RowIndex != -1)
            {
                int RowIndex = e.RowIndex;

                if (Table.Rows[RowIndex].Cells[0].Value != null)
                {
                    int ID = General.convertToInt32(Table.Rows[RowIndex].Cells[0].Value.ToString());

                    // The data set is looked up by the row's ID. If nothing is found, no dialog is
                    // shown.
                    T3DataSet Set = MyDataHandler.GetDataSetsByID(ID);
                    if (Set != null)
                    {
                        FormEditStation DialogForm = new FormEditStation();

                        DialogForm.StartPosition = FormStartPosition.Manual;
                        DialogForm.Location = MousePosition;

                        string Highway = Set.getHighway();
                        short[] Pos = Set.getPos();

                        // Pos[0] is passed as the main position and Pos[1] as the sub position.
                        // The comparison below uses the same pairing.
                        DialogForm.setData(Highway, Pos[0], Pos[1]);

                        DialogResult Dr = DialogForm.ShowDialog();
                        if (Dr == DialogResult.OK)
                        {
                            // Nothing is written unless OK was pressed and at least one of
                            // station, main or sub changed.
                            if ((Highway != DialogForm.building) || (Pos[0] != DialogForm.main) || (Pos[1] != DialogForm.sub))
                            {
                                // update dataset
                                MyDataHandler.setLocation(ID, DialogForm.building, DialogForm.main, DialogForm.sub);

                                Set.setHighway(DialogForm.building);
                                Set.setPosMain(DialogForm.main);
                                Set.setPosSub(DialogForm.sub);

                                // The cell is refreshed from the updated in-memory data set, so it
                                // shows the same formatting as FillTable.
                                Table.Rows[RowIndex].Cells[3].Value = Set.getLocation();

                                // UpdatePreview is called with false here, unlike the true used
                                // after a selection change.
                                UpdatePreview(false);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Every mouse-down clears SHOWLARGEDIFFWARNING. MouseUp and KeyUp set it again for plain
        /// selection changes.
        /// </summary>
        private void Table_MouseDown(object sender, MouseEventArgs e)
        {
            SHOWLARGEDIFFWARNING = false;
            // A right click selects only the row under the pointer, so the context action applies
            // to that row. StopPreview is set here and is not cleared in this handler.
            if (e.Button == MouseButtons.Right && Table.Rows.Count > 0)
            {
                StopPreview = true;

                DataGridView.HitTestInfo hitTest = Table.HitTest(e.X, e.Y);
                if (hitTest.RowIndex != -1)
                {
                    Table.ClearSelection();
                    Table.Rows[hitTest.RowIndex].Selected = true;
                }
            }
        }

        private void Table_MouseUp(object sender, MouseEventArgs e)
        {
            // A click without Shift or Ctrl counts as a new selection and enables the warning
            // flag.
            if ((Control.ModifierKeys & Keys.Shift) != Keys.Shift &&
                (Control.ModifierKeys & Keys.Control) != Keys.Control)
            {
                // change selection -- add warning
                SHOWLARGEDIFFWARNING = true;
            }

            // The preview is skipped when Control is the only modifier held, so Ctrl-click
            // additions wait. Table_KeyUp refreshes the preview when the key is released. Shift
            // clicks still refresh at once.
            if (Control.ModifierKeys != Keys.ControlKey && Control.ModifierKeys != Keys.Control)
            {
                UpdatePreview(true);
            }
        }

        /// <summary>
        /// A key release without Shift or Ctrl held, such as arrow navigation, enables the warning
        /// flag.
        /// </summary>
        private void Table_KeyUp(object sender, KeyEventArgs e)
        {
            if ((Control.ModifierKeys & Keys.Shift) != Keys.Shift &&
                (Control.ModifierKeys & Keys.Control) != Keys.Control)
            {
                // change selection -- add warning
                SHOWLARGEDIFFWARNING = true;
            }

            // Releasing the Ctrl or Shift key refreshes the preview once, after a multi-row
            // selection made with that key.
            if ((e.KeyCode == Keys.ControlKey && e.KeyCode != Keys.Control) ||
                (e.KeyCode == Keys.ShiftKey && e.KeyCode != Keys.Shift))
            {
                UpdatePreview(false);
            }
        }

        /// <summary>
        /// All seven layer menu entries pass the clicked item on as sender, so SetLayerTypeColumn
        /// can tell which one was chosen.
        /// </summary>
        private void MenuItemD_Click(object sender, EventArgs e)
        {
            SetLayerTypeColumn(sender);
        }

        private void MenuItemDB_Click(object sender, EventArgs e)
        {
            SetLayerTypeColumn(sender);
        }

        private void MenuItemB_Click(object sender, EventArgs e)
        {
            SetLayerTypeColumn(sender);
        }

        private void MenuItemBT_Click(object sender, EventArgs e)
        {
            SetLayerTypeColumn(sender);
        }

        private void MenuItemT_Click(object sender, EventArgs e)
        {
            SetLayerTypeColumn(sender);
        }

        private void MenuItemDT_Click(object sender, EventArgs e)
        {
            SetLayerTypeColumn(sender);
        }

        private void MenuItemDBT_Click(object sender, EventArgs e)
        {
            SetLayerTypeColumn(sender);
        }

        /// <summary>
        /// The three position entries are routed to SetPositionColumn in the same way.
        /// </summary>
        private void MenuItemLinks_Click(object sender, EventArgs e)
        {
            SetPositionColumn(sender);
        }

        private void MenuItemMitte_Click(object sender, EventArgs e)
        {
            SetPositionColumn(sender);
        }

        private void MenuItemRechts_Click(object sender, EventArgs e)
        {
            SetPositionColumn(sender);
        }
    }
}
