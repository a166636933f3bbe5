/*
 * Reads email metrics from a read-only SQLite database. The constructor only builds the connection
 * string. Refresh must run before GetData, because it opens the connection on first use, sizes the
 * shared EmailData array from the total row count, and builds the filtered query. GetData executes
 * that query and fills the array from index 0. GetEmailInfo and GetEmailsAgeData issue their own
 * commands on the same connection. Dispose releases the current query command and the connection.
 */
using System;
using System.Text;
using System.Data.SQLite;
using System.Data;
using System.IO;
using System.Diagnostics;

namespace Metrics
{
    public class EmailsDataSource : IDisposable
    {
        string m_connectionString;
        SQLiteConnection m_connection;
        SQLiteCommand m_command;
        int m_totalEmailsCount;
        /// <summary>
        /// Allocated once from the table's total row count and reused by every GetData call.
        /// Entries past the last count returned keep data from earlier reads.
        /// </summary>
        EmailData[] m_emailData;
        SQLiteParameter m_limitParam;
        SQLiteParameter m_offsetParam;

        CombinedFilter m_filter;

        /// <summary>
        /// lpDatabasePath must point to a null-terminated string. A path starting with two
        /// backslashes has that prefix written as four backslash characters, and any other path is
        /// copied as is.
        /// </summary>
        unsafe public EmailsDataSource(char* lpDatabasePath)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("Read Only=True;");
            sb.Append("Data Source=");

            if (lpDatabasePath[0] == '\\' && lpDatabasePath[1] == '\\')
            {
                sb.Append("\\\\\\\\");
                sb.Append(new string(lpDatabasePath + 2));
            }
            else
            {
                sb.Append(new string(lpDatabasePath));
            }

            m_connectionString = sb.ToString();
            m_filter = new CombinedFilter();
        }

        public CombinedFilter Filter
        {
            get
            {
                return m_filter;
            }
        }

        public void Refresh()
        {
            StringBuilder commandSB;

            // The connection and array are created only on the first Refresh, so later calls
            // neither reopen nor resize. GetData requires that no filtered result returns more
            // rows than this initial count.
            if (m_connection == null)
            {
                m_connection = new SQLiteConnection(m_connectionString);
                m_connection.Open();

                using (SQLiteCommand countCommand = new SQLiteCommand(m_connection))
                {
                    countCommand.CommandText = "SELECT COUNT(*) FROM tblEmails";
                    long totalEmailsCount = (long)countCommand.ExecuteScalar();

                    m_totalEmailsCount = (int)totalEmailsCount;
                    m_emailData = new EmailData[totalEmailsCount];
                }
            }

            // Only one query command is held at a time, and the previous one is released before it
            // is replaced.
            if (m_command != null)
                m_command.Dispose();

            commandSB = new StringBuilder(512);
            m_command = new SQLiteCommand(m_connection);

            commandSB.Clear();

            // Reader columns 0 to 9 are fixed here: date, subject, sender, recipients, type, ID,
            // received, age, word count and folder. GetData reads them by these positions.
            commandSB.Append("SELECT T1.EmailDate, T1.Subject, " +
                    "CASE T3.Name WHEN '' THEN T3.EmailAddress ELSE T3.Name || ' <' || T3.EmailAddress || '>' END AS Sender, " +
                    "T2.Recipients, T1.Type, T1.EmailID, T1.Received, T1.EmailAge, T1.WordCount, T5.Path AS Folder ");

            // Adds columns 10 to 12 for GetData's reply tracking. They reference T4, so the
            // tblThreads join below must also be present, which happens only when
            // NeedsThreadInfo() returns true.
            if(m_filter.ChartFilter != null && m_filter.ChartFilter is ReplyStatsFilter)
            {
                commandSB.Append(", T1.ThreadID, T4.MinBeforeFirstReplySent, T4.MinBeforeFirstReplyReceived ");
            }

            // Emails are grouped with their recipients concatenated into one string per EmailID.
            // Because this is an inner join, an email with no recipient rows is excluded from the
            // result.
            commandSB.Append(" FROM tblEmails T1 INNER JOIN(" +
                    "SELECT T1.EmailID, GROUP_CONCAT(CASE Name WHEN '' THEN EmailAddress ELSE Name || ' <' || EmailAddress || '>' END) AS Recipients " +
                    "FROM tblRecipients T1 INNER JOIN tblEmailAddresses T2 ON T1.EmailAddressID = T2.EmailAddressID " +
                    "GROUP BY T1.EmailID " +
                ") T2 ON T1.EmailID = T2.EmailID INNER JOIN " +
                "tblEmailAddresses T3 ON T1.SenderEmailAddressID = T3.EmailAddressID");

            if(m_filter.NeedsThreadInfo())
            {
                commandSB.Append(" INNER JOIN tblThreads T4 ON T4.ThreadID = T1.ThreadID");
            }
            commandSB.Append(" INNER JOIN tblFolders T5 ON T1.FolderID = T5.FolderID");
                
            m_filter.AddFilter(commandSB);

            // With thread data, rows are ordered by thread start, newest first, and oldest first
            // within a thread. This keeps each thread's rows consecutive, which GetData's
            // per-thread tracking depends on.
            if(m_filter.NeedsThreadInfo())
            {
                commandSB.Append(" ORDER BY T4.StartDate DESC, T1.EmailDate");
            }
            else
            {
                commandSB.Append(" ORDER BY T1.EmailDate DESC");
            }

            m_command.CommandText = commandSB.ToString();

            // Parameters are bound after the filter has written its clauses into the command text.
            m_filter.BindParameters(m_command);
        }

        public EmailDataResult GetData()
        {
            Stopwatch timer = new Stopwatch();
            timer.Start();

            SQLiteDataReader reader = null;
            int dataIndex = 0;
            int currentEmailIndex = 0;

            try
            {
                bool needsThreadInfo = (m_filter.ChartFilter != null && m_filter.ChartFilter is ReplyStatsFilter);
                
                // Track the current thread and its first-reply minutes. The value -1 means none,
                // or already assigned to an email.
                long currentThreadID = -1;
                int firstReplySent = -1;
                int firstReceived = -1;

                reader = m_command.ExecuteReader(CommandBehavior.SingleResult);

                while (reader.Read())
                {
                    if(needsThreadInfo)
                    {
                        if(!reader.IsDBNull(10))
                        {
                            long threadID = reader.GetInt64(10);
                            // Thread values are read only on the first row of each new thread. A
                            // row without a ThreadID clears the tracking.
                            if(currentThreadID != threadID)
                            {
                                currentThreadID = threadID;

                                if(!reader.IsDBNull(11))
                                    firstReplySent = reader.GetInt32(11);
                                else
                                    firstReplySent = -1;

                                if(!reader.IsDBNull(12))
                                    firstReceived = reader.GetInt32(12);
                                else
                                    firstReceived = -1;
                            }
                        }
                        else
                        {
                            currentThreadID = -1;
                            firstReplySent = -1;
                            firstReceived = -1;
                        }
                    }

                    int unixDate = reader.GetInt32(0);
                    string subject = reader.GetString(1);
                    string sender = reader.GetString(2);
                    string recipients = reader.GetString(3);
                    int type = reader.GetInt32(4);
                    int emailID = reader.GetInt32(5);
                    bool bReceived = reader.GetBoolean(6);

                    object emailAge;
                    if (reader.IsDBNull(7))
                        emailAge = null;
                    else
                        emailAge = reader.GetValue(7);
                    object wordCount;
                    if (reader.IsDBNull(8))
                        wordCount = null;
                    else
                        wordCount = reader.GetValue(8);

                    // GetValue returns the raw integer value as a boxed object, which the
                    // EmailData constructor then unboxes as a long.
                    EmailData data = new EmailData(unixDate, subject, sender, recipients,
                        type, bReceived, emailID, emailAge, wordCount, reader.GetString(9));
                    
                    m_emailData[dataIndex] = data;

                    // Set the first reply fields
                    if(needsThreadInfo)
                    {
                        // The fields are set through the array element because EmailData is a
                        // struct, so writing to the local data would not change the stored copy.
                        // Only the first sent reply and the first received reply in a thread get
                        // the values, since each value is reset to -1 once used. For example, in a
                        // thread ordered original, sent reply, sent reply, only the first sent
                        // reply gets m_firstReplySent.
                        if (m_emailData[dataIndex].m_type == EmailData.EmailTypeReply)
                        {
                            if (firstReplySent != -1 && !m_emailData[dataIndex].m_received)
                            {
                                m_emailData[dataIndex].m_firstReplySent = firstReplySent;
                                firstReplySent = -1;
                            }

                            if(firstReceived != -1 && m_emailData[dataIndex].m_received)
                            {
                                m_emailData[dataIndex].m_firstReplyReceived = firstReceived;
                                firstReceived = -1;
                            }
                        }
                    }

                    dataIndex++;
                }
            }
            finally
            {
                // Only the reader is released here. m_command stays alive so that it can be
                // executed again on the next call.
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }

            timer.Stop();
            // Debug.WriteLine is compiled only into builds where DEBUG is defined.
            Debug.WriteLine("Read {0} records in {1} ms", dataIndex, timer.ElapsedMilliseconds);

            EmailDataResult result = new EmailDataResult();
            // The result shares the array with this object, so a later GetData overwrites it. Only
            // the first m_count entries belong to this read.
            result.m_data = m_emailData;
            result.m_count = dataIndex;

            return result;
        }

        /// <summary>
        /// Uses the connection opened by Refresh. It returns null when no email has this ID. If a
        /// row is found, the folder's store entry ID is fetched with a second query.
        /// </summary>
        public EmailInfo? GetEmailInfo(int emailID)
        {
            SQLiteCommand folderIDCommand = null;
            SQLiteCommand storeEntryCommand = null;
            SQLiteDataReader reader = null;

            try
            {
                folderIDCommand = new SQLiteCommand(m_connection);
                folderIDCommand.CommandText = "SELECT EmailEntryID, FolderID FROM tblEmails WHERE EmailID = @emailID";
                SQLiteParameter param = folderIDCommand.Parameters.Add("@emailID", DbType.Int32);
                param.Value = emailID;

                EmailInfo info = new EmailInfo();

                reader = folderIDCommand.ExecuteReader();

                if (reader.Read())
                {
                    info.m_emailEntryID = reader.GetString(0);
                    int folderID = reader.GetInt32(1);

                    // The first reader and command are released and nulled before the second
                    // query, so the finally block does not dispose them twice.
                    reader.Close();
                    reader.Dispose();
                    reader = null;

                    folderIDCommand.Dispose();
                    folderIDCommand = null;

                    storeEntryCommand = new SQLiteCommand(m_connection);
                    storeEntryCommand.CommandText = "SELECT StoreEntryID FROM tblFolders WHERE FolderID = @folderID";
                    param = storeEntryCommand.Parameters.Add("@folderID", DbType.Int32);
                    param.Value = folderID;

                    // ExecuteScalar returns null when no folder row matches, and the cast then
                    // leaves m_storeEntryID null.
                    info.m_storeEntryID = (string)storeEntryCommand.ExecuteScalar();

                    return info;
                }
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }

                if (folderIDCommand != null)
                {
                    folderIDCommand.Dispose();
                }

                if (storeEntryCommand != null)
                {
                    storeEntryCommand.Dispose();
                }
            }

            return null;
        }

        /// <summary>
        /// Builds a ten-bucket histogram of every non-null EmailAge in tblEmails, each bucket
        /// interval wide. emailsAge must point to at least ten ints. Uses the connection opened by
        /// Refresh. An interval of zero throws DivideByZeroException on the first row.
        /// </summary>
        unsafe public void GetEmailsAgeData(int interval, int* emailsAge, int* totalEmails,
            bool bFilterThreads, int threadEmailPosition, DateTime reportDate)
        {
            SQLiteCommand command = null;
            SQLiteDataReader reader = null;

            try
            {
                command = new SQLiteCommand(m_connection);
                command.CommandText = "SELECT EmailAge FROM tblEmails WHERE EmailAge IS NOT NULL";

                *totalEmails = 0;
                for (int i = 0; i < 10; i++)
                    emailsAge[i] = 0;

                reader = command.ExecuteReader();

                while (reader.Read())
                {
                    int emailAge = reader.GetInt32(0);

                    // Negative ages are clamped into the first bucket.
                    emailAge = emailAge >= 0 ? emailAge : 0;

                    int pos = emailAge / interval;
                    // The last bucket holds every age from 9 × interval upward. For example, with
                    // interval 60, an age of 150 goes to bucket 2, and 600 gives 10, which lands
                    // in bucket 9.
                    if (pos >= 9)
                    {
                        emailsAge[9] = emailsAge[9] + 1;
                    }
                    else
                    {
                        emailsAge[pos] = emailsAge[pos] + 1;
                    }

                    (*totalEmails) = (*totalEmails) + 1;
                }
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }

                if (command != null)
                {
                    command.Dispose();
                }
            }
        }

        /// <summary>
        /// Disposes the query command and the connection only when called from Dispose(). The
        /// finalizer path is not taken, since no finalizer is declared here.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                SQLiteCommand command = this.m_command;
                if (command != null)
                {
                    ((IDisposable)command).Dispose();
                }

                SQLiteConnection connection = this.m_connection;
                if (connection != null)
                {
                    ((IDisposable)connection).Dispose();
                }

                GC.KeepAlive(this);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }
}
