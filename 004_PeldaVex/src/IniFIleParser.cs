using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace PeldaVex
{
    /// <summary>
    /// Thin wrappers over the kernel32 profile APIs. A missing file or key reads as an empty
    /// string.
    /// </summary>
    public class IniFIleParser
    {
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);

        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

        public static void IniWriteValue(string Section, string Key, string Value, string Filepath)
        {
            WritePrivateProfileString(Section, Key, Value, Filepath);
        }

        public static string IniReadValue(string Section, string Key, string Filepath)
        {
            // Values longer than 254 characters are cut off, since one slot holds the terminator.
            StringBuilder temp = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", temp, 255, Filepath);
            return temp.ToString();
        }
    }
}
