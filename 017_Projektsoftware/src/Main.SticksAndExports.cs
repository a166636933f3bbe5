/*
 * Handles a group of the main form's UI actions: opening the manual, synchronising and writing
 * device stick files, comparing two T3 files byte by byte, exporting selected data sets to Excel
 * or MIT files, and linking the form-sheet preview with the data table. A stick sync starts from a
 * sync menu item or the device combo. GetDeviceNo turns the chosen text into a device number, and
 * TryToSave then merges the stick's file on disk with the in-memory stick, puts the result into
 * MyDataHandler and writes it back. Hovers and clicks on form-sheet station rows map each row to
 * Stations through FormSheetStyle.FirstStationRow and IDXs, then find table rows by the ID in
 * column 0. StopPreview is raised around bulk table changes, and FormReady, set once the form is
 * shown, gates zoom changes driven by the splitter.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using Ctl;
using DrawLib;
using GMap.NET;
using GMap.NET.WindowsForms;
using GMap.NET.WindowsForms.Markers;
using MIT_SCAN_TX_Lib;
using MIT_SCAN_TX_Lib.Events;

namespace Projektsoftware
{	
	public partial class Main : Form
	{
        /// <summary>
        /// Opens a PDF manual chosen by the language setting through Process.Start. Language 1 gets
        /// Handbuch.pdf, and every other value, including ones not listed below, keeps Manual.pdf.
        /// </summary>
        public void ShowManual()
        {
			try
			{
			    GeneralSettings gs = new GeneralSettings();
			    Process ProcHandle=new Process();
			    ProcHandle.StartInfo.FileName = "Manual.pdf";
			    if (gs.GetLanguage() == 1)
			    {
			        ProcHandle.StartInfo.FileName = "Handbuch.pdf";
			    }
			    else if (gs.GetLanguage() == 0)
			    {
			        ProcHandle.StartInfo.FileName = "Manual.pdf";
			    }
                else if (gs.GetLanguage() == 2)
                {
                    ProcHandle.StartInfo.FileName = "Manual.pdf";
			    }
			    else if (gs.GetLanguage() == 3)
			    {
			        ProcHandle.StartInfo.FileName = "Manual.pdf";
			    }
                ProcHandle.Start();
			}
			catch (Exception)
			{
				// Any exception from reading the settings or starting the viewer ends here and is
				// shown as a localized message box.
				TypeDef.messageBox(MyResources.GetString("IDS_MSG_OPEN_PDF_FAIL"), MyResources.GetString("IDS_TRM_CREATE_PROT"), MessageBoxButtons.OK);
			}
		}

	    /// <summary>
	    /// Shows the changelog text from the embedded resources in a new non-modal window.
	    /// </summary>
	    private void MenuChangelog_Click(object sender, EventArgs e)
	    {
            new Changelog(Properties.Resources.changelog).Show();
	    }

	    /// <summary>
	    /// Linear search that returns the first index whose value equals Item, or -1 when Item is
	    /// absent or List is empty; for example, IndexOf({4,7,7}, 7) gives 1.
	    /// </summary>
	    private int IndexOf(int[] List, int Item)
		{
			for (int i = 0; i < List.GetLength(0); i++)
			{
				if (List[i] == Item)
				{
					return i;
				}
			}
			return -1;
		}

        private void CreateEmptyUSBStick()
        {
            // An empty T3 file for the device chosen in the procedure creator, in a folder the user picks.
            Device MyDevice = MPCreator.GetSelectedDevice();
            // Because of short-circuiting, the folder dialog is not shown at all when no device is
            // selected, and cancelling it writes nothing.
            if (MyDevice != null && MyFolderBrowser.ShowDialog() == DialogResult.OK)
            {
                // The file name is MIT-SCAN-T3_ plus the trimmed device number, so device "12 "
                // gives MIT-SCAN-T3_12.T3. The untrimmed number is passed as the file's device
                // number, together with an empty procedure list.
                MyDataHandler.CreateNewMPT3File(Path.Combine(MyFolderBrowser.SelectedPath, "MIT-SCAN-T3_" + MyDevice.DeviceNo.Trim() + ".T3"), MyDevice.DeviceNo, new List<T3MeasProc>());
            }
        }

        /// <summary>
        /// Each sync menu item shows a stick's display text, which is mapped back to a device
        /// number and synchronised the same way as the Synchronize button.
        /// </summary>
        private void MenuSync_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            TryToSave(MyDataHandler.GetDeviceNo(e.ClickedItem.Text, true));
        }

	    public void SetWaitingCursor()
		{
			// Cursor.Current only holds until WinForms resets the cursor, so these two calls
			// bracket long synchronous work on the UI thread.
			Cursor.Current = Cursors.WaitCursor;
		}

		public void SetDefaultCursor()
		{
			Cursor.Current = Cursors.Default;
		}

		private void BtnUpdateDevNo_Click(object sender, EventArgs e)
		{
		}

		private void CBCalcZero_CheckedChanged(object sender, EventArgs e)
		{
			// Clearing zero calculation also clears amplifier calculation, which keeps the rule
			// that amplifier on implies zero on. That assignment raises
			// CBCalcAmplifer_CheckedChanged, which recomputes as well.
			if (!CBCalcZero.Checked)
			{
				CBCalcAmplifer.Checked = false;
			}
			// The data is recomputed from raw data when no calibration file is selected (index
			// -1), and through DoEichDateien otherwise.
			if (CBEichfiles.SelectedIndex == -1)
			{
				OrganizeRawData();
			}
			else
			{
				DoEichDateien();
			}
		}

		private void CBCalcAmplifer_CheckedChanged(object sender, EventArgs e)
		{
			// Checking amplifier calculation forces zero calculation on, which mirrors the rule
			// enforced in CBCalcZero_CheckedChanged.
			if (CBCalcAmplifer.Checked)
			{
				CBCalcZero.Checked = true;
			}
			if (CBEichfiles.SelectedIndex == -1)
			{
				OrganizeRawData();
			}
			else
			{
				DoEichDateien();
			}
		}

		private void BtnSaveUSBStick_Click(object sender, EventArgs e)
		{
			// Acts only when a device is selected. The button is disabled, relabelled and
			// repainted with Refresh before the synchronous sync runs, then restored afterwards.
			if (ComboDevice.SelectedIndex != -1)
			{
				SetWaitingCursor();
				BtnSynchronize.Enabled = false;
				BtnSynchronize.Text = MyResources.GetString("IDS_TRM_SYNCHRONIZES");
				BtnSynchronize.Refresh();
				TryToSave(MyDataHandler.GetDeviceNo(this.ComboDevice.SelectedItem.ToString(), true));
				BtnSynchronize.Enabled = true;
				BtnSynchronize.Text = MyResources.GetString("IDS_TRM_SYNCHRONIZE");
				NewData();
				SetDefaultCursor();
			}
		}

		/// <summary>
		/// Merges the stick's file on disk into the in-memory stick and writes the result back;
		/// when the stick's file does not exist, nothing happens.
		/// </summary>
		private void TryToSave(string RepresentiveName)
		{
			USBStick usb = MyDataHandler.GetUSBStick(RepresentiveName);

			if (File.Exists(usb.GetFilepath()))
			{
				uint cnt = 0;

				Sync sync = new Sync();
				// SynchronizeUSBs receives the in-memory stick and the stick just read from the
				// same path, and its result replaces usb.
				usb = sync.SynchronizeUSBs(usb, MyDataHandler.ReadAndReturn(usb.GetFilepath(), ref cnt), true, false);
				// The steps run in order: the stick is unregistered from the menu, the handler and
				// the procedure creator; the merged stick is added; IDs are renumbered;
				// NewUSBStickAdded is called; only then is the file written.
				RemoveUSBStick(usb);
				MyDataHandler.AddUSBStick(usb);
				MyDataHandler.ReSetDataSetIDs();
				NewUSBStickAdded();
				MyDataHandler.WriteSingleUSBStick(usb.GetFilepath(), usb, this.MPCreator, usb.GetT3Settings(), true);
			}
		}

		/// <summary>
		/// Unregisters a stick from the sync menu, the data handler and the procedure creator.
		/// </summary>
		private void RemoveUSBStick(USBStick InUSB)
		{
			string RepresentiveName = InUSB.GetRepresentativeName();

			// Removes the first menu item whose trimmed text matches the trimmed representative
			// name. RemoveByKey then removes an item whose key (Name) equals that name, if one
			// exists.
			for (int i = 0; i < MenuSync.DropDownItems.Count; i++)
			{
				if (MenuSync.DropDownItems[i].Text.Trim() == RepresentiveName.Trim())
				{
					MenuSync.DropDownItems.RemoveAt(i);
					break;
				}
			}
			MenuSync.DropDownItems.RemoveByKey(RepresentiveName.Trim());
			MyDataHandler.RemoveUSBStick(InUSB);
			MPCreator.RemoveDevice(InUSB.getID(), InUSB.GetFriendlyName());
		}

		private void TBFileToCompare1_Click(object sender, EventArgs e)
		{
			// Picks the first file to compare, filtered to TypeDef.t3FileEnding.
			this.OpenFile.Title = MyResources.GetString("IDS_TRM_OPEN");
			this.OpenFile.Filter = MyResources.GetString("IDS_TRM_T3_FILE") + "|*" + TypeDef.t3FileEnding;
			if (this.OpenFile.ShowDialog() == DialogResult.OK)
			{
				this.TBFileToCompare1.Text = this.OpenFile.FileName;
			}
		}

		private void TBFileToCompare2_Click(object sender, EventArgs e)
		{
			// Picks the second file to compare, using the same title and filter as the first.
			this.OpenFile.Title = MyResources.GetString("IDS_TRM_OPEN");
			this.OpenFile.Filter = MyResources.GetString("IDS_TRM_T3_FILE") + "|*" + TypeDef.t3FileEnding;
			if (this.OpenFile.ShowDialog() == DialogResult.OK)
			{
				this.TBFileToCompare2.Text = this.OpenFile.FileName;
			}
		}

		/// <summary>
		/// Compares two existing files byte by byte over the inclusive range
		/// TBBeginCompare..TBEndCompare. Each differing position is listed with both byte values as
		/// decimal numbers, separated by tabs.
		/// </summary>
		private void BtnCompare_Click(object sender, EventArgs e)
		{
			if (this.TBFileToCompare1.Text != "" && this.TBFileToCompare2.Text != "" && System.IO.File.Exists(this.TBFileToCompare1.Text) && System.IO.File.Exists(this.TBFileToCompare2.Text))
			{
				this.SetWaitingCursor();
				this.TBDifferents.Clear();
				this.TBDifferents.AppendText("Position:\tFile1:\tFile2:");
				int bx = (int)MIT_FUNCTIONS.General.convertToInt32(this.TBBeginCompare.Text);
				int endx = 0;
				FileStream fs1 = new FileStream(this.TBFileToCompare1.Text, System.IO.FileMode.Open, System.IO.FileAccess.Read);
				FileStream fs2 = null;
				byte[] data1, data2;
				try
				{
				fs2 = new FileStream(this.TBFileToCompare2.Text, System.IO.FileMode.Open, System.IO.FileAccess.Read);
				StreamReader sr1 = new StreamReader(fs1);
				StreamReader sr2 = new StreamReader(fs2);
				// An end value of exactly "0" means the last index of the shorter file; for
				// example, lengths 500 and 300 give endx 299.
				if (this.TBEndCompare.Text == "0")
				{
					if (sr1.BaseStream.Length > sr2.BaseStream.Length)
					{
						endx = (int)MIT_FUNCTIONS.General.convertToInt32(sr2.BaseStream.Length - 1);
					}
					else
					{
						endx = (int)MIT_FUNCTIONS.General.convertToInt32(sr1.BaseStream.Length - 1);
					}
				}
				else
				{
					endx = (int)MIT_FUNCTIONS.General.convertToInt32(this.TBEndCompare.Text);
				}
				// The byte count is inclusive, so begin 10 and end 19 give 10 bytes.
				int laenge = endx - bx + 1;
				this.ProgressCompare.Maximum = endx;
				this.ProgressCompare.Value = bx;
				this.LabelCompare.Text = "(" + bx + " / " + endx + " )";
				// The buffers are sized endx+1 and filled at offset bx, so a file position indexes
				// both arrays directly; for begin 100, bytes 100..endx land in data1[100..endx].
				data1 = new byte[endx + 1];
				data2 = new byte[endx + 1];
				sr1.BaseStream.Position = bx;
				sr1.BaseStream.Read(data1, bx, laenge);
				sr1.Close();
				sr2.BaseStream.Position = bx;
				sr2.BaseStream.Read(data2, bx, laenge);
				sr2.Close();
				}
				finally
				{
					// Both streams are closed even when opening the second file or reading fails;
					// fs2 stays null if its constructor throws.
					fs1.Close();
					if (fs2 != null)
					{
						fs2.Close();
					}
				}
				string diffs = "";
				// The progress bar and label are updated and repainted for every byte, because
				// this loop blocks the UI thread.
				for (int i = bx; i <= endx; i++)
				{
					byte byte1 = data1[i];
					byte byte2 = data2[i];
					this.ProgressCompare.Value = i;
					this.LabelCompare.Text = "(" + i + " / " + endx + " )";
					this.LabelCompare.Refresh();
					if (byte1 != byte2)
					{
						// Each difference becomes a new line of the form position TAB byte1 TAB
						// byte2, for example 42, 65 and 66.
						diffs = string.Concat(new object[]
						{
							diffs,
							"\r\n",
							i,
							"\t",
							byte1,
							"\t",
							byte2
						});
					}
				}
				this.TBDifferents.AppendText(diffs);
				this.SetDefaultCursor();
			}
		}

		/// <summary>
		/// Sums the widths of the first ten columns and adds 3 pixels, so the table must have at
		/// least ten columns.
		/// </summary>
		private int GetTableWidth()
		{
			int TableWidth = 0;
			for (int i = 0; i < 10; i++)
			{
				TableWidth += this.Table.Columns[i].Width;
			}
			return TableWidth + 3;
		}

		private void Table_ColumnDefaultCellStyleChanged(object sender, DataGridViewColumnEventArgs e)
		{
			// Whenever a column's default style changes, the header style is replaced by a fixed
			// centred, wrapped Tahoma 8.25pt style with PowderBlue selection.
			DataGridViewCellStyle dataGridViewCellStyle = new DataGridViewCellStyle();
			dataGridViewCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			dataGridViewCellStyle.BackColor = SystemColors.Control;
			dataGridViewCellStyle.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			dataGridViewCellStyle.ForeColor = SystemColors.WindowText;
			dataGridViewCellStyle.SelectionBackColor = Color.PowderBlue;
			dataGridViewCellStyle.SelectionForeColor = Color.Black;
			dataGridViewCellStyle.WrapMode = DataGridViewTriState.True;
			this.Table.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle;
		}

		/// <summary>
		/// On station rows, from FirstStationRow up to FirstStationRow + Stations.Count inclusive,
		/// shows a two-second tooltip with the formula behind a computed cell.
		/// </summary>
		private void FormSheet_MyCellMouseEnter(object sender, DataGridViewCellEventArgs e)
		{
			if (e.RowIndex != -1)
			{
                if (this.Stations != null && this.Stations.Count > 0 && e.RowIndex >= FormSheetStyle.FirstStationRow && e.RowIndex <= FormSheetStyle.FirstStationRow + this.Stations.Count)
				{
					string img="";
                    // Column 5 is shown as value = column 4 - column 3, and only when both
                    // operands are filled; cells 3=12, 4=30 and 5=18 give "18 = 30 - 12".
                    if (e.ColumnIndex == 5)
					{
						if (this.FormSheet[e.RowIndex, 4] != "" && this.FormSheet[e.RowIndex, 3] != "")
						{
                            img = this.FormSheet[e.RowIndex, e.ColumnIndex] + " = " + this.FormSheet[e.RowIndex, 4];
							img = img + " - " + this.FormSheet[e.RowIndex, 3];
						}
					}
                    else if (e.ColumnIndex == 7)
					{
						// Column 7 is shown as value = column 6, with " - column 4" appended when
						// column 4 is filled. Nothing is shown when column 6 is empty or when
						// columns 3 and 4 are both empty.
						if (this.FormSheet[e.RowIndex, 6] != "")
						{
							if (this.FormSheet[e.RowIndex, 3] != "" || this.FormSheet[e.RowIndex, 4] != "")
							{
                                img = this.FormSheet[e.RowIndex, e.ColumnIndex] + " = " + this.FormSheet[e.RowIndex, 6];
                                if (this.FormSheet[e.RowIndex, 4] != "")
								{
									img = img + " - " + this.FormSheet[e.RowIndex, 4];
								}
							}
						}
					}
					if (img != "")
					{
						this.MyToolTip.Show(img, this, this.PointToClient(Control.MousePosition), 2000);
					}
				}
			}
		}

		private void FormSheet_MyCellMouseLeave(object sender, DataGridViewCellEventArgs e)
		{
			// Hides the tooltip. On station rows it also resets the column-4 selection colours of
			// every table row to PowderBlue on black, undoing the highlight set by
			// FormSheet_MyCellLeftMouseClick.
			this.MyToolTip.RemoveAll();
			this.MyToolTip.Hide(this);
            if (this.Stations != null && this.Stations.Count > 0 && e.RowIndex >= FormSheetStyle.FirstStationRow && e.RowIndex <= FormSheetStyle.FirstStationRow + this.Stations.Count)
			{
				for (int i = 0; i < this.Table.Rows.Count; i++)
				{
					this.Table.Rows[i].Cells[4].Style.SelectionBackColor = Color.PowderBlue;
					this.Table.Rows[i].Cells[4].Style.SelectionForeColor = Color.Black;
				}
			}
		}

		private void Table_KeyDown(object sender, KeyEventArgs e)
		{
			// Holding Shift or Control when any key goes down clears SHOWLARGEDIFFWARNING; this
			// handler never sets it back.
			if ((ModifierKeys & Keys.Shift) == Keys.Shift || (ModifierKeys & Keys.Control) == Keys.Control)
			{
				this.SHOWLARGEDIFFWARNING = false;
			}
            // Delete removes the selected rows, and e.Handled stops the grid from processing the
            // key itself.
            if (e.KeyCode == Keys.Delete)
			{
				this.DeleteSelectedRows();
				e.Handled = true;
			}
		}

		/// <summary>
		/// For each selected row, deletes the data set whose ID is in column 0 and then the grid
		/// row, walking from the last selected entry to the first.
		/// </summary>
		private void DeleteSelectedRows()
		{
			// StopPreview suppresses preview updates during the removals, and a single
			// UpdatePreview(false) runs afterwards.
			this.StopPreview = true;
			for (int i = this.Table.SelectedRows.Count - 1; i >= 0; i--)
			{
				this.MyDataHandler.DeleteDataSet((int)MIT_FUNCTIONS.General.convertToInt32(this.Table.Rows[this.Table.SelectedRows[i].Index].Cells[0].Value.ToString()));
				this.Table.Rows.RemoveAt(this.Table.SelectedRows[i].Index);
			}
			this.StopPreview = false;
			this.UpdatePreview(false);
		}

        /// <summary>
        /// Builds a string grid of one localized header row plus one row per selected data set and
        /// writes it to an Excel workbook anchored at B2. The selection is also stored in the
        /// SelDataSets field.
        /// </summary>
        private void SaveAsExcel(string InPath)
		{
			SetWaitingCursor();
			GeneralSettings gs = new GeneralSettings();
			SelDataSets = MyDataHandler.GetDataSetsByID(GetSelectedIDs());
			// The grid has the selected count + 1 rows (for the header) and 10 columns, so 3
			// selected data sets give a 4 by 10 grid.
			string[,] SelDS = new string[SelDataSets.Count + 1, 10];
			SelDS[0, 0] = MyResources.GetString("IDS_TRM_ID");
			SelDS[0, 1] = MyResources.GetString("IDS_TRM_DATE");
			SelDS[0, 2] = MyResources.GetString("IDS_TRM_TIME_OF_DAY");
			SelDS[0, 3] = MyResources.GetString("IDS_TRM_LOCATION");
			SelDS[0, 4] = MyResources.GetString("IDS_TRM_DEPTH");
			SelDS[0, 5] = MyResources.GetString("IDS_TRM_REFLECTOR");
			SelDS[0, 6] = MyResources.GetString("IDS_TRM_LAYER");
			SelDS[0, 7] = MyResources.GetString("IDS_TRM_POSITION");
			SelDS[0, 8] = MyResources.GetString("IDS_TRM_GPS");
			SelDS[0, 9] = MyResources.GetString("IDS_TRM_ERROR");

			for (int i = 0; i < SelDataSets.Count; i++)
			{
				int j = i + 1;
				SelDS[j, 0] = SelDataSets[i].getID() + "";
				SelDS[j, 1] = SelDataSets[i].getDate();
				SelDS[j, 2] = SelDataSets[i].getClockTime();
				SelDS[j, 3] = SelDataSets[i].getLocation();
				SelDS[j, 4] = SelDataSets[i].getDepthAsString();
				SelDS[j, 5] = SelDataSets[i].getReflector();
				SelDS[j, 6] = SelDataSets[i].getLayer();
				SelDS[j, 7] = SelDataSets[i].getAxis();
				SelDS[j, 8] = SelDataSets[i].getGPSAsString();
				// The error column holds the short error text; Table_CellMouseEnter shows the long
				// form from ErrorToString.
				SelDS[j, 9] = ErrorToShortString(SelDataSets[i].getErrorCode());
			}
			MIT_FUNCTIONS.ExcelExport exp = new MIT_FUNCTIONS.ExcelExport(InPath);
			exp.setColWidth("B1", 14f);
			exp.setColWidth("E1", 17f);
			exp.setColWidth("J1", 20f);
			exp.setCellStyle("B1", exp.getCell(2, SelDS.GetLength(1)), new Font("Tahoma", 9f), true, false, false, false);
			// The style ranges end at getCell(rows + 1, columns + 2); with 3 data sets that is
			// getCell(5, 12).
			exp.setCellStyle("B3", exp.getCell(1 + SelDS.GetLength(0), 2 + SelDS.GetLength(1)), new Font("Tahoma", 9f), false, false, false, false);
			exp.setHAlign("B1", exp.getCell(1 + SelDS.GetLength(0), 2 + SelDS.GetLength(1)), MIT_FUNCTIONS.HAlign.HAlign_Center);
			exp.setVAlign("B1", exp.getCell(1 + SelDS.GetLength(0), 2 + SelDS.GetLength(1)), MIT_FUNCTIONS.VAlign.VAlign_Center);
			// Writes grid rows 0 to the last row and columns 0 to 9.
			exp.fillExcelSheet("B2", 0, 0, SelDS, 0, SelDS.GetLength(0) - 1, 0, 9);
			exp.close();
			SetDefaultCursor();
		}

		private void BtnExportSelDS_Click(object sender, EventArgs e)
		{
			SaveAsExcelOrMIT();
		}

		/// <summary>
		/// Stops the stopwatch and prints the elapsed time to the console as hh:mm:ss.cc, where cc
		/// is milliseconds / 10; 1.234 s prints "00:00:01.23".
		/// </summary>
		private void stopWatch(Stopwatch sw, string txt)
		{
			sw.Stop();

			// Get the elapsed time as a TimeSpan value.
			TimeSpan ts = sw.Elapsed;

			// Format and display the TimeSpan value.
			string elapsedTime = String.Format("{0:00}:{1:00}:{2:00}.{3:00}",
			    ts.Hours, ts.Minutes, ts.Seconds,
			    ts.Milliseconds / 10);
			Console.WriteLine(txt + ": " + elapsedTime);
		}
	
		/// <summary>
		/// Saves the selection as .xlsx (filter index 1) or .mit (filter index 2). An existing
		/// target file is deleted first, and if the delete fails, only a console line is written.
		/// </summary>
		private void SaveAsExcelOrMIT()
		{
			this.SaveFile.Title = this.MyResources.GetString("IDS_TRM_SAVE");
			this.SaveFile.Filter = this.MyResources.GetString("IDS_TRM_EXCEL_FILE") + "|*.xlsx|" + this.MyResources.GetString("IDS_TRM_MIT_FILE") + "|*.mit";
			if (this.SaveFile.ShowDialog() == DialogResult.OK)
			{
				SetWaitingCursor();
				if (File.Exists(SaveFile.FileName))
				{
					try
					{
						File.Delete(SaveFile.FileName);
					}
					catch (Exception)
					{
						Console.WriteLine("Exception");
					}
				}
				if (SaveFile.FilterIndex == 1)
				{
				    SaveAsExcel(this.SaveFile.FileName);
				}
				else if (SaveFile.FilterIndex == 2)
				{
				    SaveAsMITFormat(this.SaveFile.FileName);
				}
				SetDefaultCursor();
			    // MyErrorHandler decides whether an error is shown. Only an error-free Excel
			    // export is opened with its associated application, and failures to launch it are
			    // ignored.
			    if (!MyErrorHandler.IsNoError())
			    {
			        ShowError();
			    }
			    else
			    {
			        if (this.SaveFile.FilterIndex == 1)
			        {
			            try
			            {
			                Process ProcHandle = new Process();
			                ProcHandle.StartInfo.FileName = this.SaveFile.FileName;
			                ProcHandle.Start();
			            }
			            catch (Exception) {}
			        }
			    }
			}
            // The filter of the shared SaveFile dialog is cleared whether or not the user saved.
            SaveFile.Filter = "";
		}

        // Legt fest, dass alle Controls bereit sind und somit auch jederzeit Events empfangen/senden
	    private void Main_Shown(object sender, EventArgs e)
	    {
	        // SplitContainer_SplitterMoved ignores splitter events until this flag is set.
	        FormReady = true;
	    }

	    private void MenuUpdateFormsheet_Click(object sender, EventArgs e)
	    {
            FillFormSheet(false);
	    }



        // Reagiert auf Änderung des ausgewählten Zoom-Levels
        private void ComboZoom_SelectedIndexChanged(object sender, EventArgs e)
        {
            ChangeZoom();
        }
        // Ändert das Zoom des FormSheet-Vorschaufensters
        private void ChangeZoom()
        {
            // The buffer sheet is made visible only while the main sheet's zoom is applied, then
            // hidden and given the same zoom, so both sheets use the selected percentage.
            FormSheetBuffer.Visible = true;
            FormSheet.Zoom = ComboZoom.SelectedItem.ToString();
            FormSheetBuffer.Visible = false;
            FormSheetBuffer.Zoom = ComboZoom.SelectedItem.ToString();
        }

	    /// <summary>
	    /// For a click on a filled cell in columns 3 to 7 of a station row, chooses the measurement
	    /// codes (MMs) behind that cell and collects data set IDs from the station for those codes.
	    /// Column 4 of the matching table rows is then highlighted and the table scrolls to the
	    /// first match.
	    /// </summary>
	    private void FormSheet_MyCellLeftMouseClick(object sender, CellClickEventArgs e)
		{
			if (e.RowIndex != -1 && this.Stations != null && this.Stations.Count > 0 && e.RowIndex >= FormSheetStyle.FirstStationRow && e.RowIndex <= FormSheetStyle.FirstStationRow + this.Stations.Count && e.ColumnIndex >= 3 && e.ColumnIndex <= 7 && this.FormSheet[e.RowIndex, e.ColumnIndex] != "")
		    {
		        // IDXs maps a station's position on the sheet to its index in Stations.
		        int StationNdx = e.RowIndex - FormSheetStyle.FirstStationRow;
		        Station curStation = this.Stations[IDXs[StationNdx]];
		        List<int> IDs = new List<int>();
		        List<int> MMs = new List<int>();
		        if (e.ColumnIndex == 3)
		        {
		            MMs.Add(1); // Oberfläche
		        }
		        if (e.ColumnIndex == 4)
		        {
		            // For column 4 the code depends on IsThreeLayer: 2 for three layers, otherwise
		            // 6.
		            if (this.IsThreeLayer)
		            {
		                MMs.Add(2); // Mitte
		            }
		            else
		            {
		                MMs.Add(6); // Tief      
		            }
		        }
		        if (e.ColumnIndex == 5)
		        {
		            // A filled column 4 means column 5 is a difference, so both operand codes are
		            // used (1 plus 2 or 6); otherwise a single code, 3 or 5, is chosen by
		            // IsThreeLayer.
		            if (this.FormSheet[e.RowIndex, 4] != "")
		            {
		                MMs.Add(1); // Oberfläche
		                if (this.IsThreeLayer)
		                {
		                    MMs.Add(2); // Mitte
		                }
		                else
		                {
		                    MMs.Add(6); // Tief      
		                }
		            }
		            else
		            {
		                if (this.IsThreeLayer)
		                {
		                    MMs.Add(3); // Tief
		                }
		                else
		                {
		                    MMs.Add(5); // Restbetondeckung
		                }
		            }
		        }
		        if (e.ColumnIndex == 6)
		        {
                    MMs.Add(4); // Flanke
                    MMs.Add(7); // Flanke+Jenseits 
		        }
                if (e.ColumnIndex == 7)
                {
                    // When column 6 is filled, column 7 uses codes 1, 4 and 7 plus either 2 or 3,
                    // depending on column 4; otherwise it uses only code 5.
                    if (this.FormSheet[e.RowIndex, 6] != "")
                    {
                        MMs.Add(1); // Oberfläche
                        MMs.Add(4); // Flanke
                        MMs.Add(7); // Flanke+Jenseits 
                        if (this.FormSheet[e.RowIndex, 4] != "")
                        {
                            MMs.Add(2); // Mitte
                        }
                        else
                        {
                            MMs.Add(3); // Tief
                        }
                    }
                    else
                    {
                        MMs.Add(5);
                    }

                }
	            // Codes are walked from 1 to 7 and stations without that measurement are skipped.
	            // With AMM set, every data set of a measurement is added; otherwise only its last
	            // one is.
	            for (int i = 1; i <= 7; i++)
		        {
		            if (MMs.Contains(i))
		            {
		                MultMeas mm = curStation.getMultMeas(i);
		                if (mm != null)
		                {
		                    if (AMM)
		                    {
		                        List<T3DataSet> ds = curStation.getMultMeas(i).getAllDataSets();
		                        for (int j = 0; j < ds.Count; j++)
		                        {
		                            IDs.Add(ds[j].getID());
		                        }
		                    }
		                    else
		                    {
		                        IDs.Add(mm.getLastDataSet().getID());
		                    }
		                }
		            }
		        }
		        
		        // firstrow keeps the first matching grid row from the top, or -1 if none matches.
		        int firstrow = -1;

				for (int i = 0; i < this.Table.Rows.Count; i++)
				{
					if (IDs.Contains((int)MIT_FUNCTIONS.General.convertToInt32(this.Table.Rows[i].Cells[0].Value.ToString())))
					{
                        if (firstrow == -1)
                        {
                            firstrow = i;
                        }
						// Matching rows get the grid's default selection colours in column 4 until
						// FormSheet_MyCellMouseLeave resets them.
						this.Table.Rows[i].Cells[4].Style.SelectionBackColor = this.Table.DefaultCellStyle.SelectionBackColor;
						this.Table.Rows[i].Cells[4].Style.SelectionForeColor = this.Table.DefaultCellStyle.SelectionForeColor;
					}
				}

                if (firstrow != -1)
                {
                    // Scrolls so that the first matching row is the top visible row.
                    Table.FirstDisplayedScrollingRowIndex = firstrow;
                }
			}
		}

		private void MenuSaveFormSheet_Click(object sender, EventArgs e)
		{
		    // The status text is set before the form-sheet export and reset to the localized ready
		    // text afterwards.
		    SetStatus("Export Formsheet");
			SaveAsExcelOrPDF();
            SetStatus(MyResources.GetString("IDS_TRM_READY"));
		}

		private void MenuExport_Click(object sender, EventArgs e)
		{
			SaveAsExcelOrMIT();
		}

		private void MenuImport_Click(object sender, EventArgs e)
		{
			ImportMITFormat();
		}

		private void MenuLogo_Click(object sender, EventArgs e)
		{
			SetLogo();
		}

		private void MPCreator_DeviceChanged(object sender, EventArgs e)
		{
			// The combo's selected index is used directly as the device index in MyDataHandler. An
			// active device takes its reflector selection from its USB stick, and an inactive one
			// uses its stored Refls.
			ComboBox combo = (ComboBox)sender;
			int ndx = combo.SelectedIndex;
			Device device = this.MyDataHandler.GetDevice(ndx);
            if (device.Activ)
            {
                this.MPCreator.SetEnabledReflectors(this.MyDataHandler.GetUSBStick(device.DeviceNo).GetReflectorSelectMIT());
            }
            else
            {
                this.MPCreator.SetEnabledReflectors(device.Refls);
            }
		}

		private void MPCreator_NewData(string USB_ID)
		{
			this.MyDataHandler.NewDataMP(USB_ID);
		}

		/// <summary>
		/// Writes the procedures for USB_ID to the known stick's file if there is one; otherwise,
		/// after a prompt, it writes a new T3 file in a folder the user picks. ReadyToSave is
		/// called before either write.
		/// </summary>
		private void MPCreator_SaveFile(string USB_ID)
		{
			SetWaitingCursor();
			USBStick MyUSB = this.MyDataHandler.GetUSBStick(USB_ID);
			if (MyUSB != null)
			{
			    MPCreator.ReadyToSave();
                this.MyDataHandler.WriteSingleUSBStick(MyUSB.GetFilepath(), MyUSB, MPCreator, MyUSB.GetT3Settings(), true);
			}
            else
            {
                TypeDef.messageBox(MyResources.GetString("IDS_MSG_SELECT_SAVE_LOCATION"), MyResources.GetString("IDS_TRM_SELECT_SAVE_LOCATION"), MessageBoxButtons.OK);
                if (MyFolderBrowser.ShowDialog() == DialogResult.OK)
                {
                    MPCreator.ReadyToSave();
				    string tmp = USB_ID;
				    // The ID is padded with spaces on the right to at least 7 characters and used
				    // as both the file-name part and the device number, so "123" becomes "123"
				    // followed by four spaces.
				    while (tmp.Length < 7)
				    {
					    tmp += " ";
				    }
                    this.MyDataHandler.CreateNewMPT3File(Path.Combine(MyFolderBrowser.SelectedPath, "MIT-SCAN-T3_" + tmp + ".T3"), tmp, MPCreator.GetUSBMeasProcs(USB_ID));
                }
            }
            NewData();
            SetDefaultCursor();
		}

		private void BtnCreateKey_Click(object sender, EventArgs e)
		{
			// Pads the configuration date with spaces to 10 characters and shows the key that
			// Crypt derives from it. Input longer than 10 characters leaves the key box unchanged.
			string konstr_datum = this.TBKonfigDate.Text;
			while (konstr_datum.Length < 10)
			{
				konstr_datum += " ";
			}
			if (konstr_datum.Length == 10)
			{
				this.TBProductKey.Text = new Crypt(konstr_datum).GetKey();
			}
		}

		/// <summary>
		/// Clears the markers and redraws the map. Selected rows become markers, and the roadmap
		/// view is set when no rows are selected or the selection yields no data sets; an empty
		/// table only clears and updates.
		/// </summary>
		private void PrepareGoogleMaps()
		{
		    MyGoogleMapView.ClearMarker();
			if (this.Table.Rows.Count > 0)
			{
				if (this.Table.SelectedRows.Count > 0)
                {
                    List<T3DataSet> SelDataSets = MyDataHandler.GetDataSetsByID(GetSelectedIDs());
                    MyGoogleMapView.AddMarker(SelDataSets);

                    if (SelDataSets.Count == 0)
                    {
                        MyGoogleMapView.setRoadmap();
                    }
				}
				else
				{
				    MyGoogleMapView.setRoadmap();
				}
            }
            MyGoogleMapView.updateMap(true);
		}

		private void TabMaps_Enter(object sender, EventArgs e)
		{
			this.PrepareGoogleMaps();
		}

		private void MenuDataRestoration_Click(object sender, EventArgs e)
		{
			// Discards the current device's data sets and rebuilds them with one data set per raw
			// data record.
			string deviceno = this.MyDataHandler.GetDeviceNo(this.ComboDevice.SelectedItem.ToString(), true);
			this.MyDataHandler.SetDataSets(deviceno, new List<T3DataSet>());
            List<T3RawData> raw = this.MyDataHandler.GetRawDatas();

			List<T3DataSet> ds = new List<T3DataSet>();
			for (int i = 0; i < raw.Count; i++)
			{
				ds.Add(raw[i].getDataSet());
			}
			this.MyDataHandler.SetDataSets(deviceno, ds);
			this.MyDataHandler.ReSetDataSetIDs();
			// After the IDs are renumbered, the table is refilled with previews suppressed.
			this.StopPreview = true;
			this.FillTable(false);
			this.StopPreview = false;
		}

		private void Tabs_MouseMove(object sender, MouseEventArgs e)
		{
			// This handler and the similar ones below forward mouse moves from several containers
			// to MyMouseMove.
			MyMouseMove(sender, e);
		}

		private void SplitContainer_Panel1_MouseMove(object sender, MouseEventArgs e)
		{
			MyMouseMove(sender, e);
		}

		private void MyPanelGBDevice_MouseMove(object sender, MouseEventArgs e)
		{
			MyMouseMove(sender, e);
		}

		private void Table_MouseMove(object sender, MouseEventArgs e)
		{
			MyMouseMove(sender, e);
		}

		private void MyPanelGroupLegend_MouseMove(object sender, MouseEventArgs e)
		{
			MyMouseMove(sender, e);
		}

		private void SplitContainer_Panel2_MouseMove(object sender, MouseEventArgs e)
		{
			MyMouseMove(sender, e);
		}

		private void FormSheet_MouseMove(object sender, MouseEventArgs e)
		{
			MyMouseMove(sender, e);
		}

		private void FormSheetBuffer_MouseMove(object sender, MouseEventArgs e)
		{
			MyMouseMove(sender, e);
		}

		/// <summary>
		/// Only on screens narrower than 1600 px: a pointer at X 1..199 (sender's Location.X plus
		/// the event X) widens the left panel to the form width minus 350, and X beyond width - 350
		/// narrows it to 400. On a 1400 px form, X=150 sets 1050 and X=1100 sets 400.
		/// </summary>
		private void MyMouseMove(object sender, MouseEventArgs e)
		{
			if (Screen.FromControl(this).Bounds.Width < 1600)
			{
                int temp = ((Control)sender).Location.X + e.X;
				if (temp>0 && temp<200)
				{
					this.SplitContainer.SplitterDistance = this.Width - 350;
				}
                else if (temp > this.Width - 350)
				{
					this.SplitContainer.SplitterDistance = 400;
				}
			}
		}

		/// <summary>
		/// After the form is shown, walks ComboZoom from the last item to the first and selects the
		/// first one whose percentage times the sheet's base width is under the panel width. With
		/// items 50%, 75% and 100%, base 800 and panel 700, index 1 is chosen; if no item fits,
		/// nothing changes.
		/// </summary>
		private void SplitContainer_SplitterMoved(object sender, SplitterEventArgs e)
		{
			if (FormReady)
			{
				int GroundW = FormSheet.GetTableGroundWidth();
				int PanelW = SplitContainer.Panel2.Width;
			    for (int index = this.ComboZoom.Items.Count - 1; index >= 0; index--)
				{
					if (TypeDef.percentageToDouble(this.ComboZoom.Items[index].ToString()) * GroundW < PanelW)
					{
						// A changed index raises ComboZoom_SelectedIndexChanged, which applies the
						// zoom to both sheets.
						this.ComboZoom.SelectedIndex = index;
						return;
					}
				}
			}
		}
		
		private void Table_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
		{
			if (this.Table.Rows.Count > 0)
			{
				// Hovering column 9 looks up the row's data set by the ID in column 0 and shows
				// its full error text in a tooltip offset 8 px right of and 10 px above the
				// pointer.
				if (e.ColumnIndex == 9 && e.ColumnIndex != -1 && e.RowIndex != -1)
				{
					List<int> dataset = new List<int>();
					dataset.Add(Convert.ToInt32(Table[0, e.RowIndex].Value.ToString()));
					List<T3DataSet> Ds = MyDataHandler.GetDataSetsByID(dataset);
					if (Ds.Count > 0)
					{
						MyToolTip.Show(ErrorToString(Ds[0].getErrorCode()), this, new Point(this.PointToClient(Control.MousePosition).X + 8, this.PointToClient(Control.MousePosition).Y - 10));
					}
				}
			}
		}
		
		private void Table_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
		{
			MyToolTip.Hide(this);
		}

        private void Main_DragEnter(object sender, DragEventArgs e)
        {
            // Only file drags are accepted, as a copy; any other data is refused.
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
                e.Effect = DragDropEffects.Copy;
            else
                e.Effect = DragDropEffects.None;
        }
	}
}
