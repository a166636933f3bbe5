/*
 * Talks to the update server over HTTP: it checks that the network is reachable, logs on with the
 * account details, and fetches the list of files the account may download. GetFileList calls logon
 * first and reuses the cookies from that response on the file-list request, so the two requests
 * must run in that order. Along the way it writes the server's key answer into Program.ds.key,
 * which Main later compares with the stored key and saves.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Xml;
using System.IO;
using Evriza;


namespace PelroRen
{
    static class Http
    {
        private enum InternetConnectionState : int
        {
            INTERNET_CONNECTION_MODEM = 0x1,
            INTERNET_CONNECTION_LAN = 0x2,
            INTERNET_CONNECTION_PROXY = 0x4,
            INTERNET_RAS_INSTALLED = 0x10,
            INTERNET_CONNECTION_OFFLINE = 0x20,
            INTERNET_CONNECTION_CONFIGURED = 0x40
        }
        /// <summary>
        /// Treats the network as available when a read stream to a public web page opens. Any
        /// exception, whatever its cause, yields false, and the using blocks close the stream and
        /// client at once.
        /// </summary>
        public static bool CheckForInternetConnection()
        {
            try
            {
                using (var client = new System.Net.WebClient())
                using (var stream = client.OpenRead("http://www.google.com"))
                {
                    return true;
                }
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Returns an empty list unless logon answers with a 29-character string or one starting
        /// with lowercase "free" or "demo". Offline, logon returns "Logon procedure faild", which
        /// does not start with "Invalid", so the key becomes "LOGON PROCEDURE FAILD". Its 21
        /// characters skip the download, which also keeps the null cookie collection away from
        /// CookieContainer.Add.
        /// </summary>
        public static List<EvrizaFile> GetFileList(string email, string pswd, string serial, string version)
        {
            List<EvrizaFile> filelist = new List<EvrizaFile>();

            CookieCollection collection_read = null;
            string email_valid = "";

            email_valid = logon(email, pswd, serial, version, out collection_read);
            if (email_valid.StartsWith("Invalid"))
            {
                // Any answer beginning with "Invalid" downgrades the key to "free", and the list
                // stays empty.
                Program.ds.key ="free"; 
            }
            if (!email_valid.StartsWith("Invalid"))
            {
                Program.ds.key = email_valid.ToUpper();                
                // The test runs on the answer as received, before upper-casing, so "FREE" would
                // not match; | evaluates all three operands but gives the same result as ||.
                if (email_valid.Length == 29 | email_valid.StartsWith("free") | email_valid.StartsWith("demo"))
                {
                    HttpWebResponse response;
                    StreamReader reader;
                    string line;
                    XmlDocument element;
                    EvrizaFile file;
                    // The email is sent Base64-encoded in the query string.
                    string fileurl = "http://evriza.example/3getFiles.php" + "?t=" + Secure.Encode(email);

                    var request = (HttpWebRequest)HttpWebRequest.Create(fileurl);
                    //cookie
                    request.CookieContainer = new CookieContainer();
                    // Adding the logon cookies lets the server tie this request to the session
                    // that logon opened.
                    request.CookieContainer.Add(collection_read);
                    response = (HttpWebResponse)request.GetResponse();
                    reader = new StreamReader(response.GetResponseStream());
                    line = reader.ReadLine();
                    // Each response line is parsed as its own XML document, so the server must
                    // send one complete item element per line, with filename and lasttime
                    // children; a line that is not well-formed XML, or lacks either node, throws.
                    while (line != null)
                    {
                        element = new XmlDocument();
                        element.LoadXml(line);
                        file = new EvrizaFile();
                        file.Filename = element.SelectSingleNode("//item/filename").InnerText;
                        // Convert.ToDateTime parses with the current culture, so the lasttime text
                        // must be in a format that culture accepts.
                        file.LastTime = Convert.ToDateTime(element.SelectSingleNode("//item/lasttime").InnerText);
                        filelist.Add(file);
                        line = reader.ReadLine();
                    }
                    response.Close();
                }
            }
            return filelist;
        }
        /// <summary>
        /// Builds "email|hexpassword|serial|version", Base64-encodes it into the query and returns
        /// the whole response body as text; for pswd "ab" the middle field is "6162". Without
        /// connectivity it skips the request, sets cookies to null and returns the failure text.
        /// </summary>
        public static string logon(string email, string pswd, string serial, string version, out CookieCollection cookies)
        {
            string email_valid = "Logon procedure faild";
            string fileinfo = String.Format("{0}|{1}|{2}|{3}", email, Secure.StringToHex(pswd), serial, version);
            string fileurl = String.Format("http://evriza.example/3versionchk.php?t={0}", Secure.Encode(fileinfo));

            if (CheckForInternetConnection())
            {
                HttpWebResponse res_response;  
                //get cookie from webside
                var res_request = (HttpWebRequest)HttpWebRequest.Create(fileurl);
                res_request.CookieContainer = new CookieContainer();
                res_response = (HttpWebResponse)res_request.GetResponse();
                // The response cookies are handed back through the out parameter for GetFileList's
                // follow-up request.
                cookies = res_response.Cookies;
                StreamReader reader = new StreamReader(res_response.GetResponseStream());
                email_valid = reader.ReadToEnd();
                res_response.Close();

                return email_valid;
            }
            else
            {
                cookies = null;
                return email_valid;
            }
        }
    }
}
