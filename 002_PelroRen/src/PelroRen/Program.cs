/*
 * Serves as the console entry point of an updater: it reads settings from an ini file, syncs
 * server-listed files into the local application-data folder, and, when the update interval has
 * elapsed, reports usage statistics and downloads and starts a newer installer. Program.ds is a
 * set of static properties shared by every method here and by Http, which writes ds.key during
 * logon. Main must load ds from the ini before calling Mygetfilelist, because that call uses
 * ds.email, ds.pswd and ds.serial. Mygetfilelist also refreshes the version.txt cache that
 * Getversion_lines reads afterwards, and results are written back to the same ini file at the end.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using ConsoleApplication1;
using System.Diagnostics;
using Evriza;

namespace PelroRen
{
    class Program
    {
        /// <summary>
        /// Static, process-wide state. It holds the values Main loads from the ini, which
        /// SendStats, getserial and the download logic read, and results such as the key and the
        /// advertisement counters, which are written back at the end.
        /// </summary>
        public class ds
        {    
            public static string xstr { get; set; }
            public static int xint { get; set; }
            public static int fw { get; set; }
            public static int fh { get; set; }
            public static int pos { get; set; }
            public static int imagw { get; set; }
            public static int imagwh { get; set; }

            public static double dub { get; set; }
            public static string key { get; set; }
            public static string oldkey { get; set; }
            public static string email { get; set; }
            public static string serial { get; set; }
            public static string pag { get; set; }
            public static string fil { get; set; }
            public static string starts { get; set; }
            public static string usr { get; set; }
            public static string cntry { get; set; }
            public static string fdu { get; set; }
            public static string softver { get; set; }
            public static string pswdcryp { get; set; }
            public static string pswd { get; set; }
            public static string checkforupd { get; set; }
            public static string checkdate { get; set; }
            public static DateTime checkdated { get; set; }
            public static int fileidx { get; set; }
            public static string prodvers { get; set; }
            public static string batchstrt { get; set; }
            public static int reclame_Count { get; set; }
            public static string reclame_nextdate { get; set; }
            public static int dmrod { get; set; }
            public static int dmrom { get; set; }
            public static int dmror { get; set; }
            public static int dmrot { get; set; }
        }
        
        /// <summary>
        /// Optional arguments: the first names the ini file (default "evriza") and the second a
        /// product date; any further arguments are ignored.
        /// </summary>
        static void Main(string[] args)
        {
            
            string iniinpfile = "evriza";
            string proddate = "DC2010_01_01";
            string pathstartfile = "";
            string filenaam = "";
            string update = "";
            string downloadurl = "";
            int i = 0;
            TimeSpan verschcheck;

            DateTime tbeg = DateTime.Now;
            
            foreach (string arg in args)
            {
                i++;
                if (i == 1) { iniinpfile = arg; };
                if (i == 2) { proddate = arg; };

            }
            // Evriza.ini file gegevens+
            IniFile ini2 = new IniFile(iniinpfile);
            // int.Parse throws if one of these ini values is not an integer, which ends the run
            // before any network work.
            ds.dmrod = int.Parse(ini2.linivar("DMRO", "Drag", "0"));
            ds.dmrom = int.Parse(ini2.linivar("DMRO", "Manual", "0"));
            ds.dmror = int.Parse(ini2.linivar("DMRO", "Ribbon", "0"));
            ds.dmrot = int.Parse(ini2.linivar("DMRO", "Toolbar", "0"));
            
            // oldkey keeps the stored key so it can be compared after logon overwrites ds.key.
            ds.oldkey = ini2.linivar("Product", "Key", "Demo");
            ds.key = ds.oldkey;
            ds.email = ini2.linivar("Product", "EmailAdr", "");
            
            
            ds.prodvers = ini2.linivar("Product", "Version", "DC2015-01-01_00:00:00");
           
            // The ini Version value always wins over the command-line date, so proddate ends up
            // equal to ds.prodvers.
            if (ds.prodvers != proddate)
            {
                proddate = ds.prodvers;
            }
            ds.serial = ini2.linivar("Account", "Serial", "");
            // When no serial is stored, one is derived from the user name and email.
            if (ds.serial == "") { ds.serial = getserial(); };

            ds.pswdcryp = ini2.linivar("Run", "Wachtwoord", ""); 
            // The ini stores the password XOR-transformed, and pswd_decode turns it back into the
            // plain text that is sent at logon.
            ds.pswd = Secure.pswd_decode(ds.pswdcryp);  

            ds.pag = ini2.linivar("Statistiek", "Aangemaakte paginas", "0");
            ds.fil = ini2.linivar("Statistiek", "Aangemaakte bestanden", "0");
            ds.starts = ini2.linivar("Statistiek", "Programma starts", "0");
            ds.batchstrt = ini2.linivar("Statistiek", "Batch Start", "0");
            ds.fdu = ini2.linivar("Statistiek", "FDU", "42000");
            ds.reclame_Count = int.Parse((ini2.linivar("Reclame", "Count", "0")));
            ds.reclame_nextdate = ini2.linivar("Reclame", "Nextdate", DateTime.Now.ToString());

            //Update gegevens (frequentie checks en dag wanneer er voor het laast gecheckt is)
            ds.checkdate = ini2.linivar("Run", "Checkdated", "01-01-2015");
            ds.checkforupd = ini2.linivar("Run", "CheckForUpdates", "5");
            // frequentie zetten  

            ds.checkdated = DateTime.ParseExact(ds.checkdate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture);
            
            // The setting chooses how many days after the last check the next one is due: 1 gives
            // 7, 2 gives 14, 3 gives 28, 4 gives 31 and 5 gives 999. Any other value, including 0,
            // leaves the date unchanged. For example, a last check of 01-03-2015 with setting 2
            // gives 15-03-2015.
            if (ds.checkforupd == "1") { ds.checkdated = ds.checkdated.AddDays(7); };
            if (ds.checkforupd == "2") { ds.checkdated = ds.checkdated.AddDays(14); };
            if (ds.checkforupd == "3") { ds.checkdated = ds.checkdated.AddDays(28); };
            if (ds.checkforupd == "4") { ds.checkdated = ds.checkdated.AddDays(31); };
            if (ds.checkforupd == "5") { ds.checkdated = ds.checkdated.AddDays(999); };

            // dub is the number of days remaining until the next check; a negative value means the
            // check is overdue.
            verschcheck = ds.checkdated - tbeg;
            ds.dub = verschcheck.TotalDays;

            // Runs whatever the update schedule: it logs on, which may change ds.key, and
            // downloads missing or outdated files. The returned file count is kept in xint.
            ds.xint = Mygetfilelist(ds.email, ds.pswd, ds.serial, "10");
            
            // Only keys of 29 or 4 characters (such as "FREE" or "DEMO") are written back, so the
            // upper-cased failure text from an offline logon never reaches the ini.
            if (ds.key != null && (ds.key.Length == 29 || ds.key.Length == 4))
            {
                // check for special demo to free
                if ((ds.oldkey.ToUpper() == "DEMO") && (ds.key.ToUpper() == "FREE"))
                {
                    // A stored Demo key stays Demo even when the server answers free.
                    ds.key = "Demo"; // possibly previously downloaded special version
                }
                ini2.winivar("Product", "Key", ds.key);
            }

            // The check runs when it is overdue or when the setting is 0.
            if ((ds.dub < 0.0) || (ds.checkforupd == "0")) 
            {
                if (ds.checkdated != DateTime.Today) {ds.xstr = SendStats(proddate);} 
                // Getversion_lines' result replaces SendStats' reply in xstr. It is either a newer
                // version line starting with "DC" or the up-to-date message; both have at least
                // two characters, so Substring(0, 2) does not throw.
                ds.xstr = Getversion_lines(proddate); 
                update = ds.xstr.Substring(0, 2);
                if (update == "DC")
                {
                    // A version line looks like "DC<date> <relative path>", and the installer's
                    // file name is the text after the last slash.
                    filenaam = getlastpart(ds.xstr);

                    pathstartfile = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Evriza\\Temp\\" + filenaam;
                    // An installer already present in Temp is neither downloaded nor started
                    // again.
                    if (!File.Exists(pathstartfile))
                    {
                        //haalt de url::
                        int ix = ds.xstr.LastIndexOf(" ");
                        if (ix != -1)
                        {
                            // The download URL is the server root plus everything after the last
                            // space in the version line.
                            downloadurl = @"http://evriza.example/" + ds.xstr.Remove(0, ix + 1);
                        }
                        WebClient sWebClient = new WebClient();
                        sWebClient.DownloadFile(downloadurl, pathstartfile);
                        
                        // The installer is started silently only when the key is not 29 characters
                        // long.
                        if (File.Exists(pathstartfile) && (ds.key.Length != 29))
                        {
                             System.Diagnostics.Process.Start(pathstartfile, "/silent");
                        }
                    }

                }
                // Recording today as the last check date restarts the interval, and the
                // advertisement values set in GetversionHist_reclame are saved here too.
                ini2.winivar("Run", "Checkdated", String.Format("{0:dd-MM-yyyy}", DateTime.Now));
                ini2.winivar("Reclame", "Nextdate", ds.reclame_nextdate);
                ini2.winivar("Reclame", "Count", ds.reclame_Count.ToString());
            }
          
        }


        /// <summary>
        /// Derives an eight-digit serial from the lower-cased user name followed by the email, or a
        /// placeholder when the email is empty. The text is tripled if shorter than 12 characters
        /// and then cut to 12, so combined text under four characters makes Substring throw. Each
        /// ASCII byte is folded in as serial*3 + byte; the largest possible total, 127 × (3^12−1)/2
        /// = 33,746,440, fits in an int and in eight digits, and D8 left-pads smaller results with
        /// zeros.
        /// </summary>
        public static string getserial()
        {
            int serial = 0;
            string serstr = "";
            string emailstr;

            serstr = Environment.UserName.ToLower();
            emailstr = ds.email.ToLower();
            if (emailstr == "") { emailstr = "specify@youremail.com"; }
            serstr = serstr + emailstr;
            if (serstr.Length < 12) 
            { serstr = serstr + serstr + serstr; }
            serstr = serstr.Substring(0, 12);

            serial = 0;
            foreach (byte c in System.Text.Encoding.ASCII.GetBytes(serstr))
            {
                serial = serial * 3 + c;
            }
            serstr = serial.ToString("D8");
            // The serial is also stored in ds, besides being returned.
            ds.serial = serstr;
            return serstr;
        }
        /// <summary>
        /// Returns the text after the last '/', or the whole input when there is none; for example,
        /// "files/setup.exe" becomes "setup.exe".
        /// </summary>
        public static string getlastpart(string input)
        {

            string str1 = input;

            // get  the filename bit
            int ix = input.LastIndexOf("/");
            if (ix != -1)
            {
                str1 = input.Remove(0, ix + 1);
            }

            // get the filename, remove the directory
            return str1;

        }
        /// <summary>
        /// Formats the date with the current culture's general short date and time pattern.
        /// </summary>
        public static string datetostring(DateTime input)
        {
            string dateformat = "g";
            return input.ToString(dateformat);
        }
        /// <summary>
        /// Ignores its input and returns the current time.
        /// </summary>
        public static DateTime stringtodate(string input)
        {
            return DateTime.Now;
        }
        /// <summary>
        /// Returns how many files the server listed, whether or not any of them were downloaded.
        /// </summary>
        public static int Mygetfilelist(string email, string pswd, string serial, string versie)

        {
            string map = "";
            string xstr = "";
            string fileurl = "";
            string hist = "";
            int countall = 0;

            //download en copieer 

            map = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Evriza\\";
            //this is where we connect to the webserver!!!
            List<EvrizaFile> model = Http.GetFileList(email, pswd, serial, versie);
            // A file is downloaded when it is missing, and downloaded again when its local write
            // time is older than the server's LastTime. Finally the local write time is set to
            // LastTime, so the next run compares equal and skips the download.
            foreach (EvrizaFile file in model)
            {
                countall++;
                fileurl = @"http://evriza.example/" + file.Filename;
                // Files are flattened into the Evriza folder by their last path segment, so two
                // server paths with the same file name share one local file.
                xstr = map + getlastpart(file.Filename);
                if (!File.Exists(xstr))
                {
                    WebClient webClient = new WebClient();
                    webClient.DownloadFile(fileurl, xstr);
                }

                DateTime diskfiledate = File.GetLastWriteTime(xstr);
                if (diskfiledate < file.LastTime)
                {
                    //nieuwer maken en altijd overscrijven
                    WebClient webClient = new WebClient();
                    webClient.DownloadFile(fileurl, xstr);
                }
                if (file.LastTime != diskfiledate)
                {
                    File.SetLastWriteTime(xstr, file.LastTime);
                }
            }

            // Refreshes the version, version10t and specialoffer caches that Main's update check
            // reads; the returned path or error text is not used further.
            hist = GetversionHist_reclame(hist);
            return countall;
        }


        /// <summary>
        /// Sends the stored statistics, key, email, serial, user name, country, runtime version and
        /// Windows product name as query parameters. It returns the server's reply, a fixed message
        /// when the reply is empty, or the exception message on failure, so no exception leaves
        /// this method.
        /// </summary>
        public static string SendStats(string oldversion)
        {

            string email_valid = "Get version lines procedure faild";

            try
            {
                // The Windows product name is read from the registry with its spaces removed.
                string os = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion").GetValue("ProductName").ToString().Replace(" ", "");

                // softver is sent twice: first with the .NET runtime version, then with the OS
                // name.
                string fileurl = "http://evriza.example/update/savestatsn.php?"
                + "&versie=" + ds.prodvers
                 + "&key=" + ds.oldkey
                + "&em=" + ds.email
                + "&pag=" + ds.pag
                + "&fil=" + ds.fil
                + "&starts=" + ds.starts
                + "&ser=" + ds.serial
                + "&usr=" + Environment.UserName
                 + "&cntry=" + System.Globalization.RegionInfo.CurrentRegion.EnglishName
                 + "&softver=" + Environment.Version
                + "&softver=" + os
                + "&prm=" + ds.batchstrt
                + "&fdu=" + ds.fdu
                + "&dmrod=" + ds.dmrod.ToString()
                + "&dmrot=" + ds.dmrot.ToString()
                + "&dmror=" + ds.dmror.ToString()
                + "&dmrom=" + ds.dmrom.ToString() //drag,manual,ribbon,toolbar
                ;


                HttpWebResponse response;

                var request = (HttpWebRequest)HttpWebRequest.Create(fileurl);

                response = (HttpWebResponse)request.GetResponse();
                StreamReader reader = new StreamReader(response.GetResponseStream());
                email_valid = reader.ReadToEnd();
                if (email_valid == "") { email_valid = "Statics send to server"; }
                return email_valid;
            }
            catch (System.Exception ex)
                {
                    email_valid = ex.Message.ToString();
                    return email_valid;
                }
        }


        /// <summary>
        /// Scans the cached version.txt for lines that start with "DC" and hold a version followed
        /// by a space, and returns the last such line whose version sorts after oldversion;
        /// otherwise it returns the up-to-date message. With oldversion "DC2010_01_01", the line
        /// "DC2012_05_01 files/setup.exe" compares greater and is returned. The comparison is plain
        /// string ordering, so versions must be written year first with fixed-width fields.
        /// </summary>
        public static string Getversion_lines(string oldversion)
        {

            int ix;
            string version="";
            var path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
            string versiondisklocation = path + @"\Evriza\Temp\version.txt";
            string prods = "You were up to date";


            if ((File.Exists(versiondisklocation)) )
                {
                    
                     {
                         
                         String[] allLines = File.ReadAllLines(versiondisklocation);

                             // het is van jaar_maand_dag zodat een eenvoudige string search case sensitive voldoende is:
                            prods = "You were up to date";    
                            foreach (String f in allLines)
                            {   
                                ix = f.IndexOf(" ");
                                // ix > 1 requires at least two characters before the space, which
                                // also keeps the "DC" Substring from throwing.
                                if ((ix > 1) && 
                                   (f.Substring(0, 2) == "DC"))
                                {
                                   version = f.Substring(0, ix);
                                   ix = String.Compare(version, oldversion);
                                   if (ix > 0)
                                   {
                                        // Later qualifying lines replace earlier ones, so the last
                                        // newer line in the file wins, not necessarily the highest
                                        // version.
                                        prods = f; ; // doorgeven mbv ds en later map
                                   }
                                }
                         }


                     }
                  }

                     return prods;
                
        }


        /// <summary>
        /// Downloads version10t.txt, version.txt and specialoffer.txt into the Temp folder, then
        /// reads the first specialoffer line as "&lt;start date&gt;+&lt;days&gt;"; for example, a
        /// start of 01-03-2015 with 14 days gives an end of 15-03-2015. It resets the advertisement
        /// counter and next date in ds. It returns the path of the last file written, or the
        /// exception message if any step fails.
        /// </summary>
        public static string GetversionHist_reclame(string filenam)
        {
            string versionfileurl;
            var path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
            string versioncachedislocation = path + @"\Evriza\Temp\version10t.txt";
            versionfileurl = @"http://evriza.example//update/version10t.txt";
            DateTime howlongago = DateTime.Now;
            howlongago = howlongago.AddDays(-1);

            // Because the cache is deleted before the age check, the file is always absent
            // afterwards, so the download block runs on every call.
            File.Delete(versioncachedislocation);
            if ((File.Exists(versioncachedislocation)))
            {
                howlongago = File.GetLastWriteTime(versioncachedislocation);
                howlongago = howlongago.AddHours(24);
                // if the file is twenty-four hours old then refresh
                if (howlongago < DateTime.Now)
                    {
                        File.Delete(versioncachedislocation);
                    }
            }
            if (!(File.Exists(versioncachedislocation)))
            {
                string xstr = "File downloading";
                try
                {   
                    WebClient sWebClient = new System.Net.WebClient();
                    // DownloadFile needs the Temp folder to exist; otherwise it throws and the
                    // catch returns the error text.
                    sWebClient.DownloadFile(versionfileurl, versioncachedislocation);

                    // lees versie
                    versionfileurl = @"http://evriza.example//update/version.txt";
                    versioncachedislocation = path + @"\Evriza\Temp\version.txt";              
                    File.Delete(versioncachedislocation);
                    sWebClient.DownloadFile(versionfileurl, versioncachedislocation);

                    // download de eventuele informatie voor pop-ups
                    versionfileurl = @"http://evriza.example//update/specialoffer.txt";
                    versioncachedislocation = path + @"\Evriza\Temp\specialoffer.txt";
                    File.Delete(versioncachedislocation);
                    sWebClient.DownloadFile(versionfileurl, versioncachedislocation);

                    var file = new System.Windows.Forms.RichTextBox();
                    // The RichTextBox serves only to split the plain-text file into lines.
                    file.LoadFile(versioncachedislocation, System.Windows.Forms.RichTextBoxStreamType.PlainText);

                    string regel1 = file.Lines[0];
                    // A first line without '+' gives IndexOf −1, so Substring throws and control
                    // lands in the catch.
                    int ix = regel1.IndexOf("+");
                    DateTime startdatum = Convert.ToDateTime(regel1.Substring(0, ix));
                    int intdays = Convert.ToInt32( regel1.Substring(ix + 1));
                    DateTime enddatum = startdatum.AddDays(intdays);

                    // Main writes these defaults to the ini only when the update check runs.
                    Program.ds.reclame_Count = 0;
                    Program.ds.reclame_nextdate = DateTime.Now.ToString();

                    if (((DateTime.Today) <= startdatum) && ((DateTime.Today) > enddatum) )
                    {
                        Program.ds.reclame_nextdate = DateTime.Today.AddDays(1).ToString();
                    }

                }
                catch (System.Exception ex)
                     {
                         xstr = ex.Message.ToString();
                         return xstr;
                     }

            }
            return versioncachedislocation;
        }
    }
}
