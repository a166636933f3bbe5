using System;
using System.IO;

namespace Calvinor.Common
{
    public class Utils
    {
        /// <summary>
        /// Units are binary multiples of 1024 with two decimals. Example: 1536 gives "1.50 KB". A
        /// negative size gives "0B", with no space.
        /// </summary>
        public static string FormatSize(long filesize)
        {
            if (filesize < 0)
            {
                return "0B";
            }
            else if (filesize >= 1024 * 1024 * 1024)
            {
                return string.Format("{0:0.00} GB", (double)filesize / (1024 * 1024 * 1024));
            }
            else if (filesize >= 1024 * 1024)
            {
                return string.Format("{0:0.00} MB", (double)filesize / (1024 * 1024));
            }
            else if (filesize >= 1024)
            {
                return string.Format("{0:0.00} KB", (double)filesize / (1024));
            }
            else
            {
                return string.Format("{0:0.00} B", (double)filesize);
            }
        }

        public static string EnableFile(string path)
        {
            if (!System.IO.File.Exists(path))
            {
                // Creates an empty file and disposes the stream straight away, so the handle is
                // not left open.
                using (File.Create(path)) { }
            }
            return path;
        }

        /// <summary>
        /// Makes sure dir exists, then makes sure an empty file with that name exists inside it.
        /// </summary>
        public static string EnableSubFile(string dir, string name)
        {
            dir = EnableDirectory(dir);
            string filename = System.IO.Path.Combine(dir, name);
            return EnableFile(filename);
        }

        public static string EnableDirectory(string path)
        {
            if (!System.IO.Directory.Exists(path))
                System.IO.Directory.CreateDirectory(path);
            return path;
        }

        public static string EnableSubDirectory(string dir, string name)
        {
            string filename = System.IO.Path.Combine(dir, name);
            return EnableDirectory(filename);
        }

        /// <summary>
        /// True for Windows version 5.3 and above, that is, above 5.2. Example: 5.1 gives false and
        /// 6.0 gives true.
        /// </summary>
        public static bool IsOverWindowXP()
        {
            Version osVersion = Environment.OSVersion.Version;
            if (osVersion.Major < 5)
                return false;
            if (osVersion.Major == 5)
            {
                return (osVersion.Minor > 2);
            }
            return true;
            
        }
    }
}
