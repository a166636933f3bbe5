/*
 * Wraps System.IO path, file and directory calls so that the path strings they return use forward
 * slashes. It also adds text-only helpers for relative paths. SubPath, FullPath and RemoveCurrent
 * work on string prefixes without touching the disk. IsParentOf and IsSame compare paths ignoring
 * case and slash direction. The Enable methods create a missing directory or file and hand the
 * path back, so calls chain: EnableSubFile first makes the directory, then the empty file inside
 * it.
 */
using System;
using System.IO;

namespace Sync.Common
{
	public class XPath
	{
		/// <summary>
		/// Null passes through as null; only separators change, and nothing else is checked.
		/// </summary>
		public static string ValidName(string path)
		{
			if (path == null)
				return null;
			return path.Replace('\\', '/');
		}

		public static string Combine(string path1, string path2)
		{
			return Path.Combine(path1, path2).Replace('\\', '/');
		}

		public static string Combine(string path1, string path2, string path3)
		{
			return Path.Combine(path1, path2, path3).Replace('\\', '/');
		}

		public static string Combine(string path1, string path2, string path3, string path4)
		{
			return Path.Combine(path1, path2, path3, path4).Replace('\\', '/');
		}

		public static string Combine(params string[] args)
		{
			return Path.Combine(args).Replace('\\', '/');
		}

		/// <summary>
		/// Returns "" when both paths are equal. When dirPath is a case-sensitive prefix, it
		/// returns the remainder without its leading '/', so "/a/b/c" under "/a/b" gives "c".
		/// Otherwise it returns null.
		/// </summary>
		public static string SubPath(string fullPath, string dirPath)
		{
			if (fullPath == dirPath)
				return "";
			else if (fullPath.IndexOf(dirPath) == 0)
			{
				string sub = fullPath.Substring(dirPath.Length);
				if (sub.StartsWith("/"))
					return sub.Substring(1);
				return sub;
			}
			else
				return null;
		}

		/// <summary>
		/// A leading "./" is dropped before combining, so ("/a", "./b") gives "/a/b". A lone "."
		/// becomes "", so Path.Combine returns the base path unchanged.
		/// </summary>
		public static string FullPath(string fullPath, string subPath)
		{
			subPath = RemoveCurrent(subPath);
			return Combine(fullPath, subPath);
		}

		public static string RemoveCurrent(string path)
		{
			if (path == ".")
				return path.Substring(1);
			else if (path.StartsWith("./"))
				return path.Substring(2);
			else
				return path;
		}

		public static string GetDirectory(string path)
		{
			return Path.GetDirectoryName(path).Replace('\\', '/');
		}

		/// <summary>
		/// Strict and case-insensitive: a path is not its own parent, and trailing slashes are
		/// ignored. For "/A/" and "/a/b" the parts become "/a" and "/a/b", and the character after
		/// the prefix is '/', so the result is true. For "/a" against "/ab" that character is 'b',
		/// so the result is false.
		/// </summary>
		public static bool IsParentOf(string parent, string child)
		{
			string p = parent.Replace('\\', '/').TrimEnd('/').ToLowerInvariant();
			string c = child.Replace('\\', '/').TrimEnd('/').ToLowerInvariant();

			// Lengths and the boundary char come from the normalised strings, so trailing or back
			// slashes do not shift the index.
			if(p.Length < c.Length && c.IndexOf(p) == 0)
				return p.Length == 0 || c[p.Length] == '/';

			return false;
		}

		/// <summary>
		/// Ignores case and slash direction but not trailing slashes, so "/a/" and "/a" differ
		/// here, while IsParentOf trims them.
		/// </summary>
		public static bool IsSame(string path1, string path2)
		{
			string p1 = path1.Replace('\\', '/');
			string p2 = path2.Replace('\\', '/');

			return String.Compare(p1, p2, true) == 0;
		}

		public static string GetFileName(string path)
		{
			return Path.GetFileName(path).Replace('\\', '/');
		}

		public static string GetFileNameWithoutExtension(string path)
		{
			return Path.GetFileNameWithoutExtension(path).Replace('\\', '/');
		}

		public static string GetExtension(string path)
		{
			return Path.GetExtension(path).Replace('\\', '/');
		}

        /// <summary>
        /// File.Replace needs an existing destination, so a missing one is handled by a plain move
        /// and no backup is made. Metadata errors are ignored during the replace.
        /// </summary>
        public static void ReplaceFile(string sourceFileName, string destinationFileName, string destinationBackupFileName)
        {
            if (FileExists(destinationFileName))
                File.Replace(sourceFileName, destinationFileName, destinationBackupFileName, true);
            else
                File.Move(sourceFileName, destinationFileName);
        }

        public static void Move(string sourceFileName, string destinationFileName)
        {
            File.Move(sourceFileName, destinationFileName);
        }

        public static void MoveDirectory(string sourceFileName, string destinationFileName)
        {
            Directory.Move(sourceFileName, destinationFileName);
        }

        public static void DeleteFile(string path)
        {
            File.Delete(path);
        }

		/// <summary>
		/// Creates the directory that will hold the file and returns that directory, not the file
		/// path.
		/// </summary>
		public static string EnableFilePath(string path)
		{
			string dir = GetDirectory(path);
			return EnableDirectory(dir);
		}

		public static string EnableFile(string path)
		{
			// The stream from File.Create is disposed at once, so no handle stays open. An
			// existing file is left as it is.
			if (!File.Exists(path))
			{
				using (File.Create(path))
				{
				}
			}
			return path;
		}

		public static string EnableSubFile(string dir, string name)
		{
			dir = EnableDirectory(dir);
			string path = XPath.Combine(dir, name);
			return EnableFile(path);
		}

		public static string EnableDirectory(string path)
		{
			if (!Directory.Exists(path))
				Directory.CreateDirectory(path);
			return path;
		}

		public static string EnableSubDirectory(string dir, string name)
		{
			string path = XPath.Combine(dir, name);
			return EnableDirectory(path);
		}

		/// <summary>
		/// A missing directory is ignored. With recursive false, a non-empty directory makes
		/// Directory.Delete throw.
		/// </summary>
		public static void DeleteDirectory(string dir, bool recursive)
		{
			if (Directory.Exists(dir))
				Directory.Delete(dir, recursive);
		}

	    /// <summary>
	    /// Relative paths resolve against the process's current directory.
	    /// </summary>
	    public static string GetFullPath(string path)
	    {
            return Path.GetFullPath(path).Replace('\\', '/');
	    }

        public static bool FileExists(string fileName)
        {
            return File.Exists(fileName);
        }

        public static bool DirectoryExists(string fileName)
        {
            return Directory.Exists(fileName);
        }
    }
}
