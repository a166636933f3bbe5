/*
 * Gives tests a fresh, empty directory by deleting any existing one with all its contents and
 * creating it again. The two-argument form first joins dir and sub.
 */
using System.IO;

namespace Sync.Common.Test
{
    /// <summary>
    /// test kit , common function for test auto
    /// </summary>
    internal class TestKit
    {
        public static DirectoryInfo EmptyDirectory(string dir, string sub)
        {
            string path = Path.Combine(dir, sub);
            return EmptyDirectory(path);
        }

        public static DirectoryInfo EmptyDirectory(string path)
        {
            if (Directory.Exists(path)) Directory.Delete(path, true);
            return Directory.CreateDirectory(path);
        }
    }
}
