using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Metrics;

namespace std
{
    /// <summary>
    /// The layout of an MSVC std::wstring: up to 7 characters inline in the first 16 bytes or,
    /// from capacity 8, a pointer to the characters there; then the size and the capacity.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 24)]
    public unsafe struct wstring
    {
        [FieldOffset(0)]
        public char* pointer;
        [FieldOffset(16)]
        public uint size;
        [FieldOffset(20)]
        public uint capacity;

        public static void Assign(wstring* s, string value)
        {
            s->size = (uint)value.Length;
            if (value.Length < 8)
            {
                s->capacity = 7;
                char* chars = (char*)s;
                for (int i = 0; i < value.Length; i++)
                    chars[i] = value[i];
                chars[value.Length] = '\0';
            }
            else
            {
                s->capacity = (uint)value.Length;
                s->pointer = (char*)Marshal.StringToHGlobalUni(value);
            }
        }

        public static string Read(wstring* s)
        {
            return new string(s->capacity >= 8u ? s->pointer : (char*)s);
        }

        public static void Free(wstring* s)
        {
            if (s->capacity >= 8u)
                Marshal.FreeHGlobal((IntPtr)s->pointer);
            s->size = 0;
            s->capacity = 7;
        }
    }
}

public enum LogLevel
{
    Error = 1,
    Info = 2,
    LOGLEVEL_ERROR = Error,
    LOGLEVEL_DETAILED = Info
}

/// <summary>
/// The statistics of one mailbox report, at the byte offsets MetricsReportViewer reads. Each
/// list is a pointer to its items followed, 8 bytes on, by their count.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 828)]
public unsafe struct CMetricsStats
{
    [FieldOffset(0)] public int m_firstEmailDate;
    [FieldOffset(4)] public int m_lastEmailDate;
    [FieldOffset(8)] public fixed int m_sentPerHour[24];
    [FieldOffset(104)] public fixed int m_receivedPerHour[24];
    [FieldOffset(204)] public fixed int m_sentPerWeekday[7];
    /// <summary>
    /// Sent and received count of each hour from m_trafficFirstHour on, in pairs.
    /// </summary>
    [FieldOffset(232)] public IntPtr m_traffic;
    [FieldOffset(240)] public int m_trafficCount;
    /// <summary>
    /// Local hours since 1970-01-01 of the first e-mail.
    /// </summary>
    [FieldOffset(244)] public int m_trafficFirstHour;
    [FieldOffset(300)] public fixed int m_receivedPerWeekday[7];
    [FieldOffset(328)] public std.wstring m_filters;
    [FieldOffset(392)] public int m_totalReceived;
    [FieldOffset(396)] public int m_totalSent;
    [FieldOffset(400)] public int m_days;
    [FieldOffset(404)] public int m_weeks;
    /// <summary>
    /// Conversations of 1 to 49 e-mails, by length.
    /// </summary>
    [FieldOffset(408)] public fixed int m_conversationLengths[49];
    [FieldOffset(604)] public int m_conversations;
    [FieldOffset(608)] public int m_conversationEmails;
    [FieldOffset(612)] public IntPtr m_topCategories;
    [FieldOffset(624)] public IntPtr m_topSent;
    [FieldOffset(636)] public IntPtr m_topReceived;
    /// <summary>
    /// Minutes before the first reply sent, and received, of each conversation that has one.
    /// </summary>
    [FieldOffset(648)] public IntPtr m_replySent;
    [FieldOffset(660)] public IntPtr m_replyReceived;
    [FieldOffset(760)] public fixed int m_sentWords[8];
    [FieldOffset(796)] public fixed int m_receivedWords[8];

    /// <summary>
    /// Upper bounds of the word-count buckets; the last one takes the rest.
    /// </summary>
    public static readonly int[] WordBuckets = { 10, 30, 50, 75, 100, 200, 400, int.MaxValue };
}

/// <summary>
/// The add-in core's report: the database it was computed from, its statistics and its log.
/// </summary>
public unsafe struct CMetricsReportImpl
{
    public std.wstring m_dbAbsolutePath;
    public std.wstring m_logPath;
    public CMetricsStats* m_pStats;

    /// <summary>
    /// Computes the statistics of the database at dbPath ("" for none) into native memory.
    /// </summary>
    public static CMetricsReportImpl* Create(string dbPath, string logPath)
    {
        CMetricsReportImpl* pReport = (CMetricsReportImpl*)Marshal.AllocHGlobal(sizeof(CMetricsReportImpl));
        std.wstring.Assign(&pReport->m_dbAbsolutePath, dbPath == "" ? "" : Path.GetFullPath(dbPath));
        std.wstring.Assign(&pReport->m_logPath, logPath);
        CMetricsStats* s = (CMetricsStats*)Marshal.AllocHGlobal(sizeof(CMetricsStats));
        Marshal.Copy(new byte[sizeof(CMetricsStats)], 0, (IntPtr)s, sizeof(CMetricsStats));
        pReport->m_pStats = s;
        if (dbPath != "")
            ComputeStats(s, std.wstring.Read(&pReport->m_dbAbsolutePath));
        else
            std.wstring.Assign(&s->m_filters, "");
        return pReport;
    }

    static void ComputeStats(CMetricsStats* s, string dbPath)
    {
        using (SQLiteConnection connection = new SQLiteConnection("Read Only=True;Data Source=" + dbPath))
        {
            connection.Open();
            Func<string, List<object[]>> query = sql =>
            {
                List<object[]> rows = new List<object[]>();
                using (SQLiteCommand command = new SQLiteCommand(sql, connection))
                using (SQLiteDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        object[] row = new object[reader.FieldCount];
                        reader.GetValues(row);
                        rows.Add(row.Select(v => v is DBNull ? null : v).ToArray());
                    }
                return rows;
            };
            Func<object, int> toInt = v => v == null ? 0 : Convert.ToInt32(v);

            foreach (object[] row in query("SELECT MIN(EmailDate), MAX(EmailDate) FROM tblEmails"))
            {
                s->m_firstEmailDate = toInt(row[0]);
                s->m_lastEmailDate = toInt(row[1]);
            }
            foreach (object[] row in query("SELECT CAST(STRFTIME('%H', EmailDate, 'unixepoch', 'localtime') AS INTEGER), Received, COUNT(*) FROM tblEmails GROUP BY 1, 2"))
                (toInt(row[1]) != 0 ? s->m_receivedPerHour : s->m_sentPerHour)[toInt(row[0])] = toInt(row[2]);
            foreach (object[] row in query("SELECT CAST(STRFTIME('%w', EmailDate, 'unixepoch', 'localtime') AS INTEGER), Received, COUNT(*) FROM tblEmails GROUP BY 1, 2"))
                (toInt(row[1]) != 0 ? s->m_receivedPerWeekday : s->m_sentPerWeekday)[toInt(row[0])] = toInt(row[2]);
            foreach (object[] row in query("SELECT Received, COUNT(*) FROM tblEmails GROUP BY 1"))
                *(toInt(row[0]) != 0 ? &s->m_totalReceived : &s->m_totalSent) = toInt(row[1]);

            DateTime first = LocalTime(s->m_firstEmailDate), last = LocalTime(s->m_lastEmailDate);
            s->m_days = (last.Date - first.Date).Days + 1;
            s->m_weeks = (s->m_days + 6) / 7;

            // Traffic per local hour from the first e-mail's hour to the last one's
            List<object[]> hours = query("SELECT CAST(STRFTIME('%s', EmailDate, 'unixepoch', 'localtime') AS INTEGER) / 3600, Received, COUNT(*) FROM tblEmails GROUP BY 1, 2");
            if (hours.Count > 0)
            {
                int firstHour = hours.Min(r => toInt(r[0]));
                int count = hours.Max(r => toInt(r[0])) - firstHour + 1;
                int* traffic = (int*)Marshal.AllocHGlobal(count * 8);
                Marshal.Copy(new int[count * 2], 0, (IntPtr)traffic, count * 2);
                foreach (object[] row in hours)
                    traffic[(toInt(row[0]) - firstHour) * 2 + (toInt(row[1]) != 0 ? 1 : 0)] = toInt(row[2]);
                s->m_traffic = (IntPtr)traffic;
                s->m_trafficCount = count;
                s->m_trafficFirstHour = firstHour;
            }

            foreach (object[] row in query("SELECT EmailCount, COUNT(*) FROM tblThreads GROUP BY 1"))
            {
                int length = toInt(row[0]);
                if (length >= 1 && length <= 49)
                    s->m_conversationLengths[length - 1] = toInt(row[1]);
                s->m_conversations += toInt(row[1]);
                s->m_conversationEmails += length * toInt(row[1]);
            }
            SetIntList(&s->m_replySent, query("SELECT MinBeforeFirstReplySent FROM tblThreads WHERE MinBeforeFirstReplySent IS NOT NULL").Select(r => toInt(r[0])).ToList());
            SetIntList(&s->m_replyReceived, query("SELECT MinBeforeFirstReplyReceived FROM tblThreads WHERE MinBeforeFirstReplyReceived IS NOT NULL").Select(r => toInt(r[0])).ToList());

            foreach (object[] row in query("SELECT WordCount, Received FROM tblEmails WHERE WordCount IS NOT NULL"))
            {
                int bucket = Array.FindIndex(CMetricsStats.WordBuckets, max => toInt(row[0]) <= max);
                (toInt(row[1]) != 0 ? s->m_receivedWords : s->m_sentWords)[bucket]++;
            }

            // The top lists name an address as the e-mail list shows it, so a filter on it matches
            const string name = "CASE T2.Name WHEN '' THEN T2.EmailAddress ELSE T2.Name || ' <' || T2.EmailAddress || '>' END";
            SetTopList(&s->m_topSent, query("SELECT " + name + ", COUNT(*) FROM tblEmails T1 INNER JOIN tblRecipients T3 ON T1.EmailID = T3.EmailID " +
                "INNER JOIN tblEmailAddresses T2 ON T3.EmailAddressID = T2.EmailAddressID WHERE T1.Received = 0 GROUP BY T2.EmailAddressID ORDER BY 2 DESC, 1 LIMIT 10"));
            SetTopList(&s->m_topReceived, query("SELECT " + name + ", COUNT(*) FROM tblEmails T1 INNER JOIN tblEmailAddresses T2 ON T1.SenderEmailAddressID = T2.EmailAddressID " +
                "WHERE T1.Received = 1 GROUP BY T2.EmailAddressID ORDER BY 2 DESC, 1 LIMIT 10"));
            SetTopList(&s->m_topCategories, query("SELECT Categories FROM tblEmails WHERE Categories IS NOT NULL AND Categories <> ''")
                .SelectMany(r => ((string)r[0]).Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries)).Select(c => c.Trim())
                .GroupBy(c => c).OrderByDescending(g => g.Count()).ThenBy(g => g.Key).Take(10).Select(g => new object[] { g.Key, g.Count() }).ToList());

            string folders = string.Join(", ", query("SELECT Path FROM tblFolders ORDER BY Path").Select(r => (string)r[0]));
            std.wstring.Assign(&s->m_filters, folders.Length > 0 ? "Folders: " + folders : "");
        }
    }

    public static DateTime LocalTime(int unixDate)
    {
        return EmailData.UnixEpoch.AddSeconds(unixDate).ToLocalTime();
    }

    /// <summary>
    /// A list's count sits 8 bytes after its pointer.
    /// </summary>
    public static int* Count(IntPtr* list)
    {
        return (int*)((byte*)list + 8);
    }

    static void SetIntList(IntPtr* list, List<int> values)
    {
        int* items = (int*)Marshal.AllocHGlobal(Math.Max(values.Count, 1) * 4);
        for (int i = 0; i < values.Count; i++)
            items[i] = values[i];
        *list = (IntPtr)items;
        *Count(list) = values.Count;
    }

    /// <summary>
    /// Items of 28 bytes: the name as a wstring, the count at byte 24.
    /// </summary>
    static void SetTopList(IntPtr* list, List<object[]> rows)
    {
        byte* items = (byte*)Marshal.AllocHGlobal(Math.Max(rows.Count, 1) * 28);
        for (int i = 0; i < rows.Count; i++)
        {
            std.wstring.Assign((std.wstring*)(items + i * 28), (string)rows[i][0]);
            *(int*)(items + i * 28 + 24) = Convert.ToInt32(rows[i][1]);
        }
        *list = (IntPtr)items;
        *Count(list) = rows.Count;
    }

    public void Log(LogLevel level, string message)
    {
        fixed (std.wstring* logPath = &m_logPath)
            File.AppendAllText(std.wstring.Read(logPath), string.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}{3}", DateTime.Now, level, message, Environment.NewLine));
    }

    public CMetricsStats* get_stats()
    {
        return m_pStats;
    }

    /// <summary>
    /// Outlook, the host, shows the e-mail of these ids.
    /// </summary>
    public void OpenOutlookItem(string entryID, string storeEntryID)
    {
        using (NetOffice.OutlookApi.Application outlook = new NetOffice.OutlookApi.Application())
            ((NetOffice.OutlookApi.MailItem)outlook.Session.GetItemFromID(entryID, storeEntryID)).Display();
    }

    public void Dispose()
    {
        CMetricsStats* s = m_pStats;
        if (s == null)
            return;
        foreach (IntPtr* list in new[] { &s->m_topCategories, &s->m_topSent, &s->m_topReceived })
        {
            for (int i = 0; i < *Count(list); i++)
                std.wstring.Free((std.wstring*)((byte*)*list + i * 28));
        }
        foreach (IntPtr p in new[] { s->m_topCategories, s->m_topSent, s->m_topReceived, s->m_replySent, s->m_replyReceived, s->m_traffic })
            Marshal.FreeHGlobal(p);
        std.wstring.Free(&s->m_filters);
        Marshal.FreeHGlobal((IntPtr)s);
        m_pStats = null;
        fixed (CMetricsReportImpl* self = &this)
        {
            std.wstring.Free(&self->m_dbAbsolutePath);
            std.wstring.Free(&self->m_logPath);
        }
    }
}

public static unsafe class Module1
{
    public static void LogMessage(CMetricsReportImpl* pReport, LogLevel level, string message)
    {
        pReport->Log(level, message);
    }

    /// <summary>
    /// Frees native memory handed out by the marshalling helpers.
    /// </summary>
    public static void vo(sbyte* p)
    {
        Marshal.FreeHGlobal((IntPtr)p);
    }
}
