/*
 * Builds the filtering part of an email query from filter objects. Each EmailsFilter subclass
 * supplies three matching pieces: a SQL condition over the aliases T1, T2 and T4 with named
 * parameters, a phrase for a readable description, and a BindParameters step that adds the
 * parameters its condition names. CombinedFilter holds one chart filter and one text filter, joins
 * their conditions with WHERE and AND, and passes the description and binding calls on in the same
 * order. NeedsThreadInfo marks conditions that read conversation columns under T4, and the
 * optional-column members let a filter name one extra value and its column title.
 */
using System.Text;
using System;
using System.Data.SQLite;
using System.Diagnostics;
using System.Data;

namespace Metrics
{
    /// <summary>
    /// AddFilter and BindParameters must agree on parameter names, because the condition text only
    /// refers to them. AddFilterDesc appends a fragment, mostly with a leading space, that
    /// continues a sentence the caller has started.
    /// </summary>
    public abstract class EmailsFilter
    {
        public enum OptionalColumn
        {
            None,
            EmailAge,
            FirstReply,
            WordCount
        }

        public abstract void AddFilter(StringBuilder cmd);
        public abstract void AddFilterDesc(StringBuilder sb);
        public abstract void BindParameters(SQLiteCommand cmd);
        /// <summary>
        /// True when the condition reads T4 columns; the default fits filters that use only T1 and
        /// T2.
        /// </summary>
        public virtual bool NeedsThreadInfo()
        { return false; }
        /// <summary>
        /// By default a filter names no extra column and its column name is null.
        /// </summary>
        public virtual OptionalColumn GetOptionalColumn()
        { return OptionalColumn.None; }
        public virtual string GetOptionalColumnName()
        { return null; }
    }

    /// <summary>
    /// Matches emails whose date lies in the half-open range from &lt;= date &lt; to.
    /// </summary>
    public class TimeIntervalFilter : EmailsFilter
    {
        private DateTime m_from;
        private DateTime m_to;
        private string m_filterDesc;

        public TimeIntervalFilter(DateTime from, DateTime to, string filterDesc)
        {
            m_from = from;
            m_to = to;
            m_filterDesc = filterDesc;
        }

        public override void AddFilter(StringBuilder cmd)
        {
            cmd.Append("T1.EmailDate >= @from AND T1.EmailDate < @to");
        }
        public override void AddFilterDesc(StringBuilder sb)
        {
            sb.Append(' ');
            sb.Append(m_filterDesc);
        }
        /// <summary>
        /// EmailDate is compared as Unix seconds, so both bounds are converted to UTC and counted
        /// in seconds from the Unix epoch; one day after the epoch binds 86400. ToUniversalTime
        /// treats a DateTime of Unspecified kind as local, and the int cast drops fractions of a
        /// second.
        /// </summary>
        public override void BindParameters(SQLiteCommand cmd)
        {
            DateTime EPOCH = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

            SQLiteParameter fromParam = cmd.Parameters.Add("@from", DbType.Int32);
            var ts1 = (m_from.ToUniversalTime() - EPOCH);
            int from = (int)ts1.TotalSeconds;
            fromParam.Value = from;

            SQLiteParameter toParam = cmd.Parameters.Add("@to", DbType.Int32);
            var ts2 = (m_to.ToUniversalTime() - EPOCH);
            int to = (int)ts2.TotalSeconds;
            toParam.Value = to;

            // Logs each bound both as a DateTime and as the bound seconds; Debug.WriteLine runs
            // only in builds with DEBUG defined.
            object[] param = { m_from, from, m_to, to };
            Debug.WriteLine("Time interval filter, from {0} ({1}), to {2} ({3})",param);
        }
    }

    /// <summary>
    /// Matches emails from one local-time hour of any day; m_hour runs from 0 to 23.
    /// </summary>
    public class HourFilter : EmailsFilter
    {
        private int m_hour;

        public HourFilter(int hour)
        {
            m_hour = hour;
        }

        public override void AddFilter(StringBuilder cmd)
        {
            // EmailDate is read as Unix seconds, shifted to local time, and its hour is taken as
            // an integer.
            cmd.Append("CAST(STRFTIME('%H', T1.EmailDate, 'unixepoch', 'localtime') AS INTEGER) >= @hourFrom");

            // Hour 23 gets no upper bound, because %H never exceeds 23 and @hourTo would be 24.
            // Example for 9: 9 <= hour < 10.
            if (m_hour < 23)
                cmd.Append(" AND CAST(STRFTIME('%H', T1.EmailDate, 'unixepoch', 'localtime') AS INTEGER) < @hourTo");
        }
        /// <summary>
        /// Example: 13 gives between 1 PM and 2 PM, while 23 wraps round to between 11 PM and 12
        /// AM.
        /// </summary>
        public override void AddFilterDesc(StringBuilder sb)
        {
            sb.Append(" between ");
            AddHour(sb, m_hour);
            sb.Append(" and ");
            AddHour(sb, m_hour == 23 ? 0 : (m_hour + 1));
        }
        /// <summary>
        /// Converts to the 12-hour clock: 0 gives 12 AM, 1 to 11 keep their number with AM, 12
        /// gives 12 PM, and 13 to 23 lose 12 and get PM, so 15 gives 3 PM.
        /// </summary>
        private static void AddHour(StringBuilder sb, int hour)
        {
            if (hour == 0)
                sb.Append("12 AM");
            else if (hour < 12)
            {
                sb.Append(hour);
                sb.Append(" AM");
            }
            else if (hour == 12)
                sb.Append("12 PM");
            else
            {
                sb.Append(hour - 12);
                sb.Append(" PM");
            }
        }
        public override void BindParameters(SQLiteCommand cmd)
        {
            cmd.Parameters.Add("@hourFrom", DbType.Int32).Value = m_hour;
            if (m_hour < 23)
                cmd.Parameters.Add("@hourTo", DbType.Int32).Value = m_hour + 1;
        }
    }

    /// <summary>
    /// Matches one day of the week in local time; SQLite's %w gives 0 for Sunday through 6 for
    /// Saturday.
    /// </summary>
    public class WeekdayFilter : EmailsFilter
    {
        private int m_weekday;

        public WeekdayFilter(int weekday)
        {
            m_weekday = weekday;
        }

        public override void AddFilter(StringBuilder cmd)
        {
            cmd.Append("CAST(STRFTIME('%w', T1.EmailDate, 'unixepoch', 'localtime') AS INTEGER) = @weekday");
        }

        public override void AddFilterDesc(StringBuilder sb)
        {
            sb.Append(" on ");
            // DayOfWeek counts the same way, with Sunday as 0, so the cast yields the matching day
            // name; 1 gives Monday.
            sb.Append((DayOfWeek)m_weekday);
        }

        public override void BindParameters(SQLiteCommand cmd)
        {
            cmd.Parameters.Add("@weekday", DbType.Int32).Value = m_weekday;
        }
    }

    /// <summary>
    /// Matches emails by a text found in the recipients of sent mail or in the sender of received
    /// mail.
    /// </summary>
    public class EmailAddressFilter : EmailsFilter
    {
        private string m_nameAndEmailAddress;
        private string m_emailAddressFilter;
        /// <summary>
        /// True selects outgoing emails (Received = 0) and searches their recipients; false selects
        /// incoming ones and searches the sender.
        /// </summary>
        private bool m_sent;

        public EmailAddressFilter(string nameAndEmailAddress, bool sent)
        {
            m_nameAndEmailAddress = nameAndEmailAddress;
            m_sent = sent;
            // The name is matched anywhere in the sender or the list of recipients
            m_emailAddressFilter = "%" + nameAndEmailAddress + "%";
        }

        /// <summary>
        /// Both branches use the one parameter, so BindParameters does not depend on m_sent.
        /// COLLATE NOCASE makes the match ignore letter case.
        /// </summary>
        public override void AddFilter(StringBuilder cmd)
        {
            if (m_sent)
                cmd.Append("T1.Received = 0 AND T2.Recipients COLLATE NOCASE LIKE @emailAddress");
            else
                cmd.Append("T1.Received = 1 AND Sender COLLATE NOCASE LIKE @emailAddress");
        }
        public override void AddFilterDesc(StringBuilder sb)
        {
            if (m_sent)
            {
                sb.Append(" sent to \"");
                sb.Append(m_nameAndEmailAddress);
                sb.Append('"');
            }
            else
            {
                sb.Append(" received from \"");
                sb.Append(m_nameAndEmailAddress);
                sb.Append('"');
            }
        }
        public override void BindParameters(SQLiteCommand cmd)
        {
            cmd.Parameters.Add("@emailAddress", DbType.String).Value = m_emailAddressFilter;
        }
    }

    /// <summary>
    /// Finds a text in the subject, sender or recipients, treating %, _ and backslash in the search
    /// as plain characters.
    /// </summary>
    public class TextFilter : EmailsFilter
    {
        private string m_search;

        public TextFilter(string search)
        {
            m_search = search;
        }

        public override void AddFilter(StringBuilder cmd)
        {
            // All three fields share the one @search parameter; in the SQL text the escape
            // character is a single backslash.
            cmd.Append("(T1.Subject COLLATE NOCASE LIKE @search ESCAPE '\\' OR Sender COLLATE NOCASE LIKE @search ESCAPE '\\' OR T2.Recipients COLLATE NOCASE LIKE @search ESCAPE '\\')");
        }
        public override void AddFilterDesc(StringBuilder sb)
        {
            sb.Append(" containing \"");
            sb.Append(m_search);
            sb.Append('"');
        }
        public override void BindParameters(SQLiteCommand cmd)
        {
            StringBuilder stext = new StringBuilder(m_search.Length + 4);
            stext.Append(m_search);

            // Wraps the text in % so that it matches anywhere in the field. The escape character,
            // % and _ are escaped with \ so that they match literally.
            stext.Replace("\\", "\\\\");
            // This runs after backslashes are doubled, so the backslash added here is not doubled
            // again. Example: 50%_off ends up as %50\%\_off% once the steps below have run.
            stext.Replace("%", "\\%");
            stext.Replace("_", "\\_");
            stext.Insert(0, '%');
            stext.Append('%');

            cmd.Parameters.Add("@search", DbType.String).Value = stext.ToString();
        }
    }

    /// <summary>
    /// Matches emails whose conversation holds exactly m_length emails, as recorded in
    /// T4.EmailCount.
    /// </summary>
    public class ConversationLengthFilter : EmailsFilter
    {
        private int m_length;

        public ConversationLengthFilter(int length)
        {
            m_length = length;
        }

        public override bool NeedsThreadInfo()
        { return true; }

        public override void AddFilter(StringBuilder cmd)
        {
            cmd.Append("T4.EmailCount = @convLength");
        }
        public override void AddFilterDesc(StringBuilder sb)
        {
            sb.Append(" in convesations with length ");
            sb.Append(m_length);
        }
        public override void BindParameters(SQLiteCommand cmd)
        {
            cmd.Parameters.Add("@convLength", DbType.Int32).Value = m_length;
        }
    }

    /// <summary>
    /// Matches emails whose conversation has T4.MinBeforeFirstReplySent or
    /// T4.MinBeforeFirstReplyReceived in the range min &lt;= value &lt; max.
    /// </summary>
    public class ReplyStatsFilter : EmailsFilter
    {
        private int m_min;
        private int m_max;
        private string m_description;

        public ReplyStatsFilter(int min, int max, string description)
        {
            m_min = min;
            m_max = max;
            m_description = description;
        }

        public override bool NeedsThreadInfo()
        { return true; }

        public override void AddFilter(StringBuilder cmd)
        {
            // Either direction qualifies; @min and @max each appear in both halves, so two
            // bindings cover all four uses.
            cmd.Append("((T4.MinBeforeFirstReplySent >= @min AND T4.MinBeforeFirstReplySent < @max) OR (T4.MinBeforeFirstReplyReceived >= @min AND T4.MinBeforeFirstReplyReceived < @max))");
        }
        public override void AddFilterDesc(StringBuilder sb)
        {
            sb.Append(" in conversations with first reply sent/received ");
            sb.Append(m_description);
        }
        public override void BindParameters(SQLiteCommand cmd)
        {
            cmd.Parameters.Add("@min", DbType.Int32).Value = m_min;
            cmd.Parameters.Add("@max", DbType.Int32).Value = m_max;
        }
        /// <summary>
        /// Names FirstReply as the extra value, with the column title First reply.
        /// </summary>
        public override OptionalColumn GetOptionalColumn()
        { return OptionalColumn.FirstReply; }
        public override string GetOptionalColumnName()
        { return "First reply"; }
    }

    /// <summary>
    /// Matches by T1.WordCount in the closed range from min to max, both ends included, unlike the
    /// half-open ranges of the age and reply filters.
    /// </summary>
    public class WordStatsFilter : EmailsFilter
    {
        int m_min;
        int m_max;
        string m_description;

        public WordStatsFilter(int min, int max, string description)
        {
            m_min = min;
            m_max = max;
            m_description = description;
        }

        public override void AddFilter(StringBuilder cmd)
        {
            cmd.Append("T1.WordCount >= @min AND T1.WordCount <= @max");
        }

        public override void AddFilterDesc(StringBuilder sb)
        {
            // Appended as given, without the leading space that the other filters add.
            sb.Append(m_description);
        }

        public override void BindParameters(SQLiteCommand cmd)
        {
            cmd.Parameters.Add("@min", DbType.Int32).Value = m_min;
            cmd.Parameters.Add("@max", DbType.Int32).Value = m_max;
        }
        public override OptionalColumn GetOptionalColumn()
        { return OptionalColumn.WordCount; }
        public override string GetOptionalColumnName()
        { return "Word count"; }
    }

    public class EmailsAgeFilter : EmailsFilter
    {
        int m_min;
        int m_max;
        string m_description;

        public EmailsAgeFilter(int min, int max, string description)
        {
            m_min = min;
            m_max = max;
            m_description = description;
        }

        public override void AddFilter(StringBuilder cmd)
        {
            cmd.Append("T1.EmailAge >= @min AND T1.EmailAge < @max");
        }

        public override void AddFilterDesc(StringBuilder sb)
        {
            sb.Append(" aged ");
            sb.Append(m_description);
        }

        public override void BindParameters(SQLiteCommand cmd)
        {
            cmd.Parameters.Add("@min", DbType.Int32).Value = m_min;
            cmd.Parameters.Add("@max", DbType.Int32).Value = m_max;
        }
        public override OptionalColumn GetOptionalColumn()
        { return OptionalColumn.EmailAge; }
        public override string GetOptionalColumnName()
        { return "Age"; }
    }

    /// <summary>
    /// Pairs a chart filter with a text filter; either one may be null.
    /// </summary>
    public class CombinedFilter
    {
        EmailsFilter m_chartFilter;
        EmailsFilter m_textFilter;

        public EmailsFilter ChartFilter { get { return m_chartFilter; } set { m_chartFilter = value; } }
        public EmailsFilter TextFilter { get { return m_textFilter; } set { m_textFilter = value; } }

        /// <summary>
        /// Only the chart filter is consulted.
        /// </summary>
        public bool NeedsThreadInfo()
        {
            if (m_chartFilter != null)
                return m_chartFilter.NeedsThreadInfo();
            else
                return false;
        }
        /// <summary>
        /// Emits nothing when both are null, which leaves the query unfiltered. With both set it
        /// yields WHERE chart-condition AND text-condition; the text filter opens with WHERE itself
        /// when there is no chart filter.
        /// </summary>
        public void AddFilter(StringBuilder cmd)
        {
            if (m_chartFilter != null)
            {
                cmd.Append(" WHERE ");
                m_chartFilter.AddFilter(cmd);
            }
            if (m_textFilter != null)
            {
                if (m_chartFilter != null)
                    cmd.Append(" AND ");
                else
                    cmd.Append(" WHERE ");
                m_textFilter.AddFilter(cmd);
            }
        }
        /// <summary>
        /// The chart phrase comes first, then the text phrase, e.g. on Monday followed by
        /// containing "report".
        /// </summary>
        public void AddFilterDesc(StringBuilder sb)
        {
            if (m_chartFilter != null)
                m_chartFilter.AddFilterDesc(sb);
            if (m_textFilter != null)
                m_textFilter.AddFilterDesc(sb);
        }
        /// <summary>
        /// Binds the same filters that AddFilter wrote, so both calls must see the same state;
        /// changing a filter in between would leave parameters missing or left over.
        /// </summary>
        public void BindParameters(SQLiteCommand cmd)
        {
            if (m_chartFilter != null)
                m_chartFilter.BindParameters(cmd);
            if (m_textFilter != null)
                m_textFilter.BindParameters(cmd);
        }
        public void Clear()
        {
            m_chartFilter = null;
            m_textFilter = null;
        }
        public bool IsEmpty()
        {
            if ((m_chartFilter == null) && (m_textFilter == null))
                return true;
            else
                return false;
        }
    }
}
