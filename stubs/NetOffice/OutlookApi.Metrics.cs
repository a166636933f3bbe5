// Stand-in for Outlook, the host of the metrics window, as NetOffice drives it: an e-mail shown by its ids and a new mail are recorded in a file (Application.RecordFile) instead of shown.
using System;
using System.IO;

namespace NetOffice.OutlookApi.Enums
{
    public enum OlItemType { olMailItem = 0 }
}

namespace NetOffice.OutlookApi
{
    public partial class Application : COMObject
    {
        public Application() : base(null, null) { }

        /// <summary>
        /// Each shown item adds a line here; by default outlook.txt beside the program.
        /// </summary>
        public static string RecordFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outlook.txt");

        public _NameSpace Session { get { return new _NameSpace(); } }

        public object CreateItem(Enums.OlItemType ItemType)
        {
            return new MailItem();
        }
    }

    public partial class _NameSpace
    {
        public object GetItemFromID(string EntryIDItem, object EntryIDStore = null)
        {
            return new MailItem { EntryID = EntryIDItem, StoreID = (string)EntryIDStore };
        }
    }

    public partial class MailItem
    {
        public string EntryID { get; internal set; }
        public string StoreID { get; internal set; }
        public string Subject { get; set; }
        public string HTMLBody { get; set; }

        /// <summary>
        /// An existing e-mail is recorded by its ids; a new one is written to a file beside the
        /// record, which names it.
        /// </summary>
        public void Display(object Modal = null)
        {
            string line;
            if (EntryID != null)
                line = string.Format("Display {0} {1}", EntryID, StoreID);
            else
            {
                string file = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Application.RecordFile)), string.Format("mail-{0:yyyyMMddHHmmssfff}.html", DateTime.Now));
                File.WriteAllText(file, string.Format("<!-- Subject: {0} -->{1}{2}", Subject, Environment.NewLine, HTMLBody));
                line = string.Format("Mail {0} {1}", file, Subject);
            }
            File.AppendAllText(Application.RecordFile, line + Environment.NewLine);
        }
    }
}
