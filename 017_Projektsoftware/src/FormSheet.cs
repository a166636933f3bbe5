/*
 * Builds an editable inspection form on a SmartTableControl and exports it to Excel, PDF or a
 * printer through Excel COM automation. RePaintTable lays out rows, merged label areas and station
 * rows from a FormSheetStyle. ResizeTable turns the style widths into pixel column widths and the
 * group widths in ColWidth, and ResizeTextBoxes uses those widths to place twenty TextBoxes, two
 * check boxes and a logo picture over the grid. Resizing the control or the table, changing the
 * zoom and writing a cell all re-run that sizing chain through the Resize handlers. ExcelOut
 * copies layout, pictures and text into a hidden Excel instance and appends caller strings to
 * chosen merged cells; CreatePDF and CreateExcel build on the file it saves.
 */
using System;
using System.IO;

namespace Projektsoftware
{
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Globalization;
    using System.Reflection;
    using System.Resources;
    using System.Runtime.InteropServices;
    using System.Text.RegularExpressions;
    using System.Threading;
    using System.Windows.Forms;
    using SelfMadeControls;
    using Excel = Microsoft.Office.Interop.Excel;

    public partial class FormSheet : UserControl
    {
        /// <summary>
        /// Minimum number of station rows: RePaintTable raises any smaller count to this value, so
        /// even RePaintTable(0) builds ten station rows. The field is public and static, so a
        /// change affects every instance at its next repaint.
        /// </summary>
        public static int OnePageRowsDTS = 10;

        #region Definition Events
//DALVITIX ///Ereignis B_SmartTable_MouseEnter
//DALVITIX_BEGIN
        public event DALVITIX_SCAN_TX_Lib.Events.CellMouseEnterEventHandler MyCellMouseEnter;
//DALVITIX_END
//DALVITIX ///Ereignis B_SmartTable_MouseLeave
//DALVITIX_BEGIN
        public event DALVITIX_SCAN_TX_Lib.Events.CellMouseLeaveEventHandler MyCellMouseLeave;
//DALVITIX_END
//DALVITIX ///Eventart B_SmartTable_MouseClick
//DALVITIX_BEGIN
        public event DALVITIX_SCAN_TX_Lib.Events.CellMouseLeftClickEventHandler MyCellLeftMouseClick;
//DALVITIX_END

#endregion Definition Events

#region Properties

//DALVITIX ///<summary>
//DALVITIX ///Gibt den Inhalt einer Zelle oder setzt den Inhalt einer Zelle der aktuell angezeigten Tabelle [GET/SET]
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        public string this[int iRow, int iCol]
        {
            get => SmartTable.GetCellContent(iRow, iCol);
            set
            {
                // Every written cell is centred first. Columns other than 0 and 2 are then
                // switched to right alignment, so values in column 1, column 3 and the layer
                // columns line up on the right.
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, iRow, iCol);
                if (iCol != 2 && iCol != 0)
                {
                    SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleRight, iRow, iCol);
                }
                SmartTable[iRow, iCol] = value;
                // After each write the table is resized to the zoomed base width plus GetOffset,
                // and to the height of all rows. The size change raises SmartTable_Resize, which
                // re-runs ResizeTable and moves the text boxes, so writing many cells repeats that
                // work once per cell.
                this.SmartTable.Size = new System.Drawing.Size(DALVITIX_FUNCTIONS.General.convertToInt32(this.zoom * this.GetTableGroundWidth()) + this.GetOffset(), this.GetSmartTableHeight(0, this.GetRowCount()));
            }
        }//DALVITIX_END

        //DALVITIX ///<summary>
        //DALVITIX ///Zoomfaktor der Tabelle in Prozent [GET/SET]
        //DALVITIX ///</summary>
        //DALVITIX_BEGIN
        public string Zoom
        {
            get
            {
                // Truncates to a whole percent: a zoom of 1.25 gives "125%" and 0.333 gives "33%".
                return ((int)(zoom * 100)).ToString() + "%";
            }
            set
            {
                // Drops the last character, expected to be the percent sign, and divides by 100,
                // so "150%" becomes 1.5. An empty string makes Substring fail with a negative
                // length, and a null value throws before zoom changes.
                zoom = DALVITIX_FUNCTIONS.General.convertToDouble(value.Substring(0, value.Length - 1)) / 100;
                // Only the control width follows the zoom (1.5 × TableWidth in the example). The
                // new size raises FormSheet_Resize, which resizes the table; the table's own
                // Resize event then updates the columns and the text boxes.
                this.Size = new System.Drawing.Size(DALVITIX_FUNCTIONS.General.convertToInt32(zoom * GetTableGroundWidth()), this.Height);
            }

        }//DALVITIX_END

#endregion Properties

#region Definition private constants

        /// <summary>
        /// Font family shared by the text boxes and check boxes that Init creates over the table.
        /// </summary>
        private string MyFont = "Tahoma";
        /// <summary>
        /// One font size per text box, in the same order as TextBoxes: entries 0 to 11 are 9.75 pt
        /// and entries 12 to 19 are 8 pt. The array length sets how many boxes Init creates, so it
        /// must stay in step with MyTextBoxSize and with every fixed TextBoxes index used in this
        /// class.
        /// </summary>
        private float[] MyFontSize = new float[]{ 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 9.75f, 8f, 8f, 8f, 8f, 8f, 8f, 8f, 8f };
        /// <summary>
        /// Initial width and height in pixels for each text box, one row per MyFontSize entry.
        /// ResizeTextBoxes later replaces every width, and also the height (15) of boxes 12 to 19,
        /// so only the heights of boxes 0 to 11 keep these values.
        /// </summary>
        private int[,] MyTextBoxSize = new int[, ] { { 200, 16 }, { 200, 16 }, { 200, 16 }, { 200, 16 }, { 200, 16 }, { 200, 16 }, { 150, 16 }, { 150, 16 }, { 150, 16 }, { 150, 16 }, { 445, 16 }, { 445, 16 }, { 200, 13 }, { 200, 13 }, { 200, 13 }, { 200, 13 }, { 200, 13 }, { 200, 13 }, { 200, 13 }, { 200, 13 } };

#endregion Definition private constants

#region Definition public constants
        /// <summary>
        /// Initial size of the logo picture box; SetLogo and ResizeTextBoxes replace it later.
        /// </summary>
        public int LogoMaxWidth = 200;
        public int LogoMaxHeight = 61;
#endregion Definition public constants

#region Definition of constructors and destructors

//MTM///<summary>
//DALVITIX ///Konstruktor
//MTM///</summary>
//DALVITIX_BEGIN
        public FormSheet()
        {
            // InitializeComponent must run first, because Init adds its controls to the SmartTable
            // that InitializeComponent creates.
            InitializeComponent();
            Init();
        }
//DALVITIX_END

#endregion Definition of constructors and destructors

#region Definition private member variables private Integers private int32;

        private int StationCount = OnePageRowsDTS;
        /// <summary>
        /// Zoom factor, where 1 means 100 %. It scales the column widths and the table width.
        /// </summary>
        private double zoom = 1;
        /// <summary>
        /// Holds column widths, row heights, labels, merge tables and page format. RePaintTable
        /// replaces it with a new instance on every repaint.
        /// </summary>
        private FormSheetStyle Style;
        private ResourceManager MyResources;
        /// <summary>
        /// The twenty boxes, indexed like MyFontSize. Several methods use fixed indices: 12 gets a
        /// resource text, 15 the last-service date, 19 today's date, and 0 to 11 and 16 to 18 are
        /// the user entries.
        /// </summary>
        private List<TextBox> TextBoxes;
        /// <summary>
        /// Strings appended to merged cells during export. ExcelOut, CreatePDF and CreateExcel
        /// store the caller's list here, and SetExcelContentAndFormatting2 reads it by index, so it
        /// has to be set before that method runs.
        /// </summary>
        private List<string> TextBoxesContent;
        private FontStyle MyFontStyle;
        /// <summary>
        /// Yes/No pair kept opposite by their CheckedChanged handlers. Their state is returned as
        /// the last entry of GetTextboxContentsFromFormsheet.
        /// </summary>
        private CheckBox CBYes;
        private CheckBox CBNo;
        /// <summary>
        /// Picture placed over the last-column header area; it stays hidden until SetLogo receives
        /// an image.
        /// </summary>
        private PictureBox Logo;
        /// <summary>
        /// Merge table in use: Style.MergCellsLogo while a logo is shown, otherwise
        /// Style.MergCells. Each row is firstRow, firstCol, lastRow, lastCol, and the entry order
        /// matters: entry 1 is the logo area, and the last three entries are moved below the
        /// station rows.
        /// </summary>
        private int[,] MyMergeCells;

#endregion Definition private member variables private Integers private int32;

#region Definition public functions

//DALVITIX ///<summary>
//DALVITIX ///Textfarbe für einzelne Zellen setzen
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        public void SetTextColor(int InRow, int InCol, Color InColor)
        {
            // Colour for a single cell. SetExcelContentAndFormatting2 exports it only where it
            // differs from the control's ForeColor.
            SmartTable.SetCellTxtColor(InRow, InCol, InColor);
        }
//DALVITIX_END

//DALVITIX ///<summary>
//DALVITIX ///Zellenhintergrundfarbe einzeln setzen
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        public void SetBackColor(int InRow, int InCol, Color InColor)
        {
            // Exported to Excel only where it differs from the table control's BackColor.
            SmartTable.SetCellBkgColor(InRow, InCol, InColor);
        }
//DALVITIX_END

#endregion Definition public functions

#region Definition private functions

//DALVITIX ///<summary>
//DALVITIX ///Initialiserung
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        private void Init()
        {
            // Looks up localized texts such as the Yes/No captions and the layer names by key from
            // the project's Resources.
            this.MyResources = new global::System.Resources.ResourceManager("Projektsoftware.Properties.Resources", typeof(global::Projektsoftware.Properties.Resources).Assembly);

            // A style must exist before the first RePaintTable, which reads merge tables and sizes
            // from it.
            this.Style = new FormSheetStyle();

            // These values replace some of the colours set in InitializeComponent, for example a
            // blue header background and a white selection colour.
            this.SmartTable.BkgColor = Color.White;
            this.SmartTable.CaptionBkgColor = Color.Black;
            this.SmartTable.GridColor = Color.Black;
            this.SmartTable.HeaderBkgColor = System.Drawing.Color.Blue;
            this.SmartTable.HeaderTxtColor = Color.Black;
            this.SmartTable.SelectionColor = Color.White;
            this.SmartTable.TxtColor = System.Drawing.Color.Black;

            TextBoxes = new List<TextBox>();
            // Creates one box per font-size entry, twenty in all. Each box becomes a child of the
            // table and is raised with BringToFront, so the boxes lie over the merged label areas
            // rather than inside cells.
            for (int i = 0; i < MyFontSize.GetLength(0); i++)
            {
                TextBox TB = new TextBox();
                TextBoxes.Add(TB);
                TextBoxes[i].Font = new Font(MyFont, MyFontSize[i], this.MyFontStyle);
                TextBoxes[i].Size = new Size(MyTextBoxSize[i, 0], MyTextBoxSize[i, 1]);
                TextBoxes[i].BackColor = System.Drawing.SystemColors.ActiveBorder;
                TextBoxes[i].BorderStyle = BorderStyle.None;
                this.SmartTable.Controls.Add(TextBoxes[i]);
                TextBoxes[i].BringToFront();
            }

            CBYes = new CheckBox();
            // Both check boxes use the last font size, 8 pt.
            CBYes.Font = new Font(MyFont, MyFontSize[MyFontSize.GetLength(0) - 1], this.MyFontStyle);
            CBYes.Text = MyResources.GetString("IDS_TRM_YES");
            CBYes.AutoSize = true;
            // Each handler sets the other box to the opposite state.
            CBYes.CheckedChanged += new EventHandler(CBYes_CheckedChanged);
            SmartTable.Controls.Add(CBYes);
            CBYes.BringToFront();

            CBNo = new CheckBox();
            CBNo.Font = new Font(MyFont, MyFontSize[MyFontSize.GetLength(0) - 1], this.MyFontStyle);
            CBNo.Text = MyResources.GetString("IDS_TRM_NO");
            CBNo.AutoSize = true;
            CBNo.CheckedChanged += new EventHandler(CBNo_CheckedChanged);
            SmartTable.Controls.Add(CBNo);
            CBNo.BringToFront();

            this.Logo = new System.Windows.Forms.PictureBox();
            // Hidden and without an image until SetLogo is called.
            this.Logo.Visible = false;
            this.Logo.BackColor = System.Drawing.Color.White;
            this.Logo.Size = new Size(LogoMaxWidth, LogoMaxHeight);
            this.Logo.SizeMode = PictureBoxSizeMode.CenterImage;
            this.SmartTable.Controls.Add(this.Logo);
            this.Logo.BringToFront();

            this.ScrollpanelStatic.Location = new System.Drawing.Point(0, 0);
            this.SmartTable.Location = new System.Drawing.Point(0, 0);

            // A count of 0 is raised to OnePageRowsDTS, so the first layout has the minimum number
            // of station rows.
            RePaintTable(0);
        }
//DALVITIX_END

//DALVITIX ///<summary>
//DALVITIX ///Überwachung Änderung Fenstersize
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        private void FormSheet_Resize(object sender, EventArgs e)
        {
            // Breite und Höhe des TabllenObjectes setzen
            this.SmartTable.Size = new System.Drawing.Size(DALVITIX_FUNCTIONS.General.convertToInt32(this.zoom * this.GetTableGroundWidth()) + this.GetOffset(), this.GetSmartTableHeight(0, this.GetRowCount()));
        }
//DALVITIX_END

#endregion Definition private functions

        private int[] ColsUnZoomed;
        /// <summary>
        /// Group widths in pixels, computed by ResizeTable and used by ResizeTextBoxes to place the
        /// boxes. Entries 0 and 1 span the two left header blocks, 2 the last column, 3 and 4 the
        /// two footer halves, and 5 the whole table.
        /// </summary>
        public int[] ColWidth;
        /// <summary>
        /// Selects the merge table and the logo-dependent box offsets. It is set through
        /// SetShowLogo, which SetLogo calls.
        /// </summary>
        private bool ShowLogo;


        //==============================================================================
        // private void ResizeTable()
        //==============================================================================
        private void ResizeTable()
        {
            // Example with zoom 1, GetOffset 0 and Style.ColWidth of {100, 50, 200}: ColWidth[0] =
            // 100 + 3×50 = 250, ColWidth[1] = 4×50 = 200, ColWidth[3] = 100 + 5×50 = 350.
            // ColWidth[4] starts at 2×50 = 100 and becomes 300 once ColWidth[2] = 200 is added.
            // The (int) casts truncate each zoomed width before it is multiplied.
            ColWidth = new int[6];
            ColWidth[0] = (int)(this.zoom * Style.ColWidth[0]) + 3 * (int)(this.zoom * Style.ColWidth[1]);
            ColWidth[1] = 4 * (int)(this.zoom * Style.ColWidth[1]);
            // Half of GetOffset is added here, so the left footer group loses half of the offset
            // when the table is taller than the control.
            ColWidth[3] = DALVITIX_FUNCTIONS.General.convertToInt32(this.zoom * Style.ColWidth[0]) + 5 * DALVITIX_FUNCTIONS.General.convertToInt32(this.zoom * Style.ColWidth[1]) + DALVITIX_FUNCTIONS.General.convertToInt32(this.GetOffset() / 2.0);
            ColWidth[4] = 2 * DALVITIX_FUNCTIONS.General.convertToInt32(this.zoom * Style.ColWidth[1]);

            // Column 0 uses Style.ColWidth[0]. Columns 1 to 3 and the Style.ColCount layer columns
            // from 4 on use Style.ColWidth[1], and FormSheetStyle.LastCol uses Style.ColWidth[2].
            // SmartTable.ColCount must already be set; RePaintTable sets it just before calling
            // this method.
            this.SmartTable.SetColumnWidth(0, (float)(int)(this.zoom * Style.ColWidth[0]), CellSizeUnit.DistancePixels);
            this.SmartTable.SetColumnWidth(1, (float)(int)(this.zoom * Style.ColWidth[1]), CellSizeUnit.DistancePixels);
            this.SmartTable.SetColumnWidth(2, (float)(int)(this.zoom * Style.ColWidth[1]), CellSizeUnit.DistancePixels);
            this.SmartTable.SetColumnWidth(3, (float)(int)(this.zoom * Style.ColWidth[1]), CellSizeUnit.DistancePixels);

            for (int i = 0; i < Style.ColCount; i++)
            {
                SmartTable.SetColumnWidth(4 + i, (float)(int)(this.zoom * Style.ColWidth[1]), CellSizeUnit.DistancePixels);
            }
            SmartTable.SetColumnWidth(FormSheetStyle.LastCol, (float)(int)(this.zoom * Style.ColWidth[2]), CellSizeUnit.DistancePixels);

            // Computed after the column loop so that it can then be added to the right-hand footer
            // group.
            ColWidth[2] = DALVITIX_FUNCTIONS.General.convertToInt32(this.zoom * Style.ColWidth[2]) + this.GetOffset();
            ColWidth[4] += ColWidth[2];

            // Full zoomed table width; the long boxes 10 and 11 are sized from it.
            ColWidth[5] = DALVITIX_FUNCTIONS.General.convertToInt32(this.zoom * Style.TableWidth) + this.GetOffset();

            // Box positions depend on every ColWidth entry, so they are updated last.
            ResizeTextBoxes();
        }
//==============================================================================
// void RePaintTable(int StationCount)
//==============================================================================
        public void RePaintTable(int StationCount)
        {

            #region Initialize
            // Chooses the merge layout before anything is laid out. Only the logo layout merges
            // the logo area at entry 1.
            if (ShowLogo == true)
            {
                MyMergeCells = Style.MergCellsLogo;
            }
            else
            {
                MyMergeCells = Style.MergCells;
            }
            
            GeneralSettings MyGeneralPenSettings = new GeneralSettings();
            string MyUnitDim = "";
            string MyUnitAmp = "";
            float MyRatio = 1;
            string MyMode = "";
            int MyCrClRatio = 0;
            // Only the unit strings are used. Amp1 gives the length unit written in row 13 under
            // the layer columns and in column 3; Amp2 gives the unit for column 1. The other out
            // values of both calls share the same variables.
            MyGeneralPenSettings.GetUnitParams(DALVITIX_SCAN_TX_Lib.UnitDim.Amp1, ref MyUnitDim, ref MyRatio, ref MyMode, ref MyCrClRatio);
            MyGeneralPenSettings.GetUnitParams(DALVITIX_SCAN_TX_Lib.UnitDim.Amp2, ref MyUnitAmp, ref MyRatio, ref MyMode, ref MyCrClRatio);

            // Ordinal names indexed from 0. Index 0 labels the base layer in column 3, and indices
            // 1 to 4 label the layer column pairs, so at most four pairs can be named.
            string[] MyLayerName = new string[] { 
            MyResources.GetString("IDS_TRM_FIRST"),
            MyResources.GetString("IDS_TRM_SECOND"),
            MyResources.GetString("IDS_TRM_THIRD"),
            MyResources.GetString("IDS_TRM_FOURTH"),
            MyResources.GetString("IDS_TRM_FIFTH") };
            #endregion Initialize

            // A new style replaces any earlier one, and the table cells are then deleted and
            // rebuilt. SetLogo therefore causes a full rebuild of the grid.
            this.Style = new FormSheetStyle();
            // Clamping example: RePaintTable(3) builds 10 station rows, and RePaintTable(25)
            // builds 25.
            if (StationCount < OnePageRowsDTS)
            {
                StationCount = OnePageRowsDTS;
            }
            this.StationCount = StationCount;

            this.SmartTable.DeleteAllCells();

            // Base pixel widths for ResizeColumns, one for each of the first nine columns:
            // Style.ColWidth[0], then seven times Style.ColWidth[1], then Style.ColWidth[2].
            this.ColsUnZoomed = new int[] { Style.ColWidth[0], Style.ColWidth[1], Style.ColWidth[1], Style.ColWidth[1], Style.ColWidth[1], Style.ColWidth[1], Style.ColWidth[1], Style.ColWidth[1], Style.ColWidth[2] };

            // Allgemeine Tabelleneinstellungen
            this.SmartTable.SetPageFormatAndOrientation(PagePorperties.Format.A4, this.Style.PageFormat);
            // Zeilen und Spalten festlegen
            this.SmartTable.RowCount = 19 + this.StationCount;
            // Rows are: title row 0, header rows 1 to 7, rows 8 to 13 for column numbers, layer
            // labels and units, StationCount station rows from row 14, and five further rows. With
            // 10 stations RowCount is 29, and rows 25 to 28 are the shorter last four. Columns are
            // 4 fixed columns, Style.ColCount layer columns and one last column.
            this.SmartTable.ColCount = 5 + this.Style.ColCount;
            // Must come after the column count is set, so that SetColumnWidth addresses columns
            // that exist.
            this.ResizeTable();
            //================================
            // Erste Zeile dalvitix Überschrift
            //================================
            this.SmartTable.SetRowHeight(0, this.Style.RowHeight[0], CellSizeUnit.DistancePixels);
            //================================
            // Headerinformationen
            //================================
            for (int R = 1; R < 8; R++)
            {
                this.SmartTable.SetRowHeight(R, this.Style.RowHeight[1], CellSizeUnit.DistancePixels);
            }
            //================================
            // Messpunkte
            //================================
            for (int R = 8; R < this.SmartTable.RowCount - 4; R++)
            {
                // Row heights: index 0 for the title, index 1 for rows 1 to 7, and index 2 from
                // row 8 up to the last four rows, which are 2 pixels lower.
                this.SmartTable.SetRowHeight(R, this.Style.RowHeight[2], CellSizeUnit.DistancePixels);
            }
            //================================
            // letzte Zeilen
            //================================
            for (int R = SmartTable.RowCount - 4; R < SmartTable.RowCount; R++)
            {
                this.SmartTable.SetRowHeight(R, this.Style.RowHeight[2] - 2, CellSizeUnit.DistancePixels);
            }
            //================================
            // Allgemeine Zellen mergen
            //================================
            for (int i = 0; i < MyMergeCells.GetLength(0); i++)
            {
                // Entry 1 is the logo area. Without a logo it is not merged, and those cells stay
                // separate.
                if (ShowLogo == false && i == 1)
                {
                    continue;
                }
                int FirstRow = MyMergeCells[i, 0];
                int FirstCol = MyMergeCells[i, 1];
                int LastRow = MyMergeCells[i, 2];
                int LastCol = MyMergeCells[i, 3];

                // The last three entries describe the footer. Their rows are pushed down by
                // StationCount, so with ten stations an entry at row r lands on row r + 10.
                if (i >= (MyMergeCells.GetLength(0) - 3))
                {
                    FirstRow += StationCount;
                    LastRow += StationCount;
                }
                SmartTable.MergeCells(FirstRow, FirstCol, LastRow, LastCol);
                // Alignment, label and font for entry i come from Style arrays at the same index,
                // so Alignment, Labels and FontStyle need at least as many entries as the merge
                // table.
                SmartTable.SetCellContentAlignment(Style.Alignment[i], FirstRow, FirstCol);
                SmartTable[FirstRow, FirstCol] = Style.Labels[i];
                SmartTable.SetMergeAreaTxtFont(FirstRow, FirstCol, LastRow, LastCol, Style.FontStyle[i]);
            }

            //================================
            // Schicht- und Prüfkopfinfos mergen
            //================================
            for (int i = 0; i < (Style.ColCount / 2); i++)
            {
                // Each pass handles the layer column pair 4+2i and 5+2i. For i = 0 it uses columns
                // 4 and 5, numbers them "5" and "6" in row 8, writes the measurement and thickness
                // captions in row 12 and the length unit in row 13, and merges row 11 across the
                // pair for the layer name. Style.ColCount / 2 must not exceed 4, because
                // MyLayerName[i + 1] only has indices up to 4.
                int FirstMergeRow = 11;
                int FirstMergeCol = 4 + 2 * i;
                int LastMergeRow = 11;
                int LastMergeCol = 4 + 2 * i + 1;
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 8, FirstMergeCol);    //MessPunkt 1
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 8, LastMergeCol);     //MessPunkt 2

                // The numbering continues the 1 to 4 of the fixed columns: each header is the
                // 0-based column index plus 1.
                SmartTable[8, FirstMergeCol] = "" + LastMergeCol;
                SmartTable[8, LastMergeCol] = "" + (LastMergeCol + 1);

                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, FirstMergeRow + 1, FirstMergeCol);
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, FirstMergeRow + 1, LastMergeCol);
                SmartTable[FirstMergeRow + 1, FirstMergeCol] = MyResources.GetString("IDS_TRM_MEAS");    //"Messschicht:"
                SmartTable[FirstMergeRow + 1, LastMergeCol] = MyResources.GetString("IDS_TRM_THICKNESS");//"Dicke:"

                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, FirstMergeRow + 2, FirstMergeCol);
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, FirstMergeRow + 2, LastMergeCol);
                SmartTable[FirstMergeRow + 2, FirstMergeCol] = MyUnitDim;
                SmartTable[FirstMergeRow + 2, LastMergeCol] = MyUnitDim;

                // The layer name is written after merging, into the anchor cell of the merged
                // pair.
                SmartTable.MergeCells(FirstMergeRow, FirstMergeCol, LastMergeRow, LastMergeCol);
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, FirstMergeRow, FirstMergeCol);
                SmartTable[FirstMergeRow, FirstMergeCol] = MyLayerName[i + 1] + " " + MyResources.GetString("IDS_TRM_LAYER");//"Layer";
            }

            //================================
            // LayerInformationen mergen
            //================================
            int UpperCol = 1;
            // The "Number:" label in the last column moves one row down when the logo layout is
            // active.
            if (ShowLogo == true)
            {
                UpperCol = 2;
            }
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleLeft, UpperCol, FormSheetStyle.LastCol);
            SmartTable[UpperCol, FormSheetStyle.LastCol] = MyResources.GetString("IDS_TRM_NUMBER") + ":";
            for (int Col = 0; Col < 4; Col++)
            {
                // Kanal und dB-Wert
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 8, Col);
                // Fixed columns 0 to 3 are numbered 1 to 4 in row 8.
                SmartTable[8, Col] = "" + (Col + 1);
            }
            // Rechte Seite unter Schicht
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 11, 3);
            SmartTable[11, 3] = MyLayerName[0] + " " + MyResources.GetString("IDS_TRM_LAYER");//"Layer";
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 12, 3);
            SmartTable[12, 3] = MyResources.GetString("IDS_TRM_THICKNESS");
            // Rechte Seite unter Einheit: mm/us
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 13, 0);
            SmartTable[13, 0] = "-";
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 13, 1);
            SmartTable[13, 1] = MyUnitAmp;
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 13, 2);
            SmartTable[13, 2] = "-";
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 13, 3);
            SmartTable[13, 3] = MyUnitDim;

            //================================
            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 8, FormSheetStyle.LastCol);
            // The last column also shows its index plus 1.
            SmartTable[8, FormSheetStyle.LastCol] = "" + (FormSheetStyle.LastCol + 1);

            SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 13, FormSheetStyle.LastCol);
            SmartTable[13, FormSheetStyle.LastCol] = "-";

            //================================
            // Messreihe
            //================================
            for (int R = 0; R < StationCount; R++)
            {
                // Station rows start at table row 14. Column 0 is grey and numbered from 1, and
                // the last column is made writable so comments can be entered there.
                SmartTable.SetCellBkgColor(14 + R, 0, Color.Gray);
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 14 + R, 0);
                SmartTable[14 + R, 0] = "" + (R + 1);
                SmartTable.SetCellReadOnlyState(false, 14 + R, FormSheetStyle.LastCol);
            }

            //================================
            // Yes/No-Knopf
            //================================
            CBYes.Text = MyResources.GetString("IDS_TRM_YES");
            // Captions are read from the resources again on every repaint.
            CBNo.Text = MyResources.GetString("IDS_TRM_NO");

            //================================
            // Firmenadresse
            //================================
            TextBoxes[12].Text = MyResources.GetString("IDS_TRM_DALVITIX_SCAN_T3");
            //================================
            // Datum
            //================================
            TextBoxes[19].Text = System.DateTime.Now.ToString("dd.MM.yyyy");
        }//EndOf void RePaintTable()

        /// <summary>
        /// Reads one comment per station from the last column, starting at
        /// FormSheetStyle.FirstStationRow. StationCount is the caller's value and is not clamped
        /// here, so it must stay within the station rows that were built.
        /// </summary>
        public List<string> GetComments(int StationCount)
        {
            List<string> Comments = new List<string>();
            for (int R = FormSheetStyle.FirstStationRow; R < FormSheetStyle.FirstStationRow + StationCount; R++)
            {
                Comments.Add(SmartTable[R, FormSheetStyle.LastCol].ToString());
            }
            return Comments;
        }//EndOf GetComments()

        /// <summary>
        /// Writes the comments back in order to the same rows. The list length decides how many
        /// rows, counted from FirstStationRow, are written.
        /// </summary>
        public void SetComments(List<string> Comments)
        {
            for (int R = FormSheetStyle.FirstStationRow; R < FormSheetStyle.FirstStationRow + Comments.Count; R++)
            {
                SmartTable[R, FormSheetStyle.LastCol] = Comments[R - FormSheetStyle.FirstStationRow];
            }
        }//EndOf SetComments()

        /// <summary>
        /// Only stores the flag. The layout changes at the next RePaintTable, which SetLogo
        /// triggers.
        /// </summary>
        private void SetShowLogo(bool ShowLogo)
        {
            this.ShowLogo = ShowLogo;
        }//EndOf SetShowLogo()

        /// <summary>
        /// Shows the date in box 15 in dd.MM.yyyy form.
        /// </summary>
        public void SetLastService(DateTime LastService)
        {
            GeneralSettings myGeneralPenSettings = new GeneralSettings();
            TextBoxes[15].Text = LastService.ToString("dd.MM.yyyy");
        }//EndOf SetLastServicen()

        /// <summary>
        /// Maps a list of 15 entries onto the user-editable boxes: entries 0 to 11 go to boxes 0 to
        /// 11, and entries 12 to 14 go to boxes 16 to 18. Boxes 12 to 15 and 19 are left untouched.
        /// A list with fewer than 15 entries throws ArgumentOutOfRangeException.
        /// </summary>
        public void SetUserEntries(List<string> FormSheetContents)
        {
            TextBoxes[0].Text = FormSheetContents[0];
            TextBoxes[1].Text = FormSheetContents[1];
            TextBoxes[2].Text = FormSheetContents[2];
            TextBoxes[3].Text = FormSheetContents[3];
            TextBoxes[4].Text = FormSheetContents[4];
            TextBoxes[5].Text = FormSheetContents[5];
            TextBoxes[6].Text = FormSheetContents[6];
            TextBoxes[7].Text = FormSheetContents[7];
            TextBoxes[8].Text = FormSheetContents[8];
            TextBoxes[9].Text = FormSheetContents[9];
            TextBoxes[10].Text = FormSheetContents[10];
            TextBoxes[11].Text = FormSheetContents[11];
            TextBoxes[16].Text = FormSheetContents[12];
            TextBoxes[17].Text = FormSheetContents[13];
            TextBoxes[18].Text = FormSheetContents[14];
        }//EndOf SetUserEntries()

        /// <summary>
        /// Passes the same fifteen boxes, in the order SetUserEntries expects, to
        /// GeneralSettings.SetFormSheetContents.
        /// </summary>
        public void WriteUserEntries()
        {
            GeneralSettings myGeneralPenSettings = new GeneralSettings();
            myGeneralPenSettings.SetFormSheetContents(TextBoxes[0].Text, TextBoxes[1].Text,
            TextBoxes[2].Text, TextBoxes[3].Text,
            TextBoxes[4].Text, TextBoxes[5].Text,
            TextBoxes[6].Text, TextBoxes[7].Text,
            TextBoxes[8].Text, TextBoxes[9].Text,
            TextBoxes[10].Text, TextBoxes[11].Text,
            TextBoxes[16].Text, TextBoxes[17].Text,
            TextBoxes[18].Text);
        }//EndOf WriteUserEntries()

        public bool GetShowLogo()
        {
            return ShowLogo;
        }

        /// <summary>
        /// Both branches repaint with the current station count and switch between the two merge
        /// layouts. The picture box first takes the image size, but the repaint runs ResizeTable
        /// and then ResizeTextBoxes, which set it to the last-column width minus 5 by 61 pixels.
        /// With SizeMode CenterImage, a larger image is clipped to that box.
        /// </summary>
        public void SetLogo(Image InLogo)
        {
            if (InLogo != null)
            {
                SetShowLogo(true);
                Logo.Image = InLogo;
                Logo.Size = InLogo.Size;
                this.Logo.Visible = true;
                this.Logo.Enabled = true;
                RePaintTable(StationCount);
            }
            else
            {
                SetShowLogo(false);
                this.Logo.Visible = false;
                this.Logo.Enabled = false;
                RePaintTable(StationCount);
            }
        }

        /// <summary>
        /// Returns the image only while the logo is shown; after SetLogo(null) the result is null.
        /// </summary>
        public Image GetLogo()
        {
            if (ShowLogo == true)
            {
                return Logo.Image;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Pixel height of a row range as the table measures it. Callers pass 0 and RowCount to get
        /// the full height.
        /// </summary>
        public int GetSmartTableHeight(int FirstRow, int LastRow)
        {
            return SmartTable.GetRangeHeight(FirstRow, LastRow);
        }

        public int GetSmartTableWidth(int FirstCol, int LastCol)
        {
            return SmartTable.GetRangeWidth(FirstCol, LastCol);
        }

        public int GetRowCount()
        {
            return SmartTable.RowCount;
        }

        /// <summary>
        /// Applies the zoom to the nine base widths in ColsUnZoomed without the integer truncation
        /// used in ResizeTable, then moves the boxes. ColsUnZoomed is filled by RePaintTable, which
        /// the constructor already runs.
        /// </summary>
        private void ResizeColumns()
        {
            for (int i = 0; i < ColsUnZoomed.GetLength(0); i++)
            {
                SmartTable.SetColumnWidth(i, (float)(this.zoom * ColsUnZoomed[i]), CellSizeUnit.DistancePixels);
            }
            ResizeTextBoxes();
        }//EndOf ResizeColumns()

        public int GetColCount()
        {
            return SmartTable.ColCount;
        }

        /// <summary>
        /// Unzoomed base width from the current style; callers apply the zoom and GetOffset.
        /// </summary>
        public int GetTableGroundWidth()
        {
            return Style.TableWidth;
        }

#region functions for Excel export
        /// <summary>
        /// Converts a 0-based column index to Excel letters: 0 gives "A", 25 gives "Z", 26 gives
        /// "AA" (First 1, Second 0) and 27 gives "AB". The space used as first character for single
        /// letters is trimmed off. Letters stay valid only up to index 701 ("ZZ"); from 702 on, the
        /// first character runs past 'Z'.
        /// </summary>
        private string ColIdxToColString(int InIdx)
        {
            int First = (int)Math.Floor((double)InIdx / 26.0);
            char FirstChar = ' ';
            if (First > 0)
            {
                FirstChar = Convert.ToChar(65 + First - 1); 
            }
            int Second = (int)InIdx % 26;
            char SecondChar = Convert.ToChar(65 + Second);
            string Result = FirstChar.ToString() + SecondChar.ToString();
            Result = Result.Trim();
            return Result;
        }//EndOf ColIdxToColString()

        /// <summary>
        /// Converts screen pixels at 96 dpi to points (72 per inch, a factor of 0.75) and rounds:
        /// 100 px gives 75, and 13 px gives 10.
        /// </summary>
        public int PixelToPoint(float InPixels)
        {
            return (int)Math.Round(InPixels / 1.3333);
        }//EndOf PixelToPoint()

        /// <summary>
        /// Releases the runtime-callable wrapper's reference to a COM object, then forces a garbage
        /// collection so that Excel's process can end once no references remain. A failure is shown
        /// in a message box instead of being thrown.
        /// </summary>
        private void ReleaseObject(object obj)
        {
            try
            {
                // Only Excel's COM objects hold a reference to release; a stand-in's objects do not.
                if (Marshal.IsComObject(obj)) Marshal.ReleaseComObject(obj);
                obj = null;
            }
            catch (Exception ex)
            {
                obj = null;
                MessageBox.Show("Exception occured while releasing object " + ex.ToString());
            }
            finally
            {
                GC.Collect();
            }
        }//EndOf ReleaseObject()

        /// <summary>
        /// Maps a StringAlignment to Excel's horizontal alignment: Near to left, Center to centre,
        /// Far to right. Any other value keeps the centre default.
        /// </summary>
        private Excel.XlHAlign GetExcelHAlignment(StringAlignment InAlignment)
        {
            Excel.XlHAlign Result = Excel.XlHAlign.xlHAlignCenter;

            switch (InAlignment)
            {
                case StringAlignment.Near:
                    {
                        Result = Excel.XlHAlign.xlHAlignLeft;
                        break;
                    }
                case StringAlignment.Center:
                    {
                        Result = Excel.XlHAlign.xlHAlignCenter;
                        break;
                    }
                case StringAlignment.Far:
                    {
                        Result = Excel.XlHAlign.xlHAlignRight;
                        break;
                    }
            }

            return Result;
        }//EndOf GetExcelAlignment()

        /// <summary>
        /// Same mapping for vertical alignment: Near becomes top, Center stays centre and Far
        /// becomes bottom.
        /// </summary>
        private Excel.XlVAlign GetExcelVAlignment(StringAlignment InAlignment)
        {
            Excel.XlVAlign Result = Excel.XlVAlign.xlVAlignCenter;

            switch (InAlignment)
            {
                case StringAlignment.Near:
                    {
                        Result = Excel.XlVAlign.xlVAlignTop;
                        break;
                    }
                case StringAlignment.Center:
                    {
                        Result = Excel.XlVAlign.xlVAlignCenter;
                        break;
                    }
                case StringAlignment.Far:
                    {
                        Result = Excel.XlVAlign.xlVAlignBottom;
                        break;
                    }
            }

            return Result;
        }//EndOf GetExcelVAlignment()

        /// <summary>
        /// Excel sets ColumnWidth in character units but reports Width in points, so the width is
        /// found by trial. Starting at 2 characters, it grows by 1 until the point target is
        /// reached, shrinks by 0.5 until it is no longer above it, grows by 0.2 and then shrinks by
        /// 0.1. The final +0.1 puts back the last step, so the column ends just wider than the
        /// target rather than narrower. Example: 100 px is a target of 75 points.
        /// </summary>
        private void SetXLSColumnWidth(Microsoft.Office.Interop.Excel.Range InColumnRange, int InPixels)
        {
            int InPoints = PixelToPoint(InPixels);
            InColumnRange.ColumnWidth = 2;
            while ((double)InColumnRange.Width < (double)InPoints)
            {
                InColumnRange.ColumnWidth = (double)InColumnRange.ColumnWidth + 1;
            }
            while ((double)InColumnRange.Width > (double)InPoints)
            {
                InColumnRange.ColumnWidth = (double)InColumnRange.ColumnWidth - 0.5;
            }
            while ((double)InColumnRange.Width < (double)InPoints)
            {
                InColumnRange.ColumnWidth = (double)InColumnRange.ColumnWidth + 0.2;
            }
            while ((double)InColumnRange.Width > (double)InPoints)
            {
                InColumnRange.ColumnWidth = (double)InColumnRange.ColumnWidth - 0.1;
            }
            InColumnRange.ColumnWidth = (double)InColumnRange.ColumnWidth + 0.1;

        }//EndOf SetXLSColumnWidth()

        /// <summary>
        /// Same stepwise fitting as SetXLSColumnWidth, applied first to the column width and then
        /// to the row height of the given cell. The height loop also compares points, because
        /// RowHeight and Height are both in points.
        /// </summary>
        private void SetXLSCellSize(Microsoft.Office.Interop.Excel.Range Cell, int Width, int Height)
        {
            int InPoints = PixelToPoint(Width);
            Cell.ColumnWidth = 2;
            while ((double)Cell.Width < (double)InPoints)
            {
                Cell.ColumnWidth = (double)Cell.ColumnWidth + 1;
            }
            while ((double)Cell.Width > (double)InPoints)
            {
                Cell.ColumnWidth = (double)Cell.ColumnWidth - 0.5;
            }
            while ((double)Cell.Width < (double)InPoints)
            {
                Cell.ColumnWidth = (double)Cell.ColumnWidth + 0.2;
            }
            while ((double)Cell.Width > (double)InPoints)
            {
                Cell.ColumnWidth = (double)Cell.ColumnWidth - 0.1;
            }
            Cell.ColumnWidth = (double)Cell.ColumnWidth + 0.1;

            InPoints = PixelToPoint(Height);
            Cell.RowHeight = 2;
            while ((double)Cell.Height < (double)InPoints)
            {
                Cell.RowHeight = (double)Cell.RowHeight + 1;
            }
            while ((double)Cell.Height > (double)InPoints)
            {
                Cell.RowHeight = (double)Cell.RowHeight - 0.5;
            }
            while ((double)Cell.Height < (double)InPoints)
            {
                Cell.RowHeight = (double)Cell.RowHeight + 0.2;
            }
            while ((double)Cell.Height > (double)InPoints)
            {
                Cell.RowHeight = (double)Cell.RowHeight - 0.1;
            }
            Cell.RowHeight = (double)Cell.RowHeight + 0.1;
        }//EndOf SetXLSColumnWidth()

        /// <summary>
        /// Produces a PDF in three steps: ExcelOut saves a temporary workbook, a separate Excel
        /// instance opens and exports it, and the temporary file is deleted. All steps run under
        /// the en-US culture. The result is 0 on success; after any exception, bit 32 is set and
        /// the message is shown in message boxes.
        /// </summary>
        public uint CreatePDF(string PDFFile, List<string> TextBoxesContent, bool OpenAfterCreate, Image Logo, double Factor)
        {
            uint Error = 0;
            // The current culture is saved so the finally block can restore it even when Excel
            // fails.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                // Alle Stringoperationen in Englisch ausführen (Twips->Pixel);

                Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");

                this.TextBoxesContent = TextBoxesContent;
                // Temporary workbook path next to the PDF: "report.pdf" becomes "report__.xlsx".
                // Only the lower-case ".pdf" is matched.
                string InFile = PDFFile.Replace(".pdf", "__.xlsx");

                // ExcelOut receives the path by reference and upper-cases it, so the following
                // Open and Delete calls use the upper-cased path.
                ExcelOut(ref InFile, DALVITIX_SCAN_TX_Lib.xlout.ToFile, "DALVITIX-tmp-file", true, TextBoxesContent, Logo);

                // Convert to PDF!
                object misValue = System.Reflection.Missing.Value;
                // A second Excel instance opens the saved workbook and exports it with
                // ExportAsFixedFormat; OpenAfterCreate lets Excel open the PDF afterwards.
                Excel.ApplicationClass MyApp = new Excel.ApplicationClass();
                Excel.Workbook MyDoc = MyApp.Workbooks.Open(InFile, misValue, misValue, misValue, misValue, misValue,
                    misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue);
                MyDoc.ExportAsFixedFormat(Excel.XlFixedFormatType.xlTypePDF, PDFFile, misValue, misValue, misValue, misValue,
                    misValue, OpenAfterCreate, misValue);
                MyDoc.Close(misValue, misValue, misValue);
                MyApp.Quit();
                // FinalReleaseComObject drops every wrapper reference to the workbook and the
                // application after Quit, before the temporary file is deleted.
                if (Marshal.IsComObject(MyDoc)) Marshal.FinalReleaseComObject(MyDoc);
                if (Marshal.IsComObject(MyApp)) Marshal.FinalReleaseComObject(MyApp);
                File.Delete(InFile);

                SmartTable.SetCellBitmap(1, 0, null);
                SmartTable.SetCellBitmap(1, Style.MergCells[3, 1], null);
            }
            catch (Exception Exc)
            {
                MessageBox.Show(Exc.Message);
                if (Exc.InnerException != null)
                {
                    MessageBox.Show(Exc.InnerException.Message);
                }
                // Bit 32 marks an export failure. CreateExcel uses the same value, and 0 means
                // success.
                Error |= 32;
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            return Error;
        }//EndOf CreatePDF()

        /// <summary>
        /// Saves the sheet directly through ExcelOut under the given name and can then open the
        /// result. Its return codes match CreatePDF.
        /// </summary>
        public uint CreateExcel(string ExcelFile, List<string> TextBoxesContent, bool OpenAfterCreate, Image Logo, double Factor)
        {
            uint Error = 0;
            try
            {
                this.TextBoxesContent = TextBoxesContent;
                // ExcelOut may rewrite ExcelFile through its ref parameter (upper case, with .HDF
                // or .HDFX removed), so the file opened below uses the rewritten path.
                ExcelOut(ref ExcelFile, DALVITIX_SCAN_TX_Lib.xlout.ToFile, "Formsheet", true, TextBoxesContent, Logo);
                // Waits two seconds before the optional opening of the file.
                Thread.Sleep(2000);

                if (OpenAfterCreate == true)
                {
                    try
                    {
                        // Starting a Process with a document path opens it in the program
                        // associated with its extension.
                        Process Cmd = new Process();
                        Cmd.StartInfo.FileName = ExcelFile;
                        Cmd.Start();
                    }
                    catch (Exception)
                    {
                        DALVITIX_SCAN_TX_Lib.TypeDef.messageBox(MyResources.GetString("IDS_MSG_OPEN_PDF_FAIL"), MyResources.GetString("IDS_TRM_CREATE_PROT"), MessageBoxButtons.OK);
                    }
                }
            }
            catch (Exception)
            {
                // Any failure in the export itself returns 32. A failure to open the file is only
                // shown in a message, and the method still returns 0.
                Error |= 32;
            }
            return Error;
        }//EndOf CreateExcel()

        //***************************************************************
        //**** DALVITIX-spezifische Funktion: Excel Export
        //***************************************************************
        public bool ExcelOut(ref string FileName, DALVITIX_SCAN_TX_Lib.xlout Destination, string SheetName, bool SaveDirectly, List<string> TextBoxesContent, Image Logo)
        {
            // Returns true only when the workbook was saved, either directly or through the Save
            // As dialog. Printing leaves it false.
            bool ExcelOutOK = false;
            //******************************************
            // Zahlenformate in Englisch ausgeben
            //******************************************
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // Numbers are formatted in en-US while the cells are written; the finally block
            // restores the saved culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");

            if (ShowLogo == true)
            {
                MyMergeCells = Style.MergCellsLogo;
            }
            else
            {
                MyMergeCells = Style.MergCells;
            }

            // A supplied logo is stored as a bitmap copy in table row 0, at the first column of
            // merge entry 1. The picture pass of SetExcelContentAndFormatting2 finds it there and
            // pastes it into the worksheet.
            if (Logo != null)
            {
                int LogoWidth = GetSmartTableWidth(MyMergeCells[1, 1], MyMergeCells[1, 3]);
                int LogoHeight = GetSmartTableHeight(MyMergeCells[1, 0], MyMergeCells[1, 2]);
                SmartTable.SetCellContentAlignment(DataGridViewContentAlignment.MiddleCenter, 0, MyMergeCells[1, 1]);
                SmartTable.SetCellBitmap(0, MyMergeCells[1, 1], new Bitmap(Logo, new Size(Logo.Width, Logo.Height)));
            }


            Excel.Application MyApp = new Excel.ApplicationClass();
            object misValue = System.Reflection.Missing.Value;

            this.TextBoxesContent = TextBoxesContent;

            // Excel stays invisible and does not redraw while the cells are filled.
            MyApp.Visible = false;
            MyApp.ScreenUpdating = false;
            Excel.Workbook MyDoc = MyApp.Workbooks.Add(misValue);
            int i;
            // Deletes worksheets from the last one down to index 2, so the indices still to be
            // visited stay valid and only sheet 1 remains.
            for (i = MyDoc.Worksheets.Count; i > 1; i--)
            {
                ((Excel.Worksheet)MyDoc.Worksheets[i]).Delete();
            }
            Excel.Worksheet MyWorkSheet = (Excel.Worksheet)MyDoc.Worksheets.get_Item(1);  //Name des Arbeitsbereichs
            try
            {
            MyWorkSheet.Name = SheetName;
            // Content and formatting are written before the page setup and before the sheet is
            // protected.
            SetExcelContentAndFormatting2(MyWorkSheet, Logo);
            SetExcelPageStyle(MyWorkSheet);
            if (Destination == DALVITIX_SCAN_TX_Lib.xlout.ToFile)
            {
                // Example: "run.hdfx" becomes "RUN.HDFX" and then "RUN". ".HDFX" is removed before
                // ".HDF", because removing ".HDF" first would leave a stray "X".
                FileName = FileName.ToUpper();
                FileName = FileName.Replace(".HDFX", "");
                FileName = FileName.Replace(".HDF", "");
                // Locks drawing objects and contents against editing; all remaining protection
                // options are passed as false.
                MyWorkSheet.Protect("SHEET_PROTECTION_PASSWORD", true, true, false, false, false, false, false, false, false, false, false, false, false, false, false);
                if (SaveDirectly == true)
                {
                    // Saves in Excel's default workbook format under the rewritten name.
                    MyDoc.SaveAs(FileName, Excel.XlFileFormat.xlWorkbookDefault,
                                    misValue, misValue, misValue, misValue, Excel.XlSaveAsAccessMode.xlNoChange,
                                    misValue, misValue, misValue, misValue, misValue);
                    ExcelOutOK = true;
                }
                else
                {
                    // Otherwise Excel's Save As dialog opens with the name preset. FileName then
                    // becomes the workbook's full name, which holds the chosen path only if the
                    // user saved.
                    if (MyApp.Dialogs[Excel.XlBuiltInDialog.xlDialogSaveAs].Show(FileName,
                                                                            misValue, misValue, misValue, misValue, misValue,
                                                                            Excel.XlSaveAsAccessMode.xlNoChange, misValue, misValue, misValue, misValue, misValue,
                                                                            misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue,
                                                                            misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue,
                                                                            misValue, misValue) != false)
                    {
                        ExcelOutOK = true;
                    }
                    FileName = MyDoc.FullName;
                }
            }
            else if (Destination == DALVITIX_SCAN_TX_Lib.xlout.ToPrinter)
            {
                // Brings the hidden Excel window to the top so that its print dialog is not hidden
                // behind other windows.
                BringWindowToTop(new IntPtr(MyApp.Hwnd));
                MyApp.Dialogs[Excel.XlBuiltInDialog.xlDialogPrint].Show(misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue,
                                                                            misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue,
                                                                            misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue,
                                                                            misValue, misValue, misValue, misValue, misValue, misValue);
            }
            MyApp.ScreenUpdating = true;
            }
            finally
            {
            // Changes are discarded on close, because saving has already happened above or has
            // failed. The worksheet, workbook and application are then released in that order.
            MyDoc.Close(false, misValue, misValue);
            MyApp.Quit();
            ReleaseObject(MyWorkSheet);
            ReleaseObject(MyDoc);
            ReleaseObject(MyApp);

            // Restores the culture that was current on entry; when called from CreatePDF, that is
            // the en-US culture CreatePDF set, which CreatePDF resets itself.
            Thread.CurrentThread.CurrentCulture = culture;
            }

            return (ExcelOutOK);
        }//EndOf ExcelOut()
 #endregion functions for Excel export
 #region functions for Excel export

        //***************************************************************
        //**** DALVITIX-spezifische Funktion: Format der Excel-Datei zuweisen
        //***************************************************************
        private void SetExcelContentAndFormatting2(Microsoft.Office.Interop.Excel.Worksheet InWorkSheet, System.Drawing.Image Logo)
        {
            /*
            * Excel kann keine Liste von Zell-Objekten einlesen, so das das gesamte Array dalvitix den entsprechende Ergebnissen
            * im Vorfeld im C#-Code generiert werden muss. Die Positionierung erfolgt dann über die im EXCEL-Sheet ausgelesenen
            * Row- und Column-Grenzen.
            */
            System.Reflection.Missing misValue = System.Reflection.Missing.Value;
            // Works in passes over the whole grid: base formatting, column widths and alignments,
            // row heights, merges, pictures, a text array, per-cell colour and alignment
            // overrides, and finally one bulk write of the text. The merge table must match the
            // one RePaintTable used, so it is chosen from ShowLogo again.
            int[,] MergCells = null;
            if (ShowLogo == true)
            {
                MergCells = Style.MergCellsLogo;
            }
            else
            {
                MergCells = Style.MergCells;
            }
            // Both counts come from the table as it is now, so they include the station rows built
            // by the last repaint.
            int RowCount = SmartTable.RowCount;
            int ColCount = SmartTable.ColCount;
            // HorzOffset moves Excel rows down by one when column headers are visible, leaving row
            // 1 for them; VertOffset moves columns right when row headers are visible. Excel
            // indices start at 1, so table cell (r, c) lands at row r + HorzOffset + 1 and column
            // c + VertOffset + 1.
            int HorzOffset = 0;
            if (SmartTable.ColHeadersVisible)
            {
                HorzOffset = 1;
            }
            int VertOffset = 0;
            if (SmartTable.RowHeadersVisible)
            {
                VertOffset = 1;
            }
            // One range covering the whole grid gets black borders and the control's back and fore
            // colours. Individual cells are changed later only where they differ.
            Microsoft.Office.Interop.Excel.Range ExcelCells = InWorkSheet.get_Range(InWorkSheet.Cells[1, 1], InWorkSheet.Cells[RowCount + HorzOffset, ColCount + VertOffset]);
            ExcelCells.Borders.Color = ColorTranslator.ToOle(Color.Black);
            Color MyForColor = SmartTable.ForeColor;
            Color MyBackColor = SmartTable.BackColor;
            ExcelCells.Interior.Color = ColorTranslator.ToOle(MyBackColor);
            ExcelCells.Font.Color = ColorTranslator.ToOle(MyForColor);

            ExcelCells.Font.Size = 8;
            ExcelCells.Font.Name = "Consolas";
            for (int x = 0; x < ColCount; x++)
            {
                // Columns are addressed by letter; ColIdxToColString limits this to the first 702
                // columns.
                string ColString = ColIdxToColString(x + VertOffset);
                Microsoft.Office.Interop.Excel.Range Column = (Microsoft.Office.Interop.Excel.Range)InWorkSheet.Columns[ColString, misValue];
                dgvSmartCell MyRef = SmartTable.GetCell(0, x);
                // Column 0 uses Style.ColWidth[0]. The last column takes the logo width minus 5
                // when a logo is passed, otherwise Style.ColWidth[2], and every other column gets
                // Style.ColWidth[1] plus 5 pixels.
                if (x == 0)
                {
                    SetXLSColumnWidth(Column, Style.ColWidth[0]);
                }
                else if (x == (ColCount - 1) && Logo != null)
                {
                    SetXLSColumnWidth(Column, Logo.Width - 5);
                }
                else if (x == (ColCount - 1))
                {
                    SetXLSColumnWidth(Column, Style.ColWidth[2]);
                }
                else
                {
                    SetXLSColumnWidth(Column, Style.ColWidth[1] + 5);
                }
                // The column's default alignment comes from its cell in row 0. Wrapping is
                // switched on so that multi-line cells show their line breaks.
                Column.VerticalAlignment = GetExcelVAlignment(MyRef.VertAlign);
                Column.HorizontalAlignment = GetExcelHAlignment(MyRef.HorzAlign);
                Column.WrapText = true;
            }

            for (int y = 1; y <= RowCount; y++)
            {
                // y is the 1-based row within ExcelCells. y = 1 is the title, y = 2 to 8 are the
                // header rows, rows from MergCells[17, 0] + StationCount on get 3 pixels less, and
                // all others get the measurement height. Each height is converted to points first.
                Microsoft.Office.Interop.Excel.Range Row = (Microsoft.Office.Interop.Excel.Range)ExcelCells.Rows[y, misValue];
                if (y == 1)
                {
                    Row.RowHeight = PixelToPoint(Style.RowHeight[0]);
                }
                else if (y < 9)
                {
                    Row.RowHeight = PixelToPoint(Style.RowHeight[1]);
                }
                else if (y >= MergCells[17, 0] + StationCount)
                {
                    Row.RowHeight = PixelToPoint(Style.RowHeight[2] - 3);
                }
                else
                {
                    Row.RowHeight = PixelToPoint(Style.RowHeight[2]);
                }
            }

            for (int SmartIndex_X = 0; SmartIndex_X < ColCount; SmartIndex_X++)
            {
                for (int SmartIndex_Y = 0; SmartIndex_Y < RowCount; SmartIndex_Y++)
                {
                    dgvSmartCell InCell = SmartTable.GetCell(SmartIndex_Y, SmartIndex_X);
                    if (InCell != null)
                    {
                        // Only an anchor cell starts a merge, so each merged area is merged and
                        // bordered once even though the loop visits every cell in it.
                        if (InCell.IsMergedAnchor())
                        {
                            int RangeFirstRow = InCell.MergedFirstRow + HorzOffset + 1;
                            int RangeLastRow = InCell.MergedLastRow + HorzOffset + 1;
                            int RangeFirstCol = InCell.MergedFirstCol + VertOffset + 1;
                            int RangeLastCol = InCell.MergedLastCol + VertOffset + 1;
                            Microsoft.Office.Interop.Excel.Range RangeCells = InWorkSheet.get_Range(InWorkSheet.Cells[RangeFirstRow, RangeFirstCol], InWorkSheet.Cells[RangeLastRow, RangeLastCol]);
                            // The title row, and row 5 except in the last column, become bold at
                            // 10 pt.
                            if (SmartIndex_Y == 0 || (SmartIndex_Y == 5 && SmartIndex_X < FormSheetStyle.LastCol))
                            {
                                RangeCells.Font.Bold = true;
                                RangeCells.Font.Size = 10;
                            }
                            // Merge(false) joins the whole block into one cell instead of merging
                            // row by row.
                            RangeCells.Merge(false);
                            RangeCells.Borders.Color = ColorTranslator.ToOle(Color.Black);
                        }
                    }
                }
            }

            for (int SmartIndex_X = 0; SmartIndex_X < ColCount; SmartIndex_X++)
            {
                for (int SmartIndex_Y = 0; SmartIndex_Y < RowCount; SmartIndex_Y++)
                {
                    dgvSmartCell InCell = SmartTable.GetCell(SmartIndex_Y, SmartIndex_X);
                    if (InCell != null)
                    {
                        if (InCell.ImgBitmap != null)
                        {
                            int RangeFirstRow = SmartIndex_Y + HorzOffset + 1;
                            int RangeFirstCol = SmartIndex_X + VertOffset + 1;
                            int RangeLastRow = InCell.MergedLastRow + HorzOffset + 1;
                            int RangeLastCol = InCell.MergedLastCol + VertOffset + 1;

                            Microsoft.Office.Interop.Excel.Range Cell = (Microsoft.Office.Interop.Excel.Range)InWorkSheet.Cells[RangeFirstRow, RangeFirstCol];
                            Microsoft.Office.Interop.Excel.Range CellRange = InWorkSheet.get_Range(InWorkSheet.Cells[RangeFirstRow, RangeFirstCol], InWorkSheet.Cells[RangeLastRow, RangeLastCol]);

                            Bitmap MyLogo = InCell.ImgBitmap;
                            // The bitmap goes through the clipboard, which requires the calling
                            // thread to be a single-threaded apartment, and Paste inserts it at
                            // the top-left cell. The clipboard is then overwritten with a short
                            // text so that the bitmap does not stay on it.
                            Clipboard.SetDataObject(MyLogo, true);
                            InWorkSheet.Paste(Cell, misValue);
                            System.Windows.Forms.Clipboard.SetData("." , ".");
                            Microsoft.Office.Interop.Excel.Pictures MyPictures = (Microsoft.Office.Interop.Excel.Pictures)InWorkSheet.Pictures(misValue);
                            // The pasted picture is the newest one, so it is the last item of the
                            // sheet's Pictures collection. It is then inset by 1 point on every
                            // side of the cell range.
                            Microsoft.Office.Interop.Excel.Picture MyPicture = (Microsoft.Office.Interop.Excel.Picture)MyPictures.Item(MyPictures.Count);
                            //Positionierung auf Nulllinie des Arbeitsblattes!
                            MyPicture.Top += 1;
                            MyPicture.Left += 1;
                            MyPicture.Height = (double)CellRange.Height - 2;
                            MyPicture.Width = (double)CellRange.Width - 2;
                        }
                    }
                }
            }

            // Text for the bulk write. Its dimensions equal those of ExcelCells, so set_Value
            // places element [i, j] in row i+1 and column j+1 of that range.
            object[,] Content = new object[RowCount + HorzOffset, ColCount + VertOffset];
            //Zeichenabstand für bessere Darstellung
            string MySpace = "     ";
            for (int x = 0; x < ColCount; x++)
            {
                for (int y = 0; y < RowCount; y++)
                {
                    string Contains = "";
                    string Cell = SmartTable[y, x];
                    // Table lines are separated by CR LF, while Excel expects a plain LF inside a
                    // cell, so the lines are joined again with '\n'.
                    string[] Multline = Regex.Split(Cell, "\r\n");
                    if (Multline.GetLength(0) > 0)
                    {
                        for (int i = 0; i < Multline.GetLength(0); i++)
                        {
                            if (y == 0 && x == 0 && Logo != null)
                            {
                                Contains = Multline[0].Replace("nach", "\n" + "nach");
                            }
                            else if (i < (Multline.GetLength(0) - 1))
                            {
                                Contains += Multline[i] + '\n';
                            }
                            else
                            {
                                Contains += Multline[i];
                            }
                        }
                        //Zusätzliche Informationen anhängen
                        if (y == MergCells[2, 0] && x == MergCells[2, 1])
                        {
                            // Merge entries 2 and 3 get a blank line followed by three caller
                            // strings each, indented by five spaces: strings 0 to 2 for entry 2
                            // and strings 3 to 5 for entry 3.
                            Content[y + HorzOffset, x + VertOffset] = Contains + "\n\n" + MySpace + TextBoxesContent[0] + "\n" + MySpace + TextBoxesContent[1] + "\n" + MySpace + TextBoxesContent[2];
                        }
                        else if (y == MergCells[3, 0] && x == MergCells[3, 1])
                        {
                            Content[y + HorzOffset, x + VertOffset] = Contains + "\n\n" + MySpace + TextBoxesContent[3] + "\n" + MySpace + TextBoxesContent[4] + "\n" + MySpace + TextBoxesContent[5];
                        }
                        else if (y == MergCells[4, 0] && x == MergCells[4, 1])
                        {
                            // Entry 4 takes string 6 on the same line after two spaces. Entry 5
                            // takes strings 7 to 9 like entries 2 and 3, but indented by one more
                            // space.
                            Content[y + HorzOffset, x + VertOffset] = Contains + "  " + TextBoxesContent[6];
                        }
                        else if (y == MergCells[5, 0] && x == MergCells[5, 1])
                        {
                            Content[y + HorzOffset, x + VertOffset] = Contains + "\n\n" + MySpace + " " + TextBoxesContent[7] + "\n" + MySpace + " " + TextBoxesContent[8] + "\n" + MySpace + " " + TextBoxesContent[9];
                        }
                        else if (y == MergCells[7, 0] && x == MergCells[7, 1])
                        {
                            // Entries 7 and 8 pad their labels to a common length so that strings
                            // 10 and 11 start in the same column. With labels of 2 and 5
                            // characters, entry 7 gets 5 + 3 = 8 spaces and entry 8 gets 5,
                            // because its negative difference adds none. Both values then start
                            // after 10 characters.
                            int Offset = SmartTable[MergCells[8, 0], MergCells[8, 1]].Length - SmartTable[y, x].Length;
                            string MySpace2 = MySpace;
                            for (int j = 0; j < Offset; j++)
                            {
                                MySpace2 += " ";
                            }
                            Content[y + HorzOffset, x + VertOffset] = Contains + MySpace2 + TextBoxesContent[10];
                        }
                        else if (y == MergCells[8, 0] && x == MergCells[8, 1])
                        {
                            int Offset = SmartTable[MergCells[7, 0], MergCells[7, 1]].Length - SmartTable[y, x].Length;
                            string MySpace2 = MySpace;
                            for (int j = 0; j < Offset; j++)
                            {
                                MySpace2 += " ";
                            }
                            Content[y + HorzOffset, x + VertOffset] = Contains + MySpace2 + TextBoxesContent[11];
                        }
                        else if (y == MergCells[16, 0] + StationCount && x == MergCells[16, 1])
                        {
                            // Footer entry 16, moved down by StationCount, gets string 20 after
                            // three spaces. In a list built by GetTextboxContentsFromFormsheet,
                            // that string is the Yes or No word.
                            Content[y + HorzOffset, x + VertOffset] = Contains + "   " + TextBoxesContent[20];
                        }
                        else if (y == MergCells[17, 0] + StationCount && x == MergCells[17, 1])
                        {
                            // Footer entry 17 is rebuilt as two columns: each label line is padded
                            // to the longest line plus 3 and followed by string 12 + j. With lines
                            // "Ab" and "Abcd" the maximum is 4, so "Ab" gets 5 spaces and "Abcd"
                            // 3, and both values start at position 7. The list needs one entry for
                            // every label line.
                            Contains = "";
                            int SearchArrayMax = 0;
                            for (int j = 0; j < Multline.GetLength(0); j++)
                            {
                                if (Multline[j].Length > SearchArrayMax)
                                {
                                    SearchArrayMax = Multline[j].Length;
                                }
                            }
                            for (int j = 0; j < Multline.GetLength(0); j++)
                            {
                                Contains += Multline[j];
                                for (int k = 0; k < SearchArrayMax + 3 - Multline[j].Length; k++)
                                {
                                    Contains += " ";
                                }
                                if (j < (Multline.GetLength(0) - 1))
                                {
                                    Contains += "" + TextBoxesContent[12 + j] + '\n';
                                }
                                else
                                {
                                    Contains += TextBoxesContent[12 + j];
                                }
                            }
                            Content[y + HorzOffset, x + VertOffset] = Contains;
                        }
                        else if (y == MergCells[18, 0] + StationCount && x == MergCells[18, 1])
                        {
                            // Same layout as entry 17, using the strings from index 16 on.
                            Contains = "";
                            int SearchArrayMax = 0;
                            for (int j = 0; j < Multline.GetLength(0); j++)
                            {
                                if (Multline[j].Length > SearchArrayMax)
                                {
                                    SearchArrayMax = Multline[j].Length;
                                }
                            }
                            for (int j = 0; j < Multline.GetLength(0); j++)
                            {
                                Contains += Multline[j];
                                for (int k = 0; k < SearchArrayMax + 3 - Multline[j].Length; k++)
                                {
                                    Contains += " ";
                                }
                                if (j < (Multline.GetLength(0) - 1))
                                {
                                    Contains += "" + TextBoxesContent[16 + j] + '\n';
                                }
                                else
                                {
                                    Contains += TextBoxesContent[16 + j];
                                }
                            }
                            Content[y + HorzOffset, x + VertOffset] = Contains;
                        }
                        else
                        {
                            // Every other cell is exported with its own text only.
                            Content[y + HorzOffset, x + VertOffset] = Contains;
                        }
                    }
                    else
                    {
                        Content[y + HorzOffset, x + VertOffset] = SmartTable[y, x];
                    }
                }
            }
            for (int SmartIndex_X = 0; SmartIndex_X < ColCount; SmartIndex_X++)
            {
                // Row 0 of each column is the reference alignment, matching the column-wide
                // alignment set earlier. A cell gets its own colour or alignment only where it
                // differs from that reference or from the control colours.
                dgvSmartCell BackColor = SmartTable.GetCell(0, SmartIndex_X);
                for (int SmartIndex_Y = 0; SmartIndex_Y < RowCount; SmartIndex_Y++)
                {
                    dgvSmartCell MyRef = SmartTable.GetCell(SmartIndex_Y, SmartIndex_X);
                    if (MyRef != null)
                    {
                        {
                            bool BkgColor = false;
                            bool TxtColor = false;
                            bool TxtStyle = false;
                            bool TxtFont = false;
                            bool HorzAlign = false;
                            bool VertAlign = false;

                            if (MyRef.BkgColor != MyBackColor)
                            {
                                BkgColor = true;
                            }
                            if (MyRef.TxtColor != MyForColor)
                            {
                                TxtColor = true;
                            }
                            if (MyRef.HorzAlign != BackColor.HorzAlign)
                            {
                                HorzAlign = true;
                            }
                            if (MyRef.VertAlign != BackColor.VertAlign)
                            {
                                VertAlign = true;
                            }

                            // Excel coordinates start at 1 and are shifted by the header offsets.
                            int Col = SmartIndex_X + VertOffset + 1;
                            int Row = SmartIndex_Y + HorzOffset + 1;

                            Microsoft.Office.Interop.Excel.Range Cell = (Microsoft.Office.Interop.Excel.Range)InWorkSheet.Cells[Row, Col];

                            if (BkgColor == true)
                            {
                                if (BkgColor == true)
                                {
                                    Cell.Interior.Color = ColorTranslator.ToOle(MyRef.BkgColor);
                                }
                            }
                            if (TxtColor == true)
                            {
                                if (TxtColor == true)
                                {
                                    Cell.Font.Color = ColorTranslator.ToOle(MyRef.TxtColor);
                                }
                            }
                            if (HorzAlign == true)
                            {
                                if (HorzAlign == true)
                                {
                                    Cell.HorizontalAlignment = GetExcelHAlignment(MyRef.HorzAlign);
                                }
                            }
                            if (VertAlign == true)
                            {
                                if (VertAlign == true)
                                {
                                    Cell.VerticalAlignment = GetExcelVAlignment(MyRef.VertAlign);
                                }
                            }

                            // Column 0 rows 10 to 12 are centred, and the last four rows of column
                            // 0 are left-aligned, whatever the table setting is.
                            if (SmartIndex_X == 0)
                            {
                                if (SmartIndex_Y == 10 || SmartIndex_Y == 11 || SmartIndex_Y == 12)
                                {
                                    Cell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter;
                                    Cell.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
                                }
                            }
                            if (SmartIndex_X == 0)
                            {
                                if (SmartIndex_Y == (RowCount - 4) || SmartIndex_Y == (RowCount - 3) || SmartIndex_Y == (RowCount - 2) || SmartIndex_Y == (RowCount - 1))
                                {
                                    Cell.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
                                    Cell.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
                                }
                            }
                        }
                    }
                }
            }

            //Headerinformationen setzen
            if (SmartTable.ColHeadersVisible == true)
            {
                for (int x = 0; x < ColCount; x++)
                {
                    // When column headers are visible, they fill Excel row 1, the row left free by
                    // HorzOffset.
                    Content[0, x + VertOffset] = SmartTable.GetColHeaderValue(x);
                }
            }

            // A single bulk write of all text; the formatting applied earlier is kept.
            ExcelCells.set_Value(misValue, Content);
        }//EndOf SetExcelContentAndFormatting2()

        /// <summary>
        /// Copies orientation and paper size from the table's page settings; any format other than
        /// A4 becomes Letter.
        /// </summary>
        private void SetExcelPageStyle(Microsoft.Office.Interop.Excel.Worksheet InWorkSheet)
        {
            int RowCount = SmartTable.RowCount;
            PagePorperties MyPage = SmartTable.GetPageFormatAndOrientation();
            if (MyPage.MyOrientation == PagePorperties.Orientation.LANDSCAPE)
            {
                InWorkSheet.PageSetup.Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape;
            }
            else
            {
                InWorkSheet.PageSetup.Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlPortrait;
            }
            if (MyPage.MyFormat == PagePorperties.Format.A4)
            {
                InWorkSheet.PageSetup.PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperA4;
            }
            else
            {
                InWorkSheet.PageSetup.PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperLetter;
            }
            int LeftMargin_mm = 0;
            int RightMargin_mm = 0;
            int TopMargin_mm = 0;
            int BottomMargin_mm = 0;

            // The millimetre margins go through PixelToPoint. The left margin comes from
            // TopMargin_mm plus 25, and the right, top and bottom margins all come from
            // BottomMargin_mm. Example: a value of 10 becomes round(7.5) = 8 points, and a
            // TopMargin_mm of 10 gives a left margin of round(26.25) = 26.
            MyPage.GetParams_mm(ref LeftMargin_mm, ref RightMargin_mm, ref TopMargin_mm, ref BottomMargin_mm);

            //Die Rand-Parameter müssen dalvitix 25 berichtigt werden
            InWorkSheet.PageSetup.LeftMargin = PixelToPoint(25 + TopMargin_mm);
            InWorkSheet.PageSetup.RightMargin = PixelToPoint(BottomMargin_mm);
            InWorkSheet.PageSetup.TopMargin = PixelToPoint(BottomMargin_mm);
            InWorkSheet.PageSetup.BottomMargin = PixelToPoint(BottomMargin_mm);

            // Clears manual page breaks on Excel rows 2 to RowCount.
            for (int i = 1; i < RowCount; i++)
            {
                Microsoft.Office.Interop.Excel.Range MyRange = (Microsoft.Office.Interop.Excel.Range)InWorkSheet.Cells[i + 1, 1];
                MyRange.PageBreak = (int)Microsoft.Office.Interop.Excel.XlPageBreak.xlPageBreakNone;
            }
        }//EndOf SetExcelPageStyle

#endregion functions for Excel export

        /// <summary>
        /// Places the boxes in pixels relative to the table: fixed y values for the header blocks,
        /// widths from ColWidth, and a footer baseline 62 pixels above the table's bottom edge.
        /// Example: with a table 600 pixels high the baseline is 538, boxes 12 to 15 sit at 538,
        /// 553, 568 and 583, and the check boxes at 518. Every x position also includes the
        /// control's own Location.X.
        /// </summary>
        private void ResizeTextBoxes()
        {
            int FormHeight = this.SmartTable.Height;
            FormHeight -= 62;
            // Zeile 4
            TextBoxes[0].Location = new Point(this.Location.X + 35, 65);
            TextBoxes[0].Width = ColWidth[0] - 35 - 20;
            TextBoxes[1].Location = new Point(this.Location.X + 35, TextBoxes[0].Location.Y + 25);
            TextBoxes[1].Width = ColWidth[0] - 35 - 20;
            TextBoxes[2].Location = new Point(this.Location.X + 35, TextBoxes[0].Location.Y + 50);
            TextBoxes[2].Width = ColWidth[0] - 35 - 20;
            // Zeile 5                                                                                                                                                                                                                
            TextBoxes[3].Location = new Point(this.Location.X + ColWidth[0] + 35, 65);
            // Boxes 3 to 5 repeat that pattern in the second block, which starts after
            // ColWidth[0].
            TextBoxes[3].Width = ColWidth[1] - 35 - 20;
            TextBoxes[4].Location = new Point(this.Location.X + ColWidth[0] + 35, TextBoxes[3].Location.Y + 25);
            TextBoxes[4].Width = ColWidth[1] - 35 - 20;
            TextBoxes[5].Location = new Point(this.Location.X + ColWidth[0] + 35, TextBoxes[3].Location.Y + 50);
            TextBoxes[5].Width = ColWidth[1] - 35 - 20;
            // Zeile 6
            Logo.Location = new Point(this.Location.X + ColWidth[0] + ColWidth[1] + 4, 3);
            // The logo fills the last-column area at a fixed height of 61, replacing any size
            // SetLogo set.
            Logo.Size = new Size(ColWidth[2] - 5, 61);
            int Offset = 0;
            int Offset2 = 0;
            // The logo layout moves boxes 6 to 9 down and packs them tighter: without a logo they
            // sit at y 44, 82, 110 and 138, with a logo at 70, 103, 126 and 149.
            if (GetShowLogo() == true)
            {
                Offset = 26;
                Offset2 = -5;
            }
            TextBoxes[6].Location = new Point(this.Location.X + ColWidth[0] + ColWidth[1] + 40, 44 + Offset);
            TextBoxes[6].Width = -40 + ColWidth[2] - 20;
            TextBoxes[7].Location = new Point(this.Location.X + ColWidth[0] + ColWidth[1] + 40, TextBoxes[6].Location.Y + 38 + Offset2);
            TextBoxes[7].Width = ColWidth[2] - 40 - 20;
            TextBoxes[8].Location = new Point(this.Location.X + ColWidth[0] + ColWidth[1] + 40, TextBoxes[7].Location.Y + 28 + Offset2);
            TextBoxes[8].Width = ColWidth[2] - 40 - 20;
            TextBoxes[9].Location = new Point(this.Location.X + ColWidth[0] + ColWidth[1] + 40, TextBoxes[8].Location.Y + 28 + Offset2);
            TextBoxes[9].Width = ColWidth[2] - 40 - 20;

            // Zeile 7
            TextBoxes[10].Location = new Point(this.Location.X + 270, 174);
            // Boxes 10 and 11 start at x 270 and end 20 pixels short of the full table width
            // ColWidth[5].
            TextBoxes[10].Width = ColWidth[5] - 265 - 25;
            TextBoxes[11].Location = new Point(this.Location.X + 270, 200);
            TextBoxes[11].Width = ColWidth[5] - 265 - 25;

            // Zeile FormHeight
            TextBoxes[12].Location = new Point(this.Location.X + 150, FormHeight);
            TextBoxes[12].Size = new Size(ColWidth[3] - 170, 15);
            // The check boxes sit 20 pixels above the footer baseline, at fixed x positions 330
            // and 380.
            CBYes.Location = new Point(330, FormHeight - 20);
            CBNo.Location = new Point(380, FormHeight - 20);

            TextBoxes[13].Location = new Point(this.Location.X + 150, TextBoxes[12].Location.Y + 15);
            TextBoxes[13].Size = new Size(ColWidth[3] - 170, 15);
            TextBoxes[14].Location = new Point(this.Location.X + 150, TextBoxes[12].Location.Y + 30);
            TextBoxes[14].Size = new Size(ColWidth[3] - 170, 15);
            TextBoxes[15].Location = new Point(this.Location.X + 150, TextBoxes[12].Location.Y + 45);
            TextBoxes[15].Size = new Size(ColWidth[3] - 170, 15);


            // The right footer column starts 180 pixels past ColWidth[3] and is 200 pixels
            // narrower than ColWidth[4]. Boxes 16 to 19 step down by 15 pixels, like boxes 12 to
            // 15.
            TextBoxes[16].Location = new Point(this.Location.X + ColWidth[3] + 180, FormHeight);
            TextBoxes[16].Size = new Size(ColWidth[4] - 200, 15);
            TextBoxes[17].Location = new Point(this.Location.X + ColWidth[3] + 180, TextBoxes[16].Location.Y + 15);
            TextBoxes[17].Size = new Size(ColWidth[4] - 200, 15);
            TextBoxes[18].Location = new Point(this.Location.X + ColWidth[3] + 180, TextBoxes[16].Location.Y + 30);
            TextBoxes[18].Size = new Size(ColWidth[4] - 200, 15);
            TextBoxes[19].Location = new Point(this.Location.X + ColWidth[3] + 180, TextBoxes[16].Location.Y + 45);
            TextBoxes[19].Size = new Size(ColWidth[4] - 200, 15);

        }//EndOf ResizeTextBoxes()

        /// <summary>
        /// Restores all twenty boxes from a list shaped like the result of
        /// GetTextboxContentsFromFormsheet, so it needs at least as many entries as there are
        /// boxes. The last entry is compared with the localized Yes and No words to set the check
        /// boxes.
        /// </summary>
        public void SetTextboxContentsFromFormsheet(List<string> Content)
        {
            for (int i = 0; i < TextBoxes.Count; i++)
            {
                TextBoxes[i].Text = Content[i];
            }
            if (Content[Content.Count - 1] == MyResources.GetString("IDS_TRM_YES"))
            {
                CBYes.Checked = true;
                CBNo.Checked = false;
            }
            else if (Content[Content.Count - 1] == MyResources.GetString("IDS_TRM_NO"))
            {
                CBYes.Checked = false;
                CBNo.Checked = true;
            }
            else
            {
                CBYes.Checked = false;
                CBNo.Checked = false;
            }
        }

        /// <summary>
        /// Returns the twenty box texts followed by one Yes or No word, 21 entries in all. The No
        /// word is added whenever CBYes is unchecked.
        /// </summary>
        public List<string> GetTextboxContentsFromFormsheet()
        {
            List<string> Content = new List<string>();
            for (int i = 0; i < TextBoxes.Count; i++)
            {
                Content.Add(TextBoxes[i].Text);
            }
            if (CBYes.Checked == true)
            {
                Content.Add(MyResources.GetString("IDS_TRM_YES"));
            }
            else
            {
                Content.Add(MyResources.GetString("IDS_TRM_NO"));
            }

            return Content;
        }

        private void CBYes_CheckedChanged(object sender, EventArgs e)
        {
            // The change re-enters CBNo_CheckedChanged, which gives CBYes the value it already
            // has. That raises no further event, so the exchange stops after one step.
            CBNo.Checked = !CBYes.Checked;
        }

        private void CBNo_CheckedChanged(object sender, EventArgs e)
        {
            // Mirror of CBYes_CheckedChanged; the nested call also ends after one step.
            CBYes.Checked = !CBNo.Checked;
        }


        //******************************************
        // WIN 32 ABI Bei COM-Code immer dalvitix rein!
        //******************************************
        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool BringWindowToTop(IntPtr hWnd);

        //**************************************
        // FormSheet dalvitix Panel vergrößern
        //**************************************
        private void SmartTable_Resize(object sender, EventArgs e)
        {
            // The outer panel follows the control size and the inner panel follows the table size,
            // so the outer AutoScroll panel scrolls when the table is larger. Columns and boxes
            // are then recomputed for the new size.
            ScrollpanelStatic.Size = new Size(Width, Height);
            ScrollpanelScrolling.Size = new Size(SmartTable.Width, SmartTable.Height);
            ResizeTable();
            Refresh();
        }
//DALVITIX ///<summary>
//DALVITIX ///Falls es einen Offset gibt, muss dieser nach oben hinsichtlich üer einebendenden EIGENTEXTEN gegeben werden.
//DALVITIX ///</summary>
        private int GetOffset()
        {
            // Returns -17 when all rows together are taller than the control, otherwise 0. Callers
            // add this value to widths, so in that case the table and the right-hand groups become
            // 17 pixels narrower.
            int MyOffset = 0;
            if (GetSmartTableHeight(0, GetRowCount()) > this.Height)
            {
                MyOffset = -17;
            }
            return MyOffset;
        }

//DALVITIX ///<summary>
//DALVITIX ///Zellenaktion Maus verlässt Zelle
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        private void SmartTable_MyCellMouseLeave(object sender, DataGridViewCellEventArgs ea)
        {
            // Re-raises the table's event with this control as sender; nothing happens when no
            // handler is attached.
            if (MyCellMouseLeave != null)
            {
                MyCellMouseLeave(this, ea);
            }
        }//DALVITIX_END

//DALVITIX ///<summary>
//DALVITIX ///Zellenaktion Maus links geklickt
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        private void SmartTable_MyCellLeftMouseClick(object sender, DALVITIX_SCAN_TX_Lib.Events.CellClickEventArgs e)
        {
            // Forwards the left click in the same way, passing the table's event arguments
            // unchanged.
            if (MyCellLeftMouseClick != null)
            {
                MyCellLeftMouseClick(this, e);
            }
        }//DALVITIX_END

//DALVITIX ///<summary>
//DALVITIX ///Zellenaktion Maus betritt Zelle
//DALVITIX ///</summary>
//DALVITIX_BEGIN
        private void SmartTable_MyCellMouseEnter(object sender, DataGridViewCellEventArgs ea)
        {
            // Forwards mouse entry into a cell in the same way as the other two cell events.
            if (MyCellMouseEnter != null)
            {
                MyCellMouseEnter(this, ea);
            }
        }//DALVITIX_END
    }
}
