/*
 * Main writes per-user settings for a printer component into a subkey of HKCU\SOFTWARE. It opens
 * the subkey, or creates it if missing, then reopens both keys before writing. It stores the
 * install folder, a command line for evriza_toolbar.exe, a version date, save and temp folders,
 * and two "1" flags. Any exception is shown in a message box and rethrown, and the finally block
 * closes whatever keys are still open.
 */
using System;
using Microsoft.Win32;
using System.Windows.Forms;

namespace DalneNo
{
    class Program
    {

        static void Main(string[] args)
        {
            // The steps below treat this path as ending in a separator: InstallPath drops its last
            // character, and the EXE command appends the file name directly.
            string exeDir = AppDomain.CurrentDomain.BaseDirectory;
            string documentsDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData);
            // The trailing backslash lets "temp\\" be appended directly when OutputFile is built.
            documentsDir = documentsDir + "\\";

            // This is the fallback VersionDate in year-month-day form, used only when the key
            // holds no date yet.
            string todayDateString = DateTime.Today.ToString("yyyy-MM-dd");
            RegistryKey regKey = null;
            RegistryKey prtKey = null;

            try
            {
                // Passing true opens the key writable. If it returns null, every write is skipped.
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", true);
                if (regKey != null)
                {
                    // Try to open printer key
                    prtKey = regKey.OpenSubKey("Evriza PDF Creator (Printer)", true);

                    // Create Registry Key
                    if (prtKey == null)
                    {
                        // The handle returned by CreateSubKey is disposed at once, and the
                        // writable handle comes from the reopen that follows.
                        using (regKey.CreateSubKey("Evriza PDF Creator (Printer)")) { }
                        prtKey = regKey.OpenSubKey("Evriza PDF Creator (Printer)", true);
                        if (prtKey == null)
                        {
                            System.Windows.Forms.MessageBox.Show("Evriza PDF Creator (Printer) Creation failed call support");
                        }
                    }

                    // Open key again to verfiy it has been successfully created
                    regKey.Close();
                    regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", true);
                    if (regKey == null)
                    {
                        System.Windows.Forms.MessageBox.Show("SoftwareKey failed");
                    }

                    // Open PDFCreator Key for editting
                    if (prtKey != null)
                    {
                        // The earlier handle is closed before prtKey is reassigned, so it is not
                        // left open.
                        prtKey.Close();
                    }
                    prtKey = regKey.OpenSubKey("Evriza PDF Creator (Printer)", true);
                    if (prtKey == null)
                    {
                        System.Windows.Forms.MessageBox.Show("PDF Creator Key read failed ");
                    }

                    // Removes the trailing separator, for example C:\App\ becomes C:\App.
                    string installexeloc = exeDir.Substring(0, exeDir.Length - 1);
                    prtKey.SetValue("InstallPath", installexeloc);
                    prtKey.SetValue("BypassSaveAs", "1");
                    // Quoted program path followed by a quoted "%1" placeholder, e.g.
                    // "C:\App\evriza_toolbar.exe" "%1", so paths containing spaces stay single
                    // arguments.
                    string exeLoc = "\"" + exeDir + "evriza_toolbar.exe" + "\" \"%1\"";
                    prtKey.SetValue("EXE", exeLoc);


                    // Keep an existing version date, otherwise use today's date
                    Object hasVersionDate = prtKey.GetValue("VersionDate");
                    // An existing date is kept, so running again does not move the recorded date
                    // to today.
                    if (hasVersionDate != null)
                    {
                        todayDateString = hasVersionDate as String;
                    }

                    prtKey.SetValue("VersionDate", todayDateString);

                    prtKey.SetValue("LocalAppData", documentsDir); // Default initial save location

                    // Location of temporary files
                    prtKey.SetValue("OutputFile", documentsDir + "temp\\");
                    prtKey.SetValue("ViewPDF", "1");
                    // Need to close now that we've verified the key exists
                    prtKey.Close();
                }


            }
            catch (Exception exp)
            {
                if (exp.Message != null)
                {
                    // The error is shown before rethrowing.
                    System.Windows.Forms.MessageBox.Show(exp.Data.ToString() + " " + exp.Message);
                }
                // A bare throw keeps the original stack trace, and the finally block still runs.
                throw;
            }
            finally
            {
                // This releases handles that stayed open when an exception skipped the closes
                // inside the try.
                if (prtKey != null)
                {
                    prtKey.Close();
                }
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
        }
    }
}
