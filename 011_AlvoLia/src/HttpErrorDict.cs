/*
 * Status strings the desktop client puts in a reply's stat field; the upload and share handlers
 * compare against them to decide whether to stop, retry or report.
 */
namespace AlvoLia
{
    public class HttpErrorDict
    {
        public const string  OK = "OK";
        public const string ERR_CLIENT_NOT_LOGINED = "ERR_CLIENT_NOT_LOGINED";
        public const string ERR_SERVER_EXCEPTION = "ERR_SERVER_EXCEPTION";
        /// <summary>
        /// ERR_UI_BUSY, like the two NOT_DONE statuses, makes the polling loops ask again rather
        /// than fail.
        /// </summary>
        public const string ERR_UI_BUSY = "ERR_UI_BUSY";
        /// <summary>
        /// Status sent when the upload id is not known to the client.
        /// </summary>
        public const string ERR_UPLOAD_ID_NOT_FOUND = "ERR_UPLOAD_ID_NOT_FOUND";
        public const string ERR_SHARE_ID_NOT_FOUND = "ERR_SHARE_ID_NOT_FOUND";
        /// <summary>
        /// The cancel statuses end polling: the upload one with a message, the share one silently.
        /// </summary>
        public const string ERR_UPLOAD_CANCEL = "ERR_UPLOAD_CANCEL";
        public const string ERR_SHARE_CANCEL = "ERR_SHARE_CANCEL";
        public const string ERR_UPLOAD_NOT_DONE = "ERR_UPLOAD_NOT_DONE";
        public const string ERR_SHARE_NOT_DONE = "ERR_SHARE_NOT_DONE";
        public const string ERR_SHARE_NOT_CHOOSE = "ERR_SHARE_NOT_CHOOSE";
        public const string ERR_UPLOAD_FAILED = "ERR_UPLOAD_FAILED";
        public const string ERR_SHARE_FAILED = "ERR_SHARE_FAILED";
    }
}
