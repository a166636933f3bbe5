/*
 * Holds the layout data for a printed measurement form sheet: fonts, cell alignments, merge
 * ranges, column widths, row heights and the localized texts of 19 label cells. Every value except
 * the labels is fixed by field initializers, and the constructor fills Labels from the
 * application's resource strings. Labels, FontStyle, Alignment, MergCells and MergCellsLogo each
 * hold 19 entries, so one index in 0..18 is valid in all of them. The class draws nothing itself
 * and only carries values.
 */
using System.Windows.Forms;
using System.Drawing;
using Projektsoftware.Properties;
using System.Resources;
using SelfMadeControls;
namespace Projektsoftware
{
    /// <summary>
    /// Only Labels is set at run time, so each new instance reads its texts from the resources
    /// again when it is constructed.
    /// </summary>
    class FormSheetStyle
    {
        /// <summary>
        /// The sizes are in pixels because of GraphicsUnit.Pixel, not in points. StdHeader,
        /// Standard and StdFooter have equal settings but are separate objects, so one can be
        /// changed without the others.
        /// </summary>
        private static Font Headline = new Font("Tahoma", 16, System.Drawing.FontStyle.Bold, GraphicsUnit.Pixel);
        private static Font StdHeader = new Font("Tahoma", 12, System.Drawing.FontStyle.Regular, GraphicsUnit.Pixel);
        private static Font FormSheet = new Font("Tahoma", 14, System.Drawing.FontStyle.Bold, GraphicsUnit.Pixel);
        private static Font Standard = new Font("Tahoma", 12, System.Drawing.FontStyle.Regular, GraphicsUnit.Pixel);
        private static Font StdFooter = new Font("Tahoma", 12, System.Drawing.FontStyle.Regular, GraphicsUnit.Pixel);
        /// <summary>
        /// These short aliases keep the 19-entry Alignment initializer on a single readable line.
        /// </summary>
        private static DataGridViewContentAlignment MC = DataGridViewContentAlignment.MiddleCenter;
        private static DataGridViewContentAlignment TL = DataGridViewContentAlignment.TopLeft;
        private static DataGridViewContentAlignment ML = DataGridViewContentAlignment.MiddleLeft;

        /// <summary>
        /// This field is static but is reassigned by every constructor call, so it holds the
        /// manager of the most recently built instance.
        /// </summary>
        private static ResourceManager MyResources;

        /// <summary>
        /// These values are shared by all instances. LastCol (8) is the highest column index used
        /// in both merge tables.
        /// </summary>
        public static int FirstStationRow = 14;
        public static int TableMeasValueRowHeight = 19;
        public static int LastCol = 8;
        public SelfMadeControls.PagePorperties.Orientation PageFormat;
        public string[] Labels;
        public double[] Edge = new double[4]{2.5,2.5,1,1};
        public int[] ColWidth = new int[3]{50, 56, 175};
        public int TableWidth = 617;
        public int TableHeight = 418;
        /// <summary>
        /// The third entry copies TableMeasValueRowHeight when the instance is built, so a later
        /// change to that static field does not alter the RowHeight of instances that already
        /// exist.
        /// </summary>
        public int[] RowHeight = new int[3] { 35, 26, TableMeasValueRowHeight };
        public int ColCount = 4;

        /// <summary>
        /// There are four numbers per entry and 19 entries. The first and third values stay in
        /// 0..18, and the second and fourth stay in 0..LastCol.
        /// </summary>
        public int[,] MergCells = new int[,] 
        {
            {0,0,0,8},
            {0,0,0,0},
            {1, 0, 4, 3},
            {1, 4, 4, 7},
            {1, 8, 1, 8},
            {2, 8, 5, 8},
            {5,0,5,7},
            {6,0,6,8},
            {7,0,7,8},
            {9,0,9,2},
            {10,0,12,0},
            {10,1,12,1},
            {10,2,12,2},
            {9,3,10,3},
            {9,4,10,7},
            {9,8,12,8},
            {14,0,14,8},
            {15,0,18,5},
            {15,6,18,8}
        };
        /// <summary>
        /// This table matches MergCells except in four of the first six entries: row 0 stops at
        /// column 7, column 8 of rows 0–1 gets its own entry, and the column-8 entries below it
        /// start one row later, at {2,8,2,8} and {3,8,5,8}.
        /// </summary>
        public int[,] MergCellsLogo = new int[,]
        {
            {0,0,0,7},
            {0,8,1,8},
            {1, 0, 4, 3},
            {1, 4, 4, 7},
            {2, 8, 2, 8},
            {3, 8, 5, 8},
            {5,0,5,7},
            {6,0,6,8},
            {7,0,7,8},
            {9,0,9,2},
            {10,0,12,0},
            {10,1,12,1},
            {10,2,12,2},
            {9,3,10,3},
            {9,4,10,7},
            {9,8,12,8},
            {14,0,14,8},
            {15,0,18,5},
            {15,6,18,8}
        };
        /// <summary>
        /// Static fields are initialized before the first instance exists, so none of these
        /// references is null. Every instance's array points at the same five Font objects.
        /// </summary>
        public Font[] FontStyle = new Font[19]
        {
            Headline, StdHeader, StdHeader, StdHeader, StdHeader, StdHeader,
            FormSheet, StdHeader, StdHeader, Standard, Standard, Standard,
            Standard, Standard, Standard, Standard, Standard, StdFooter, StdFooter 
        };
        /// <summary>
        /// Each entry pairs with the label of the same index. For example, index 0 (the headline)
        /// is centred, and indexes 2 to 5 are top-left.
        /// </summary>
        public DataGridViewContentAlignment[] Alignment = new DataGridViewContentAlignment[19]
        {
            MC, MC, TL, TL, TL, TL, MC, ML, ML, MC, MC, MC, MC, MC, MC, MC, ML, ML, ML
        };
        public int PixelCount = 670;

        public FormSheetStyle()
        {
            // The base name is resolved in the assembly that contains the Resources class.
            MyResources = new ResourceManager("Projektsoftware.Properties.Resources", typeof(Resources).Assembly);
            // "\r\n" breaks the text into lines inside one cell. Index 1 is deliberately blank.
            // Indexes 4 and 10 use the same key, and only index 4 gets a colon. The spaces in
            // index 16 separate its two parts on one line.
            this.Labels = new string[19]
            {
                MyResources.GetString("IDS_TRM_ELECTRONIC_MEASURMENT"),
                "",
                MyResources.GetString("IDS_TRM_CONTRACTOR") + ":",
                MyResources.GetString("IDS_TRM_ORDERING_PARTY") + ":",
                MyResources.GetString("IDS_TRM_NUMBER") + ":",
                MyResources.GetString("IDS_TRM_REGULATORY_SIGN") + ":",              
                MyResources.GetString("IDS_TRM_MEAS_SHEET"),
                MyResources.GetString("IDS_TRM_DESCR_CONSTRUCTION") + ":",
                MyResources.GetString("IDS_TRM_DESCR_WORK") + ":",
                MyResources.GetString("IDS_TRM_MEAS_POSITION"),
                MyResources.GetString("IDS_TRM_NUMBER"),
                MyResources.GetString("IDS_TRM_STATION"),
                MyResources.GetString("IDS_TRM_POSITION_TO_CENTERLINE1") + "\r\n" +
                MyResources.GetString("IDS_TRM_POSITION_TO_CENTERLINE2") + "\r\n" +
                MyResources.GetString("IDS_TRM_POSITION_TO_CENTERLINE3"),
                MyResources.GetString("IDS_TRM_SINGLE_MEAS1") + "\r\n" +
                MyResources.GetString("IDS_TRM_SINGLE_MEAS2"),
                MyResources.GetString("IDS_TRM_SUM_MEAS"),
                MyResources.GetString("IDS_TRM_COMMENTS"),
                MyResources.GetString("IDS_TRM_TEST_RESULT") + ":            " + MyResources.GetString("IDS_TRM_PASSED") + ":",
                MyResources.GetString("IDS_TRM_DEVICE_TYPE") + ":\r\n" +
                MyResources.GetString("IDS_TRM_REFLECTOR_KIND") + ":\r\n\r\n" +
                MyResources.GetString("IDS_TRM_LAST_CALIBRATION") + ":",
                MyResources.GetString("IDS_TRM_ACCOMPLISHED") + ":\r\n" +
                MyResources.GetString("IDS_TRM_FOR_CONTRACTOR") + ":\r\n" +
                MyResources.GetString("IDS_TRM_FOR_ORDERING_PARTY") + ":\r\n" +
                MyResources.GetString("IDS_TRM_DATE") + ":"
            }; 
        }
    }
}
