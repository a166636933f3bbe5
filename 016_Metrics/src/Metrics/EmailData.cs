/*
 * Holds one email row read from the database and turns it into display strings. CopyToArray fills
 * a string row with subject, date, sender, recipients and folder, plus a sixth value chosen by the
 * filter's optional column. The formatted date and the optional value are cached in fields of the
 * struct instance the method runs on. A cached value therefore persists only when the method is
 * called on the stored element, such as an array slot, and not on a copy.
 */
using System;
using System.Text;

namespace Metrics
{
    public struct EmailData
    {
        public int m_emailID;
        public int m_unixDate;
        public string m_subject;
        public string m_sender;
        public string m_recipients;
        public string m_folder;

        public const int EmailTypeNormal = 0;
        public const int EmailTypeReply = 1;
        public const int EmailTypeForward = 2;

        public int m_type;
        public bool m_received;
        public string m_optionalColumn;
        public int? m_emailAge;
        public int? m_firstReplySent;
        public int? m_firstReplyReceived;
        public int? m_wordCount;

        public static DateTime UnixEpoch =  new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        string m_date;

        /// <summary>
        /// The this() call zero-initializes every field first, so the nullable counts start without
        /// a value and m_date starts null. emailAge and wordCount must be null or a boxed long,
        /// because unboxing with (long) throws InvalidCastException for any other boxed type. The
        /// long is then truncated to int without a check.
        /// </summary>
        public EmailData(int unixDate, string subject, string sender, string recipients,
            int type, bool received, int emailID, object emailAge,
            object wordCount, string folder)
            : this()
        {
            m_unixDate = unixDate;
            m_subject = subject;
            m_sender = sender;
            m_recipients = recipients;
            m_type = type;
            m_received = received;
            m_emailID = emailID;

            if(emailAge != null)
            {
                m_emailAge = (int)((long)emailAge);
            }
            if(wordCount != null)
            {
                m_wordCount = (int)((long)wordCount);
            }
            m_folder = folder;
        }

        /// <summary>
        /// destination needs at least five slots. The sixth slot is written only when a filter is
        /// given and the array is long enough, so five-element arrays work without an optional
        /// column.
        /// </summary>
        public void CopyToArray(string[] destination, EmailsFilter currentFilter)
        {
            destination[0] = m_subject;
            destination[1] = GetFormattedDate();
            destination[2] = m_sender;
            destination[3] = m_recipients;
            destination[4] = m_folder;

            if (currentFilter != null && destination.Length >= 6)
            {
                destination[5] = GetFormattedOptionalColumnValue(currentFilter);
            }
        }

        public string GetFormattedDate()
        {
            // The seconds since 1970 UTC are converted to local time and formatted with the
            // current culture's default DateTime format, then kept in m_date for later calls.
            if (m_date == null)
            {
                DateTime d = UnixEpoch.AddSeconds(m_unixDate);
                m_date = d.ToLocalTime().ToString();
            }
            return m_date;
        }

        public string GetFormattedOptionalColumnValue(EmailsFilter currentFilter)
        {
            // Once a value is stored, later calls return it whatever filter is passed. When the
            // selected field has no value, the result stays null and is computed again on the next
            // call.
            if (m_optionalColumn == null && currentFilter != null)
            {
                switch (currentFilter.GetOptionalColumn())
                {
                    case EmailsFilter.OptionalColumn.EmailAge:
                        if (m_emailAge.HasValue)
                            m_optionalColumn = FormatMinutes(m_emailAge.Value);
                        break;
                    case EmailsFilter.OptionalColumn.FirstReply:
                        // The minutes before the first reply sent take precedence over those
                        // before the first reply received.
                        if (m_firstReplySent.HasValue)
                            m_optionalColumn = FormatMinutes(m_firstReplySent.Value);
                        else if (m_firstReplyReceived.HasValue)
                            m_optionalColumn = FormatMinutes(m_firstReplyReceived.Value);
                        break;
                    case EmailsFilter.OptionalColumn.WordCount:
                        if (m_wordCount.HasValue)
                            m_optionalColumn = m_wordCount.Value.ToString();
                        break;
                }
            }
            return m_optionalColumn;
        }

        /// <summary>
        /// Splits minutes into days, hours and minutes and omits the leading units that are zero.
        /// For example, 1565 gives 1 day (1440), leaving 125, which gives 2 hours, leaving 5, so
        /// the result is "1d 2h 5m". 60 gives "1h 0m", and 45 gives "45m". A negative input passes
        /// neither threshold, so -5 gives "-5m".
        /// </summary>
        public static string FormatMinutes(int minutes)
        {
            StringBuilder sb = new StringBuilder(10);

            if (minutes >= 24 * 60)
            {
                int days = minutes / (24 * 60);
                sb.Append(days).Append('d');
                minutes = minutes - days * (24 * 60);
            }

            if (minutes >= 60)
            {
                int hours = minutes / 60;
                if (sb.Length > 0)
                    sb.Append(' ');
                sb.Append(hours).Append('h');
                minutes = minutes - hours * 60;
            }

            if (sb.Length > 0)
                sb.Append(' ');
            sb.Append(minutes).Append('m');

            return sb.ToString();
        }
    }
}
