/*
 * Fills the print-preview form sheet from the datasets selected in the grid `Table`, and handles
 * several menu and keyboard events of `Main`. Edits in the layer-type or position column, F5, the
 * logo menu and the settings dialog all end in `UpdatePreview`. `UpdatePreview` honours the shared
 * `StopPreview` flag and the live-update setting, then calls `FillFormSheet`. `FillFormSheet` gets
 * the datasets for the selected IDs and has `DetermineStations` group them by location into
 * `this.Stations` and choose two- or three-layer mode. `SetTableContent` is run first on
 * `FormSheetBuffer` while it is shown, then on the hidden `FormSheet`, and `BufferedAndRealView`
 * swaps them back. `LanguageUpdating`, `firstQuestion` and `IDXs` are further instance state these
 * methods read and write.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using MIT_FUNCTIONS;
using MIT_SCAN_TX_Lib;
using CtlTable;
using DrawLib;
using Excel = Microsoft.Office.Interop.Excel;
using GMap.NET;
using GMap.NET.WindowsForms;
using GMap.NET.WindowsForms.Markers;
using GMap.NET.WindowsForms.ToolTips;



namespace Projektsoftware
{
     #region Main

     public partial class Main : Form
     {
     #region Tab: PrintPreview

          #region Help functions
          /// <summary>
          /// Writes the text of the clicked menu item into column 6 of the selected row and stores
          /// it as the layer type of that dataset. It then refreshes the preview with `true`, so
          /// that `DetermineStations` may ask again whether to use two or three layers. At least
          /// one row must be selected, or `SelectedRows[0]` throws.
          /// </summary>
          private void SetLayerTypeColumn(object sender)
          {

               // Only the first selected row is changed, even when several are selected.
               int CurrentRowIdex = Table.SelectedRows[0].Index;

               Table.Rows[CurrentRowIdex].Cells[6].Value = sender.ToString();

               // Column 0 holds the dataset ID. The data handler is updated along with the grid
               // cell, so the new value reaches `GetDataSetsByID` on the next fill.
               MyDataHandler.SetLayerType(General.convertToInt32(Table.Rows[CurrentRowIdex].Cells[0].Value.ToString()), sender.ToString());

               // Restores the alternating row colours for this cell: odd rows GhostWhite, even
               // rows White, and PowderBlue when selected in both cases.
               if (CurrentRowIdex % 2 == 1)
               {
                    Table.Rows[CurrentRowIdex].Cells[6].Style.BackColor = Color.GhostWhite;
                    Table.Rows[CurrentRowIdex].Cells[6].Style.SelectionBackColor = Color.PowderBlue;

               }
               else
               {
                    Table.Rows[CurrentRowIdex].Cells[6].Style.BackColor = Color.White;
                    Table.Rows[CurrentRowIdex].Cells[6].Style.SelectionBackColor = Color.PowderBlue;
               }

               this.UpdatePreview(true);
          }

          /// <summary>
          /// Same as `SetLayerTypeColumn`, but for the axis in column 7 through `SetAxis`. It
          /// refreshes with `false`, so the layer dialog only appears while `firstQuestion` is
          /// still set.
          /// </summary>
          private void SetPositionColumn(object sender)
          {

               int CurrentRowIdex = Table.SelectedRows[0].Index;

               Table.Rows[CurrentRowIdex].Cells[7].Value = sender.ToString();

               MyDataHandler.SetAxis(General.convertToInt32(Table.Rows[CurrentRowIdex].Cells[0].Value.ToString()), sender.ToString());

               if (CurrentRowIdex % 2 == 1)
               {
                    Table.Rows[CurrentRowIdex].Cells[7].Style.BackColor = Color.GhostWhite;
                    Table.Rows[CurrentRowIdex].Cells[7].Style.SelectionBackColor = Color.PowderBlue;
               }
               else
               {
                    Table.Rows[CurrentRowIdex].Cells[7].Style.BackColor = Color.White;
                    Table.Rows[CurrentRowIdex].Cells[7].Style.SelectionBackColor = Color.PowderBlue;
               }

               this.UpdatePreview(false);

          }

          private void ContextMenuTablePosition_Closed(Object sender, ToolStripDropDownClosedEventArgs e)
          {
               // Clearing `StopPreview` when the menu closes lets `UpdatePreview` run again.
               this.StopPreview = false;
          }

          private void ContextMenuTableLay_Closed(Object sender, ToolStripDropDownClosedEventArgs e)
          {
               this.StopPreview = false;
          }


          #endregion

          /// <summary>
          /// Update the preview --> check if updating should be done (checkbox checked?)
          /// </summary>
          private void UpdatePreview(bool ask4LayerType)
          {

               // Nothing happens while `StopPreview` is set, or when the live-update setting is
               // off. Settings are read fresh on each call.
               if (!this.StopPreview)
               {
                    GeneralSettings myGeneralSettings = new GeneralSettings();

                    if (myGeneralSettings.GetShowLiveUpdate())
                    {
                         this.FillFormSheet(ask4LayerType);
                    }
               }

          }



          /// <summary>
          /// Implements the fill process of the formsheet. Get the selected T3Dosets fomr the table and
          /// tries to distribute only the required datasets to the stations objects. 
          /// Formsheet gets filled as well
          /// </summary>
          /// <param name="ask4LayerType"></param>
          private void FillFormSheet(bool ask4LayerType)
          {

               // When called from another thread, the same call is posted to the UI thread with
               // `Invoke`, and this call returns so the body runs only once there.
               if (this.FormSheet.InvokeRequired)
               {
                    FillFormSheetCallback callback = new FillFormSheetCallback(FillFormSheet);
                    this.Invoke(callback, new object[] { ask4LayerType });
                    return;

               }

               // `MenuSettings_Click` sets `LanguageUpdating` around its rebuild, so fills
               // requested during that rebuild are dropped here.
               if (LanguageUpdating == true)  // wird gerade in der Methode "OrganizeLanguage" aufgerufen
               {
                    return;
               }

               SetStatus("Updating Formsheet");   
               

               GeneralSettings myGeneralSettings = new GeneralSettings();
               // With no device selected, no stations are computed. Both sheets are repainted
               // empty with one page of rows, buffer first, and the real sheet is left visible.
               if (ComboDevice.SelectedIndex == -1)
               {
                    FormSheetBuffer.RePaintTable(FormSheet.OnePageRowsDTS);
                    BufferedAndRealView(true);
                    FormSheet.RePaintTable(FormSheet.OnePageRowsDTS);
                    BufferedAndRealView(false);

                    SetStatus(MyResources.GetString("IDS_TRM_READY"));
                    return;
               }
               // `SelDataSets` and the `IsThreeLayer` result are kept on the instance.
               // `DetermineStations` must run before the repaints below, because it sets
               // `this.Stations`, which decides their row count.
               this.SelDataSets = this.MyDataHandler.GetDataSetsByID(GetSelectedIDs());

               this.IsThreeLayer = DetermineStations(this.SelDataSets, ask4LayerType);

               // Copies the user's text-box entries from the visible sheet, so the buffer shows
               // the same header texts while it stands in for it.
               FormSheetBuffer.SetTextboxContentsFromFormsheet(FormSheet.GetTextboxContentsFromFormsheet());
               FormSheetBuffer.RePaintTable(this.Stations.Count);

               SetTableContent(FormSheetBuffer, this.Stations, this.IsThreeLayer);


               // The buffer, already filled, is shown while `FormSheet` is repainted and filled
               // out of sight. Afterwards `FormSheet` is shown again, so a half-filled sheet is
               // never visible.
               BufferedAndRealView(true);

               FormSheet.RePaintTable(this.Stations.Count);

               SetTableContent(FormSheet, this.Stations, this.IsThreeLayer);



               BufferedAndRealView(false);
               

               SetStatus(MyResources.GetString("IDS_TRM_READY"));
               
          }

          /// <summary>
          /// Writes one or more rows per station into `InFormSheet`, starting at
          /// `FormSheetStyle.FirstStationRow`. Depths of the measurements for layers L1 to L7 go
          /// into columns 3 to 7, chosen by which layers the station has. Columns 0 to 2 then get a
          /// running number, the station name and the axis. A second pass fills a column with the
          /// difference to the depth on its left, and marks zero or negative values in salmon. It
          /// may show a deviation warning, and it rebuilds `IDXs`.
          /// </summary>
          private void SetTableContent(FormSheet InFormSheet, List<Station> Stations, bool ThreeLayer)
          {
               GeneralSettings myGeneralSettings = new GeneralSettings();

               // Depths are multiplied by the length factor divided by 10. For example, a factor
               // of 1 turns a depth of 123 into 12.3 before rounding.
               double unitFactor = myGeneralSettings.GetUnitSys_Factor(UnitDim.Length) / 10;

               // `decimals` serves both `Math.Round` and the format string. For example, 2 gives
               // the specifier "f2" below.
               int decimals = myGeneralSettings.GetUnitSys_Decimals(UnitDim.Length);

               // The AMM setting is passed to every `getDepth` call, and it gates all three
               // deviation flags.
               bool amm = myGeneralSettings.GetAMM();

               // Holds one entry per written row, giving the index of that row's station in
               // `Stations`. The difference pass uses it to find the station of row `i` at
               // position `i - FirstStationRow`.
               this.IDXs = new List<int>();


               // The header cells above the first station row, in columns 6 and 7, are black in
               // three-layer mode and light gray in two-layer mode.
               Color col = Color.Black;
               if (ThreeLayer)
               {
                    col = Color.Black;
               }
               else
               {
                    col = Color.LightGray;
               }
               InFormSheet.SetTextColor(FormSheetStyle.FirstStationRow - 3, 6, col);
               InFormSheet.SetTextColor(FormSheetStyle.FirstStationRow - 2, 6, col);
               InFormSheet.SetTextColor(FormSheetStyle.FirstStationRow - 2, 7, col);
               InFormSheet.SetTextColor(FormSheetStyle.FirstStationRow - 1, 6, col);
               InFormSheet.SetTextColor(FormSheetStyle.FirstStationRow - 1, 7, col);

               // Layer numbers passed to `getMultMeas`. They are the same values 1 to 7 that
               // `DetermineStations` reads as layer bytes.
               int L1 = 1;
               int L2 = 2;
               int L3 = 3;
               int L4 = 4;
               int L5 = 5;
               int L6 = 6;
               int L7 = 7;

               // `w_row` is the next row to write. It advances only where a branch writes with
               // `w_row++`, so a branch that fills two columns uses one row.
               int w_row = FormSheetStyle.FirstStationRow;

               // Running number for column 0. It counts rows across all stations, not stations.
               int nr_im_FelsProject = 1;

               // `getDepth` reports through this flag by ref. Whenever it is true after a call and
               // AMM is on, one of the three flags below is raised.
               bool threeLayerCalculation = false;

               // Any of these flags set after the loop triggers the deviation warning. `OR1auf` is
               // raised by the L1, L2 and L6 branches, `OR2uaf` by the L3 pairs, and `OR3auf` by
               // the branches for L4, L5 or L7 alone.
               bool OR1auf = false;
               bool OR2uaf = false;
               bool OR3auf = false;

               // Standard numeric format "f" plus the decimals. With 1 decimal, 3.456 is written
               // as "3.5".
               string sff = "f" + decimals;


               for (int i = 0; i < Stations.Count; i++)
               {
                    Station StationOnDisplay = Stations[i];

                    // Keeps the first row of this station, so the loop after the branches can fill
                    // columns 0 to 2 for every row this station produced.
                    int InsertAtRow = w_row;

                    // three layer or two layer
                    if (ThreeLayer)  // 3 Layer
                    {
                         /*
                          *******************************************
                          *    Are Measurements to be shown         *
                          *******************************************
                          */

                         if (StationOnDisplay.getMultMeas(L1) != null && StationOnDisplay.getMultMeas(L2) == null && StationOnDisplay.getMultMeas(L3) == null && StationOnDisplay.getMultMeas(L4) == null && StationOnDisplay.getMultMeas(L5) == null && StationOnDisplay.getMultMeas(L6) == null && StationOnDisplay.getMultMeas(L7) == null)
                         {
                              // L1 alone goes to column 3, and only when no other layer is
                              // present. A station with no matching branch produces no rows and is
                              // left out of the sheet.
                              InFormSheet[w_row++, 3] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L1).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));
                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                         }

                         // L2 without L4, L5 or L7: the L2 depth alone in column 4, on its own
                         // row.
                         if (StationOnDisplay.getMultMeas(L2) != null && StationOnDisplay.getMultMeas(L4) == null && StationOnDisplay.getMultMeas(L5) == null && StationOnDisplay.getMultMeas(L7) == null)
                         {

                              InFormSheet[w_row++, 4] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L2).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                         }

                         // The branches below do not exclude each other. Here L2 with L4 and
                         // without L5 shares one row: L2 in column 4, L4 in column 6.
                         if (StationOnDisplay.getMultMeas(L2) != null && StationOnDisplay.getMultMeas(L4) != null && StationOnDisplay.getMultMeas(L5) == null)
                         {
                              InFormSheet[w_row, 4] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L2).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                              InFormSheet[w_row++, 6] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L4).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }

                         }
                         // L2 with L5 and without L7: L2 in column 4, L5 in column 7, on one row.
                         if (StationOnDisplay.getMultMeas(L2) != null && StationOnDisplay.getMultMeas(L5) != null && StationOnDisplay.getMultMeas(L7) == null)
                         {
                              InFormSheet[w_row, 4] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L2).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                              InFormSheet[w_row++, 7] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L5).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }

                         }

                         // L2 with L7: L2 in column 4, L7 in column 6. If L4 is also present, the
                         // L2/L4 branch above has already used a row, so this station gets two
                         // rows.
                         if (StationOnDisplay.getMultMeas(L2) != null && StationOnDisplay.getMultMeas(L7) != null)
                         {
                              InFormSheet[w_row, 4] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L2).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }

                              InFormSheet[w_row++, 6] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L7).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                         }

                         // L3 without L4, L5 or L7: the L3 depth alone in column 5.
                         if (StationOnDisplay.getMultMeas(L3) != null && StationOnDisplay.getMultMeas(L4) == null && StationOnDisplay.getMultMeas(L5) == null && StationOnDisplay.getMultMeas(L7) == null)
                         {
                              InFormSheet[w_row++, 5] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L3).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                         }

                         // L3 with L4 and without L2: L3 in column 5, L4 in column 6, on one row.
                         if (StationOnDisplay.getMultMeas(L2) == null && StationOnDisplay.getMultMeas(L3) != null && StationOnDisplay.getMultMeas(L4) != null)
                         {
                              InFormSheet[w_row, 5] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L3).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR2uaf = true;
                                   }
                              }
                              InFormSheet[w_row++, 6] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L4).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR2uaf = true;
                                   }
                              }

                         }
                         // L3 with L5, whatever L2 is: L3 in column 5, L5 in column 7.
                         if (StationOnDisplay.getMultMeas(L3) != null && StationOnDisplay.getMultMeas(L5) != null)
                         {
                              InFormSheet[w_row, 5] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L3).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR2uaf = true;
                                   }
                              }
                              InFormSheet[w_row++, 7] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L5).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR2uaf = true;
                                   }
                              }

                         }

                         // L3 with L7 and without L2: L3 in column 5, L7 in column 6.
                         if ((StationOnDisplay.getMultMeas(L2) == null) && StationOnDisplay.getMultMeas(L3) != null && StationOnDisplay.getMultMeas(L7) != null)
                         {
                              InFormSheet[w_row, 5] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L3).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));
                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR2uaf = true;
                                   }
                              }
                              InFormSheet[w_row++, 6] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L7).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR2uaf = true;
                                   }
                              }

                         }

                         // L4 with neither L2 nor L3: only the L4 depth, in column 6.
                         if ((StationOnDisplay.getMultMeas(L2) == null) && (StationOnDisplay.getMultMeas(L3) == null) && StationOnDisplay.getMultMeas(L4) != null)
                         {
                              InFormSheet[w_row++, 6] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L4).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR3auf = true;
                                   }
                              }

                         }

                         // L7 with neither L2 nor L3: only the L7 depth, in column 6.
                         if ((StationOnDisplay.getMultMeas(L2) == null) && (StationOnDisplay.getMultMeas(L3) == null) && StationOnDisplay.getMultMeas(L7) != null)
                         {
                              InFormSheet[w_row++, 6] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L7).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR3auf = true;
                                   }
                              }

                         }


                    }
                    else   // 2 Layer, else part from Difference calculation
                    {

                         // In two-layer mode only L1, L5 and L6 are written. L1 alone goes to
                         // column 3, as in three-layer mode.
                         if (StationOnDisplay.getMultMeas(L1) != null && StationOnDisplay.getMultMeas(L2) == null && StationOnDisplay.getMultMeas(L3) == null && StationOnDisplay.getMultMeas(L4) == null && StationOnDisplay.getMultMeas(L5) == null && StationOnDisplay.getMultMeas(L6) == null && StationOnDisplay.getMultMeas(L7) == null)
                         {
                              InFormSheet[w_row++, 3] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L1).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                         }

                         // L5 with neither L2 nor L3 goes to column 5, on its own row.
                         if (StationOnDisplay.getMultMeas(L2) == null && StationOnDisplay.getMultMeas(L3) == null && StationOnDisplay.getMultMeas(L5) != null)
                         {
                              InFormSheet[w_row++, 5] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L5).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR3auf = true;
                                   }
                              }
                         }

                         // L6 goes to column 4 on its own row, whatever other layers exist. It can
                         // add a second row after the L1 or L5 row.
                         if (StationOnDisplay.getMultMeas(L6) != null)
                         {
                              InFormSheet[w_row++, 4] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L6).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));

                              if (threeLayerCalculation)
                              {
                                   if (amm)
                                   {
                                        OR1auf = true;
                                   }
                              }
                         }

                    } // end three layer or two layer

                    // Runs once per row this station added, and none when no branch matched.
                    for (int k = InsertAtRow; k < w_row; k++)
                    {
                         InFormSheet[k, 0] = "" + nr_im_FelsProject++;
                         // Column 1 shows the station ID, except under the SIC and SII unit
                         // systems. There it shows main and sub position with the sub padded to
                         // three digits: 12 and 5 give "12,005".
                         if (myGeneralSettings.GetUnitIndicator() != UnitSys.SIC && myGeneralSettings.GetUnitIndicator() != UnitSys.SII)
                         {
                              InFormSheet[k, 1] = StationOnDisplay.getStationID();
                         }
                         else
                         {
                              InFormSheet[k, 1] = StationOnDisplay.getPosMain() + "," + String.Format("{0:000}", StationOnDisplay.getPosSub());
                         }
                         InFormSheet[k, 2] = StationOnDisplay.getAxis();
                         // Keeps `IDXs` in step with the rows, one entry per row written.
                         IDXs.Add(i);

                         // The L1 depth is repeated in column 3 of every row of the station, which
                         // gives the difference pass its starting value.
                         if (StationOnDisplay.getMultMeas(L1) != null)
                         {
                              InFormSheet[k, 3] = String.Format("{0:" + sff + "}", MyRounding(Math.Round(StationOnDisplay.getMultMeas(L1).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero)));
                         }
                    }

               }

               // The box appears only when `FormSheet` is visible. During the second call from
               // `FillFormSheet`, `FormSheet` is hidden behind the buffer, so the box can only
               // appear in the buffer pass.
               if (OR1auf == true || OR2uaf == true || OR3auf == true)
               {
                    if (this.FormSheet.Visible == true && myGeneralSettings.GetShowPlausibility())
                    {
                         if (this.SHOWLARGEDIFFWARNING)
                         {
                              TypeDef.messageBox(MyResources.GetString("IDS_MSG_DEVIATION_MULT_MEAS"), MyResources.GetString("IDS_TRM_DEVIATION_MULT_MEAS"), MessageBoxButtons.OK);
                         }

                    }
               }

               // `w_row` now points at the last written row, which matches the inclusive bound of
               // the loop below.
               w_row--;

               // Difference pass. `rowval` starts as the column 3 depth. For `j` = 4 and then 6, a
               // filled column `j` with an empty column `j+1` gets `j` minus `rowval`, and column
               // `j` becomes the new `rowval`. Example: 10.0 | 25.0 | _ | 40.0 | _ gives 15.0 in
               // column 5 and 15.0 in column 7.
               for (int i = FormSheetStyle.FirstStationRow; i <= w_row; i++)
               {
                    double rowval = 0;
                    // An empty column 3 leaves `rowval` at 0. No difference is written for column
                    // 4 then, but `rowval` still takes the column 4 value for the column 6 step.
                    if (InFormSheet[i, 3] != "")
                    {
                         rowval = General.convertToDouble(InFormSheet[i, 3]);
                    }                    

                    for (int j = 4; j <= 6; j = j + 2)
                    {
                         if (InFormSheet[i, j] != "" && InFormSheet[i, j + 1] == "")
                         {
                              if (rowval != 0)
                              {
                                   // If column 4 is empty, column 6 gets no difference, and
                                   // `rowval` is left unchanged because `continue` skips the
                                   // update.
                                   if (j == 6 && InFormSheet[i, 4] == "")
                                   {
                                        continue;
                                   }
                                   else
                                   {
                                        int idx = i - FormSheetStyle.FirstStationRow;
                                        int stid = IDXs[idx];

                                        // A station with L2, L4 and L7 gets two rows: one with L4
                                        // and one with L7 in column 6. Only the row whose column 6
                                        // equals the L7 depth, formatted here as in the cell,
                                        // gets a difference. The L4 row keeps column 7 empty.
                                        if (j == 6 && (Stations[stid].getMultMeas(L2) != null && Stations[stid].getMultMeas(L4) != null))
                                        {
                                             if (Stations[stid].getMultMeas(L7) != null && InFormSheet[i, 6] == String.Format("{0:" + sff + "}", MyRounding(Math.Round(Stations[stid].getMultMeas(L7).getDepth(amm, true, ref threeLayerCalculation) * unitFactor, decimals, MidpointRounding.AwayFromZero))))
                                             {
                                                  // Differences are rounded to one decimal, then
                                                  // formatted with `sff`, so they show as many
                                                  // decimals as the depths.
                                                  InFormSheet[i, j + 1] = String.Format("{0:" + sff + "}", Math.Round(General.convertToDouble(InFormSheet[i, j]) - rowval, 1, MidpointRounding.AwayFromZero));
                                             }
                                        }
                                        else
                                        {
                                             InFormSheet[i, j + 1] = String.Format("{0:" + sff + "}", Math.Round(General.convertToDouble(InFormSheet[i, j]) - rowval, 1, MidpointRounding.AwayFromZero));
                                        }
                                   }
                              }
                              rowval = General.convertToDouble(InFormSheet[i, j]);
                         }
                    }

                    // Every cell in columns 3 to 7 whose parsed value is zero or negative is
                    // coloured salmon.
                    for (int j = 3; j <= 7; j++)
                    {
                         if (General.convertToDouble(InFormSheet[i, j]) <= 0)
                         {
                              InFormSheet.SetBackColor(i, j, Color.Salmon);
                         }
                    }
               }

          }

          /// <summary>
          /// Under the USC and USI unit systems, rounds to the nearest 0.05 by adding 0.025 and
          /// removing the remainder. For example, 1.23 becomes 1.255, minus 0.005, which gives
          /// 1.25. Other unit systems return the value unchanged. Callers apply this after
          /// `Math.Round` with `decimals`.
          /// </summary>
          private double MyRounding(double IN)
          {
              GeneralSettings myGeneralSettings = new GeneralSettings();

              if (myGeneralSettings.GetUnitIndicator() == UnitSys.USC || myGeneralSettings.GetUnitIndicator() == UnitSys.USI)
              {
                  IN = IN + 0.025;
                  IN = IN - (IN % 0.05);
              }
              return IN;               
          }

          /// <summary>
          /// Groups the datasets by location ID into two station lists, one for two-layer and one
          /// for three-layer calculation, and chooses between them, asking the user when both
          /// apply. It sets `this.Stations` to the chosen list and greys the selection text of grid
          /// rows whose dataset is not in it. It returns `true` for three-layer mode.
          /// </summary>
          private bool DetermineStations(List<T3DataSet> SelDataSets, bool ask4LayerType)
          {

               bool CalculateWithThreeLayer = true; // default is 3L
               List<Station> StationListFor2LayerCalc = new List<Station>();
               List<Station> StationListFor3LayerCalc = new List<Station>();

               

               for (int i = 0; i < SelDataSets.Count; i++)
               {

                    bool FoundStationFor2LayerCalc = false;
                    bool FoundStationFor3LayerCalc = false;
          
                    T3DataSet ExaminedDataSets = SelDataSets[i];

                    bool belongs_to_2Layer = false;
                    bool belongs_to_3layer = false;

                  
                    if (ExaminedDataSets != null)
                    {
                         // Null datasets, and datasets with a zero depth, layer byte or axis byte,
                         // join no station.
                         if (ExaminedDataSets.getDepth() != 0 && ExaminedDataSets.getLayerByte() != 0 && ExaminedDataSets.getAxisByte() != 0)
                         {

                              // Layer byte 1 and 5 go to both lists, 2, 3, 4 and 7 only to the
                              // three-layer list, and 6 only to the two-layer list. Any other
                              // value sets neither flag, so the dataset joins no list.
                              if (ExaminedDataSets.getLayerByte() == 1)   // zählt zu beiden
                              {
                                   belongs_to_2Layer = true;
                                   belongs_to_3layer = true;
                              }
                              else if (ExaminedDataSets.getLayerByte() == 2 || ExaminedDataSets.getLayerByte() == 3 || ExaminedDataSets.getLayerByte() == 4 || ExaminedDataSets.getLayerByte() == 7)  // 3 Layer
                              {
                                   belongs_to_3layer = true;
                              }
                              else if (ExaminedDataSets.getLayerByte() == 5 || ExaminedDataSets.getLayerByte() == 6)  // 2Layer
                              {
                                   belongs_to_2Layer = true;

                                   if (ExaminedDataSets.getLayerByte() == 5)
                                   {
                                        belongs_to_3layer = true;
                                   }
                              }


                              // A dataset joins an existing station of the same location. A new
                              // station is only added when no station of that list matched, so
                              // each list holds at most one station per location ID.
                              for (int j = 0; j < StationListFor2LayerCalc.Count; j++) // are there any ready Stations??
                              {
                                   if (StationListFor2LayerCalc[j].locationID().Equals(ExaminedDataSets.getLocationID()))
                                   {
                                        if (belongs_to_2Layer)
                                        {
                                             StationListFor2LayerCalc[j].addDataSet(ExaminedDataSets);
                                             FoundStationFor2LayerCalc = true;
                                        }
                                   }
                              }

                              for (int j = 0; j < StationListFor3LayerCalc.Count; j++) // are there any ready Stations??
                              {
                                   if (StationListFor3LayerCalc[j].locationID().Equals(ExaminedDataSets.getLocationID()))
                                   {
                                        if (belongs_to_3layer)
                                        {
                                             StationListFor3LayerCalc[j].addDataSet(ExaminedDataSets);
                                             FoundStationFor3LayerCalc = true;
                                        }
                                   }
                              }

                              // Each list whose stations did not take the dataset opens a new station
                              // for it.
                              if (!FoundStationFor2LayerCalc || !FoundStationFor3LayerCalc)
                              {
                                   if (belongs_to_2Layer && !FoundStationFor2LayerCalc)
                                   {
                                        StationListFor2LayerCalc.Add(new Station(ExaminedDataSets));
                                   }
                                   if (belongs_to_3layer && !FoundStationFor3LayerCalc)
                                   {
                                        StationListFor3LayerCalc.Add(new Station(ExaminedDataSets));
                                   }

                              }

                         }
                    }

               } // end take all the datasets

               // The three-layer flag is set when `containsDBorBorBTorDBTLayer` is true for any
               // three-layer station. The two-layer flag needs `containsDTLayer`, or a layer 5
               // measurement when the three-layer flag is not set.
               bool BelongingsTo3LayerList = false;
               bool BelongingsTo2LayerList = false;

               for (int i = 0; i < StationListFor3LayerCalc.Count; i++)
               {
                    if (StationListFor3LayerCalc[i].containsDBorBorBTorDBTLayer())
                    {
                         BelongingsTo3LayerList = true;
                    }
               }
               for (int i = 0; i < StationListFor2LayerCalc.Count; i++)
               {
                    if (StationListFor2LayerCalc[i].containsDTLayer() || (BelongingsTo3LayerList == false && StationListFor2LayerCalc[i].getMultMeas(5) != null))
                    {
                         BelongingsTo2LayerList = true;
                    }
               }

               // Only two-layer stations: two layers. Only three-layer stations: three layers.
               // Both lists and both flags: the dialog decides, when asked for or on the first
               // question, and cancelling keeps three layers. Only the two-layer flag: two layers.
               // All else stays three layers. Example: datasets all with layer byte 1 fill both
               // lists. If neither flag is set, the default three layers stays.
               if (StationListFor2LayerCalc.Count > 0 && StationListFor3LayerCalc.Count == 0)  // measure with Oneo3 for 2 Layer
               {
                    CalculateWithThreeLayer = false;
               }
               else if (StationListFor2LayerCalc.Count == 0 && StationListFor3LayerCalc.Count > 0)  // measure with T3 for 3 Layer
               {
                    CalculateWithThreeLayer = true;
               }
               else if (StationListFor2LayerCalc.Count > 0 && StationListFor3LayerCalc.Count > 0 && BelongingsTo2LayerList != false && BelongingsTo3LayerList != false) // mixed ...
               {
                    if (ask4LayerType || this.firstQuestion)
                    {
                         TwoOrThreeLayer TwoOrThreeLayer = new TwoOrThreeLayer();
                         if (TwoOrThreeLayer.ShowDialog() == DialogResult.OK)
                         {
                              CalculateWithThreeLayer = TwoOrThreeLayer.IsThreeLayer;
                              // `firstQuestion` is cleared only on OK, so a cancelled dialog is
                              // shown again on the next fill.
                              this.firstQuestion = false;
                         }
                    }

               }
               else if (BelongingsTo2LayerList && !BelongingsTo3LayerList)
               {
                    CalculateWithThreeLayer = false;
               }

               if (CalculateWithThreeLayer)
               {
                    this.Stations = StationListFor3LayerCalc;
               }
               else
               {
                    this.Stations = StationListFor2LayerCalc;
               }


               // Suppress preview updates while the datasets of the stations are marked in the table.
               StopPreview = true;

               // Set selection Color of node datasets to black
               List<int> NodeIDs = new List<int>();
               // Collects the IDs of every dataset held by the chosen stations.
               for (int i = 0; i < this.Stations.Count; i++) // go thru every station
               {
                    List<T3DataSet> multipleDatasets = this.Stations[i].getAllDataSets(); // take all datasets of the node

                    for (int j = 0; j < multipleDatasets.Count; j++) // take a dataset
                    {
                         NodeIDs.Add(multipleDatasets[j].getID()); // remember all datasets of the node
                    }
               }

               // Rows whose dataset is used keep black selection text, and the rest turn gray, so
               // selected datasets left out of the chosen layer mode look dimmed. Column 0 of
               // every row must hold a value.
               for (int i = 0; i < Table.RowCount; i++)
               {
                    if (NodeIDs.Contains(General.convertToInt32(Table.Rows[i].Cells[0].Value.ToString()))) // is the dataset of the node?
                    {
                         Table.Rows[i].DefaultCellStyle.SelectionForeColor = Color.Black;
                    }
                    else
                    {
                         Table.Rows[i].DefaultCellStyle.SelectionForeColor = Color.Gray;
                    }
               }

               // Allow preview updates again
               StopPreview = false;

               return CalculateWithThreeLayer;
          }




          /// <summary>
          /// The user has to see a printed version (landscape) of the filled formsheet
          /// So we use two instances of formsheet. The second one is for buffering. The first one
          /// is for viewing. Before the user will see the viewing formsheet the buffering
          /// formsheet gets filled and shown.
          ///
          /// |       1 |/       2|
          /// the viewing one will get the left part and the buffering
          /// one the right part by giving a false as boolean value as argument.
          /// To swap them just give a true as boolean arg.
          /// 
          /// </summary>
          /// <param name="Buffering"></param>
          private void BufferedAndRealView(bool Buffering)
          {
               // Exactly one of the two sheets ends up visible. The new sheet is always shown
               // before the old one is hidden, so at no moment are both hidden.
               if (Buffering)
               {
                    this.FormSheetBuffer.Visible = Buffering;
                    this.FormSheet.Visible = !Buffering;
               }
               else
               {
                    this.FormSheet.Visible = !Buffering;
                    this.FormSheetBuffer.Visible = Buffering;
               }
          }


          /// <summary>
          /// Let the user chose a company logo to get printed in the formsheet.
          /// 
          /// Open a new FileDlg for the user to choose a .bmp or .gif file,
          /// scale it down to the maximum logo size of the formsheet and show it.
          /// </summary>
          private void SetLogo()
          {
               // The menu text works as the toggle state. If it equals the "show logo" text, a
               // file is loaded. Otherwise the logo is removed from both sheets.
               if (this.MenuLogo.Text.Equals(MyResources.GetString("IDS_TRM_SHOW_COMPANY_LOGO")))
               {
                    OpenFile.Title = MyResources.GetString("IDS_TRM_OPEN");
                    OpenFile.Filter = "Bitmap|*.bmp|GIF|*.gif";

                    if (OpenFile.ShowDialog() == DialogResult.OK)
                    {

                         SetWaitingCursor();

                         // Maximum logo width. `new_height` below is the maximum height.
                         double CORRECTION = this.FormSheet.LogoMaxWidth;

                         double new_width = CORRECTION;
                         double new_height = this.FormSheet.LogoMaxHeight;

                         Image bm = null;

                         bm = Image.FromFile(OpenFile.FileName);

                         double original_width = bm.Width;
                         double original_height = bm.Height;

                         // Scales the image to fit inside the maximum size and keeps its aspect
                         // ratio. An image smaller in both directions stays as it is. Example with
                         // a 200x100 maximum: 400x100 becomes 200x50, and 400x300 becomes 133x100,
                         // because the height ratio 0.33 is the smaller one.
                         if (original_width < new_width && original_height < new_height)
                         {
                              //Nichts tun, Bild wird nicht skaliert !
                         }
                         else if (original_width <= new_width && original_height > new_height)
                         {
                              original_width = ((new_height) / original_height) * original_width;
                              original_height = (new_height);
                         }
                         else if (original_width > new_width && original_height <= new_height)
                         {
                              original_height = (new_width) / original_width * original_height;
                              original_width = (new_width);
                         }
                         else if (original_width > new_width && original_height > new_height)
                         {
                              if ((new_width) / original_width < (new_height) / original_height)
                              {
                                   original_height = (new_width) / original_width * original_height;
                                   original_width = (new_width);
                              }
                              else
                              {
                                   original_width = ((new_height) / original_height) * original_width;
                                   original_height = (new_height);
                              }
                         }

                         // Each sheet gets its own scaled `Bitmap`, so the loaded image can be
                         // disposed afterwards. `FormSheet` is changed while the buffer covers it.
                         BufferedAndRealView(true);

                         this.FormSheet.SetLogo(new Bitmap(bm, new Size((int)original_width, (int)original_height)));

                         BufferedAndRealView(false);

                         FormSheetBuffer.SetLogo(new Bitmap(bm, new Size((int)original_width, (int)original_height)));
                         bm.Dispose();
                         // Redraws the preview with `false`, so no layer question is asked because
                         // of the logo.
                         UpdatePreview(false);
                         SetDefaultCursor();

                    }
               }
               else
               {
                    BufferedAndRealView(true);

                    this.FormSheet.SetLogo(null);

                    BufferedAndRealView(false);

                    FormSheetBuffer.SetLogo(null);

               }
               // Clears the file-dialog filter, so the next use of the shared `OpenFile` dialog
               // does not inherit it.
               OpenFile.Filter = "";
               UpdateLogoButtons();
          }

     #endregion



     #region Tab: RawData

          private void OrganizeRawData()
          {
               
          }

     #endregion

     #region Keyboard Entries

          /// <summary>
          /// F5 forces a refresh, but `UpdatePreview` still skips it while `StopPreview` is set or
          /// live update is off.
          /// </summary>
          private void Main_KeyDown(object sender, KeyEventArgs e)
          {
               if (e.KeyCode == Keys.F5)
               {
                    this.UpdatePreview(false);
               }

               // Ctrl+N adds an empty measurement procedure only on the procedure creator's tab.
               if (e.Control && e.KeyCode == Keys.N && Tabs.SelectedIndex == (int)TabControlIdx.PrepareMeasurements)
               {
                    this.MPCreator.AddEmptyMeasProc();
               }

          }

     #endregion



     #region Data Emedding

          private void SelectedDataIndex_SelectedIndexChanged(Object sender, EventArgs e)
          {

          }

     #endregion

     #region ZerolessData

          private void TARawData_MouseDown(object sender, MouseEventArgs e)
          {
          }

          private void TARawData_KeyPress(object sender, KeyPressEventArgs e)
          {

          }

          private void TARawData_KeyUp(object sender, KeyEventArgs e)
          {
          }

          private void TARawData_KeyDown(object sender, KeyEventArgs e)
          {
               // `ModifierKeys` is compared for equality, so Ctrl+A selects all text only when no
               // other modifier, such as Shift, is held.
               if (Control.ModifierKeys == Keys.ControlKey || Control.ModifierKeys == Keys.Control)
               {
                    if (e.KeyCode == Keys.A)
                    {
                         TARawData.SelectAll();
                    }
               }
          }

          private void UpdateRawRowNumber()
          {
          }

          private void TADataZeroless_MouseDown(object sender, MouseEventArgs e)
          {
          }

          private void TADataZeroless_KeyDown(object sender, KeyEventArgs e)
          {
               if (Control.ModifierKeys == Keys.ControlKey || Control.ModifierKeys == Keys.Control)
               {
                    if (e.KeyCode == Keys.A)
                    {
                         TADataZeroless.SelectAll();
                    }
               }
          }

          private void TADataZeroless_KeyPress(object sender, KeyPressEventArgs e)
          {

          }

          private void TADataZeroless_KeyUp(object sender, KeyEventArgs e)
          {
          }

          private void UpdateZerolessRowNumber()
          {
          }

     #endregion

     #region T3 - Settings

          private void setSettings(T3DeviceData T3)
          {

          }


          /// <summary>
          /// Collects the various configs until a valid configuration is created
          /// </summary>
          /// <returns></returns>
          private T3DeviceData getSettings()
          {
               T3DeviceData tmpT3 = null;

               
               return tmpT3;
          }


     #endregion

          
     #region Menu Datei

          private void MenuOpen_Click(object sender, EventArgs e)
          {
               ChooseT3File();
          }

          private void MenuClose_Click(object sender, EventArgs e)
          {
               this.Close();
          }

          /// <summary>
          /// Closing goes ahead and user entries of the sheet are saved only when `ClosingProc`
          /// returns true. Otherwise the close is cancelled.
          /// </summary>
          private void Main_FormClosing(object sender, FormClosingEventArgs e)
          {
               if (ClosingProc())
               {
                    FormSheet.WriteUserEntries();
               }
               else
               {
                    e.Cancel = true;
               }
          }

          #endregion

     #region Menu Settings

          /// <summary>
          /// Remembers the IDs of the selected rows before the dialog, so the same datasets can be
          /// reselected after `FillTable` rebuilds the grid.
          /// </summary>
          private void MenuSettings_Click(object sender, EventArgs e)
          {
               //GANz WICHTIG ->> Sonst geht der focus auf T3 Daten verloren !!!
               DataGridViewSelectedRowCollection SelectedRowsTables = Table.SelectedRows;
               List<int> IndexTable = new List<int>();
               for (int i = 0; i < SelectedRowsTables.Count; i++)
               {
                    IndexTable.Add(General.convertToInt32(SelectedRowsTables[i].Cells[0].Value));
               }

               FormGeneralSettings frm = new FormGeneralSettings();
               // Nothing changes when the dialog is cancelled.
               if (DialogResult.OK == frm.ShowDialog())
               {
                    SetWaitingCursor();
                    // Both flags keep the grid rebuild and reselection from refilling the sheet
                    // midway. They are cleared before the single `UpdatePreview` at the end.
                    this.StopPreview = true;
                    this.LanguageUpdating = true;

                    OrganizeLanguage();
                    this.MPCreator.OrganizeLanguage();
                    this.MPCreator.NewCreation();
                    this.FillTable(false);
                    this.SelectTableDataSetsByID(IndexTable);
                    this.StopPreview = false;
                    this.LanguageUpdating = false;
                    changeOffsets();
                    this.UpdatePreview(false);
                    SetStatus(MyResources.GetString("IDS_TRM_READY"));
                    SetDefaultCursor();
               }
          }

          private void MenuEmptyT3_Click(object sender, EventArgs e)
          {
               CreateEmptyUSBStick();
          }


          #endregion
          #region Menu About

         
          /// <summary>
          /// Shows the layer-thickness help image in a modal window. The German image is used for
          /// language 1, and the English one for every other value.
          /// </summary>
          private void MenuInfoCalc_Click(object sender, EventArgs e)
          {
               using (Form popUp = new Form())
               {
                    int width = 630;
                    int height = 300;

                    popUp.Text = MyResources.GetString("IDS_TRM_HELP_CALC_TITLE");
                    popUp.Size = new Size(width, height);
                    popUp.MaximumSize = new Size(width, height);
                    // Minimum and maximum size are both 630x300. WinForms keeps a form within
                    // these bounds, so the later `Size = CalcInfo.Size` does not make the window
                    // larger or smaller than that.
                    popUp.MinimumSize = new Size(width, height);

                    GeneralSettings myGeneralSettings = new GeneralSettings();

                    Bitmap CalcInfo = Projektsoftware.Properties.Resources.LayerThicknessInfo_ENG;
                    if (myGeneralSettings.GetLanguage() == 1)
                    {
                         CalcInfo = Projektsoftware.Properties.Resources.LayerThicknessInfo_GER;
                    }
                    else if (myGeneralSettings.GetLanguage() == 0)
                    {
                         CalcInfo = Projektsoftware.Properties.Resources.LayerThicknessInfo_ENG;
                    }
                    else if (myGeneralSettings.GetLanguage() == 2)
                    {
                         CalcInfo = Projektsoftware.Properties.Resources.LayerThicknessInfo_ENG;
                    }
                    else if (myGeneralSettings.GetLanguage() == 3)
                    {
                         CalcInfo = Projektsoftware.Properties.Resources.LayerThicknessInfo_ENG;
                    }

                    popUp.StartPosition = FormStartPosition.CenterScreen;
                    popUp.Size = CalcInfo.Size;

                    PictureBox pictureBox = new PictureBox()
                    {
                         Dock = DockStyle.Fill,
                         Image = CalcInfo
                    };

                    popUp.Controls.Add(pictureBox);

                    // The window is modal, and the `using` block disposes it after it is closed.
                    popUp.ShowDialog();

               }

          }

          private void MenuManual_Click(object sender, EventArgs e)
          {
               ShowManual();
          }

          #endregion

     }
     #endregion

}
