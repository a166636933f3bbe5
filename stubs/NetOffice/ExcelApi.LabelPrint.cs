// Stand-in for Excel's sheets and cells as NetOffice drives them: the workbook's cells are read and written with ClosedXML.
using ClosedXML.Excel;
using System;

namespace NetOffice.ExcelApi
{
    public partial class Workbooks
    {
        public void Close() { }
    }

    public partial class Workbook
    {
        XLWorkbook book;

        internal XLWorkbook Book { get { return book ?? (book = new XLWorkbook(FullName)); } }

        public void Save()
        {
            Book.Save();
        }
    }

    public partial class Sheets
    {
        /// <summary>
        /// A sheet by its name or its 1-based position.
        /// </summary>
        public Worksheet this[object index]
        {
            get
            {
                IXLWorksheet sheet = index is string ? Workbook.Book.Worksheet((string)index) : Workbook.Book.Worksheet(Convert.ToInt32(index));
                return new Worksheet { Name = sheet.Name, Sheet = sheet };
            }
        }
    }

    public partial class Worksheet
    {
        internal IXLWorksheet Sheet;

        /// <summary>
        /// From A1 to the last used row and column.
        /// </summary>
        public Range UsedRange
        {
            get
            {
                IXLRow row = Sheet.LastRowUsed();
                IXLColumn column = Sheet.LastColumnUsed();
                return new Range { Sheet = Sheet, RowCount = row == null ? 0 : row.RowNumber(), ColumnCount = column == null ? 0 : column.ColumnNumber() };
            }
        }

        public Range Cells { get { return new Range { Sheet = Sheet }; } }
    }

    public partial class Range
    {
        internal IXLWorksheet Sheet;
        internal int Row = 1, Column = 1, RowCount, ColumnCount;

        public Range this[object RowIndex, object ColumnIndex]
        {
            get { return new Range { Sheet = Sheet, Row = Convert.ToInt32(RowIndex), Column = Convert.ToInt32(ColumnIndex), RowCount = 1, ColumnCount = 1 }; }
        }

        public Range Rows { get { return new Range { Sheet = Sheet, Row = Row, Column = Column, RowCount = RowCount, ColumnCount = RowCount }; } }

        public Range Columns { get { return new Range { Sheet = Sheet, Row = Row, Column = Column, RowCount = ColumnCount, ColumnCount = ColumnCount }; } }

        public int Count { get { return RowCount; } }

        /// <summary>
        /// The cell's value; Nothing for an empty cell. A date reads as a date.
        /// </summary>
        public object Value
        {
            get
            {
                IXLCell cell = Sheet.Cell(Row, Column);
                return cell.IsEmpty() ? null : cell.Value;
            }
            set { Sheet.Cell(Row, Column).Value = value; }
        }

        /// <summary>
        /// The cell's value with dates as their serial numbers.
        /// </summary>
        public object Value2
        {
            get
            {
                IXLCell cell = Sheet.Cell(Row, Column);
                return cell.DataType == XLDataType.DateTime ? (object)cell.GetDateTime().ToOADate() : Value;
            }
            set { Value = value; }
        }
    }
}
