/*
 * Defines the types used to report errors: a parameter struct naming the message destination, text
 * and title resource identifiers and buttons; bit-flag error codes; and the destination choices.
 */
using System.Windows.Forms;

namespace Projektsoftware
{
    public struct ErrorHandlingPar
    {
        public MsgContainer MessageContainer;
        public string MessageTextResourceID;
        public string MessageTitleResourceID;
        public MessageBoxButtons MessageButton;
    }

    /// <summary>
    /// Each constant except NONE sets exactly one distinct bit, so errors combine with bitwise OR
    /// into one uint and are tested with AND, e.g. T3_OPEN | T3_READ equals 3.
    /// </summary>
    public struct ErrorTyp
    {
        public const uint NONE              = 0b_00000000_00000000_00000000;
        //Datei öffnen
        public const uint T3_OPEN           = 0b_00000000_00000000_00000001;
        public const uint T3_READ           = 0b_00000000_00000000_00000010;
        public const uint T3_ALREADY_READ   = 0b_00000000_00000000_00000100;
        //Datei schreiben
        public const uint T3_WRITE          = 0b_00000000_00000000_00001000;
        public const uint T3_SAVE           = 0b_00000000_00000000_00010000;
        public const uint PDF_CREATE        = 0b_00000000_00000000_00100000;
        public const uint PDF_SAVE          = 0b_00000000_00000000_01000000;
        public const uint PDF_OPEN          = 0b_00000000_00000000_10000000;
        public const uint EXCEL_CREATE      = 0b_00000000_00000001_00000000;
        public const uint EXCEL_SAVE        = 0b_00000000_00000010_00000000;
        public const uint EXCEL_OPEN        = 0b_00000000_00000100_00000000;
        //Eingabe
        public const uint INVALID_INPUT     = 0b_00000000_00001000_00000000;
        /// <summary>
        /// This is bit 12, value 4096, the highest bit in use.
        /// </summary>
        public const uint PERMISSION_DENIED = 0b_00000000_00010000_00000000;
    }

    public enum MsgContainer
    {
        Nothing,
        Dialog,
        Status,
    }
}
