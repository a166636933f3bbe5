/*
 * Reads and writes key=value pairs in ini files by scanning their lines as plain text. A write
 * loads the whole file, finds the section header, bounds the section at the next line starting
 * with "[", replaces the key or inserts it at the section's end, then rewrites the file. A read
 * walks the lines, tracks whether the current header matches, and returns the first matching key's
 * trimmed value.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace PeldaVex
{
    /// <summary>
    /// Thin wrappers over managed versions of the kernel32 profile APIs, which are not there
    /// outside Windows. A missing file or key reads as an empty string.
    /// </summary>
    public class IniFIleParser
    {
        /// <summary>
        /// Sets the key in its section, adding the key, the section or the file where missing.
        /// Sections and keys match without regard to case.
        /// </summary>
        private static long WritePrivateProfileString(string section, string key, string val, string filePath)
        {
            // A missing file starts as an empty list, and WriteAllLines creates the file.
            List<string> lines = File.Exists(filePath) ? File.ReadAllLines(filePath).ToList() : new List<string>();
            int start = lines.FindIndex(l => l.Trim().Equals("[" + section + "]", StringComparison.OrdinalIgnoreCase));
            if (start < 0)
            {
                lines.Add("[" + section + "]");
                start = lines.Count - 1;
            }
            // The section ends at the next header, or at the end of the file when there is none.
            int end = lines.FindIndex(start + 1, l => l.TrimStart().StartsWith("["));
            end = end < 0 ? lines.Count : end;
            int at = lines.FindIndex(start + 1, end - start - 1, l => l.Contains("=") && l.Substring(0, l.IndexOf('=')).Trim().Equals(key, StringComparison.OrdinalIgnoreCase));
            if (at < 0)
                lines.Insert(end, key + "=" + val);
            else
                lines[at] = key + "=" + val;
            // Returns 1 whether or not anything changed.
            File.WriteAllLines(filePath, lines);
            return 1;
        }

        private static int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath)
        {
            string value = def;
            bool inSection = false;
            // With no file, no line matches and the default is returned.
            foreach (string line in File.Exists(filePath) ? File.ReadAllLines(filePath) : new string[0])
            {
                string l = line.Trim();
                if (l.StartsWith("["))
                    inSection = l.Equals("[" + section + "]", StringComparison.OrdinalIgnoreCase);
                else if (inSection && l.Contains("=") && l.Substring(0, l.IndexOf('=')).Trim().Equals(key, StringComparison.OrdinalIgnoreCase))
                {
                    value = l.Substring(l.IndexOf('=') + 1).Trim();
                    break;
                }
            }
            // Values of size characters or more are cut to size minus one, so a 300-character
            // value read with 255 gives its first 254.
            retVal.Append(value.Length < size ? value : value.Substring(0, size - 1));
            return retVal.Length;
        }

        public static void IniWriteValue(string Section, string Key, string Value, string Filepath)
        {
            WritePrivateProfileString(Section, Key, Value, Filepath);
        }

        public static string IniReadValue(string Section, string Key, string Filepath)
        {
            StringBuilder temp = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", temp, 255, Filepath);
            return temp.ToString();
        }
    }
}
