using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Metrics;
using Microsoft.Win32;

namespace Metrics.Tests
{
    /// <summary>
    /// A database built from the part's schema holding six known e-mails in three conversations
    /// over two weeks (local time), and the window opened on it.
    /// </summary>
    static class MailboxDatabase
    {
        public static readonly DateTime[] Dates =
        {
            new DateTime(2024, 3, 4, 9, 15, 0), new DateTime(2024, 3, 4, 9, 45, 0), new DateTime(2024, 3, 5, 14, 0, 0),
            new DateTime(2024, 3, 10, 23, 30, 0), new DateTime(2024, 3, 11, 8, 0, 0), new DateTime(2024, 3, 11, 8, 30, 0)
        };

        public static string Create()
        {
            string dir = Path.GetDirectoryName(typeof(MailboxDatabase).Assembly.Location);
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".db");
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + path))
            {
                connection.Open();
                Execute(connection, File.ReadAllText(Path.Combine(dir, "metrics.sql")));
                Execute(connection, "INSERT INTO tblEmailAddresses VALUES (1, 'Me', 'me@x.com'), (2, 'Anna', 'anna@x.com'), (3, '', 'bob@x.com')");
                Execute(connection, "INSERT INTO tblFolders VALUES (1, 'Inbox', 'STORE1'), (2, 'Sent Items', 'STORE1')");
                Execute(connection, "INSERT INTO tblThreads VALUES (1, @d0, 2, 30, NULL), (2, @d2, 1, NULL, NULL), (3, @d3, 3, 200, 90)");
                // EmailID, folder, thread, date, sender, type, received, age, words, categories
                object[,] emails =
                {
                    { 1, 1, 1, 0, 2, 0, 1, 100, 5, "Work" },
                    { 2, 2, 1, 1, 1, 1, 0, null, 40, "Work, Travel" },
                    { 3, 1, 2, 2, 3, 0, 1, 3000, 150, null },
                    { 4, 2, 3, 3, 1, 0, 0, null, 500, null },
                    { 5, 1, 3, 4, 2, 0, 1, 10, 20, null },
                    { 6, 1, 3, 5, 2, 1, 1, 50, 12, null }
                };
                for (int i = 0; i < emails.GetLength(0); i++)
                {
                    using (SQLiteCommand command = new SQLiteCommand("INSERT INTO tblEmails VALUES (@id, @entry, @folder, @thread, @date, @subject, @sender, @type, @received, @age, @words, @categories)", connection))
                    {
                        command.Parameters.AddWithValue("@id", emails[i, 0]);
                        command.Parameters.AddWithValue("@entry", "ENTRY" + emails[i, 0]);
                        command.Parameters.AddWithValue("@folder", emails[i, 1]);
                        command.Parameters.AddWithValue("@thread", emails[i, 2]);
                        command.Parameters.AddWithValue("@date", Unix(Dates[(int)emails[i, 3]]));
                        command.Parameters.AddWithValue("@subject", "Subject " + emails[i, 0]);
                        command.Parameters.AddWithValue("@sender", emails[i, 4]);
                        command.Parameters.AddWithValue("@type", emails[i, 5]);
                        command.Parameters.AddWithValue("@received", emails[i, 6]);
                        command.Parameters.AddWithValue("@age", emails[i, 7]);
                        command.Parameters.AddWithValue("@words", emails[i, 8]);
                        command.Parameters.AddWithValue("@categories", emails[i, 9]);
                        command.ExecuteNonQuery();
                    }
                }
                // Received mail goes to me; mail 2 to Anna, mail 4 to Anna and Bob
                Execute(connection, "INSERT INTO tblRecipients VALUES (1, 1), (3, 1), (5, 1), (6, 1), (2, 2), (4, 2), (4, 3)");
            }
            return path;
        }

        public static long Unix(DateTime local)
        {
            return (long)(local.ToUniversalTime() - EmailData.UnixEpoch).TotalSeconds;
        }

        static void Execute(SQLiteConnection connection, string sql)
        {
            using (SQLiteCommand command = new SQLiteCommand(sql, connection))
            {
                for (int i = 0; i < Dates.Length; i++)
                    command.Parameters.AddWithValue("@d" + i, Unix(Dates[i]));
                command.ExecuteNonQuery();
            }
        }

        public static void ClearSettings()
        {
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\BeldaTo\BellsAndWhistlesAddin", false);
        }

        /// <summary>
        /// Opens the window as the add-in's core does, on the database at path ("" for none).
        /// </summary>
        public static unsafe MetricsForm Open(string path)
        {
            CMetricsReportImpl* pReport = CMetricsReportImpl.Create(path, Path.GetTempFileName());
            new Initialization();
            MetricsForm form = new MetricsForm(pReport);
            form.Show();
            Application.DoEvents();
            return form;
        }

        public static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        public static MetricsReportViewer Viewer(MetricsForm form)
        {
            return Field<MetricsReportViewer>(form, "reportViewer");
        }

        public static object Call(object o, string method, params object[] args)
        {
            return o.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(o, args);
        }

        /// <summary>
        /// The ids of the e-mails the list shows.
        /// </summary>
        public static int[] ListedEmails(MetricsForm form)
        {
            ListView emails = Field<ListView>(Field<EmailsViewer>(form, "emailsViewer"), "emails");
            return emails.Items.Cast<ListViewItem>().Select(i => (int)i.Tag).OrderBy(id => id).ToArray();
        }

        /// <summary>
        /// Runs action, closing each message box it shows as a user would; gives their number.
        /// </summary>
        public static int AnswerMessageBoxes(Action action)
        {
            int count = 0;
            using (Timer timer = new Timer { Interval = 100 })
            {
                timer.Tick += (sender, e) =>
                {
                    foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    {
                        box.Close();
                        count++;
                    }
                };
                timer.Start();
                action();
            }
            return count;
        }

        /// <summary>
        /// Selects a tab as a user does, which draws its chart the first time.
        /// </summary>
        public static void SelectTab(MetricsForm form, int index)
        {
            Field<TabControl>(Viewer(form), "tabs").SelectedIndex = index;
            Application.DoEvents();
        }
    }

    /// <summary>
    /// Each test opens the window on a database of its own, with no saved settings.
    /// </summary>
    public abstract class WindowTest : IDisposable
    {
        protected readonly string m_path;
        protected readonly MetricsForm m_form;

        protected WindowTest()
        {
            MailboxDatabase.ClearSettings();
            m_path = MailboxDatabase.Create();
            m_form = MailboxDatabase.Open(m_path);
        }

        public void Dispose()
        {
            m_form.Close();
            MailboxDatabase.ClearSettings();
            File.Delete(m_path);
        }
    }
}
