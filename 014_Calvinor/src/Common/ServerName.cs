namespace Calvinor.Common
{
    /// <summary>
    /// Message names used with the peer. The open-check reply starts with a capital letter, unlike
    /// the others.
    /// </summary>
    class ServerName
    {
        public static string OPEN_FILE = "openFile";
        public static string OPEN_FILE_RET = "openFileRet";
        public static string FILE_CLOSED = "fileClosed";
        public static string FILE_CLOSED_RET = "fileClosedRet";
        public static string CHECK_FILE_OPEN = "checkFileIsOpen";
        public static string CHECK_FILE_OPEN_RET = "CheckFileOpenRet";
        public static string FILE_CHANGED = "fileChanged";
        public static string FILE_CHANGED_RET = "fileChangedRet";
    }
}
