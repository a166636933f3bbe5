/*
 * Keeps timestamped copies of synced files under the controller's backup directory and lists them
 * back. Each sync path gets a subdirectory named by MakeBackupId. That subdirectory holds an info
 * file whose first line is the sync path, plus copies named base.timestamp.ext. BackupFile writes
 * both, and ListAll pages through the subdirectories, rebuilding a FileBackup from each info file
 * and each copy's name.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Sync.Common;
using Sync.Models;

namespace Sync.Controls.Impls
{
    internal class BackupManager : IBackupManager
    {
        #region Internal Members

        /// <summary>
        /// Name of the per-backup info file. ListAll skips any directory that lacks it, and item
        /// parsing skips the file itself.
        /// </summary>
        public const string INFO_FILE = ".calvinor-file-info";

        #endregion

        #region Ctor and Properties

        public BackupManager(SyncControler ctx)
        {
            Ctx = ctx;
        }

        public SyncControler Ctx { get; }

        #endregion

        #region Internal Members

        /// <summary>
        /// The id is computed from syncPath alone, so every backup of one path is filed under the
        /// same subdirectory.
        /// </summary>
        public string MakeBackupId(string syncPath)
        {
            return XCrypt.ToUrlBase64Sha1(syncPath);
        }

        public void BackupFile(string syncPath)
        {
            string fpath = Ctx.GetFullPath(syncPath);

            string bkId = MakeBackupId(syncPath);
            string dir = EnableFileBackupDirectory(bkId);
            FileInfo fi = new FileInfo(fpath);

            string bkf = MakeBackupFileName(fi);
            string dst = XPath.Combine(dir, bkf);
            string tmp = XPath.Combine(dir, bkf + ".bk");

            // A missing source file returns here quietly. The backup directory has already been
            // resolved by this point, but no info file has been written yet.
            if (!XPath.FileExists(fi.FullName))
                return;

            MakeBackupInfoFile(dir, syncPath, fi);
            XPath.ReplaceFile(fi.FullName, dst, tmp);
            XPath.DeleteFile(tmp);
        }

        /// <summary>
        /// 只备份文件
        /// </summary>
        public IEnumerable<FileBackup> ListAll(int index, int count)
        {
            // Because this is an iterator, none of this code runs until the caller starts
            // enumerating.
            string dir = XPath.EnableDirectory(Ctx.GetBackupDirectory());
            DirectoryInfo di = new DirectoryInfo(dir);

            // Paging: begin is computed as a long so that a large index*count does not overflow
            // int. For example, index 2 and count 10 give begin 20, so the 21st to 30th valid
            // backups are yielded, and the loop stops once idx reaches 30. Directories that are
            // skipped are not counted.
            long begin = (long)index * count;
            long idx = 0;

            foreach (var d in di.EnumerateDirectories())
            {
                if (idx >= begin + count) break;

                string p = XPath.Combine(d.FullName, INFO_FILE);
                if (!XPath.FileExists(p))
                    continue;

                var fb = MakeFileBackupInfo(d, p);
                if (fb == null)
                    continue;

                if (idx++ < begin) continue;
                yield return fb;
            }
        }

        #endregion

        #region Internal Members

        /// <summary>
        /// Reads only the first line of the info file, as the sync path, and uses the directory
        /// name as the id. It then adds each copy whose name matches that path's file name, keyed
        /// by timestamp; TryAdd drops a second copy with the same timestamp.
        /// </summary>
        private FileBackup MakeFileBackupInfo(DirectoryInfo info, string infoFile)
        {
            var fb = new FileBackup();

            using (var fs = new FileStream(infoFile, FileMode.Open))
            using (var sr = new StreamReader(fs))
            {
                fb.Path = sr.ReadLine();
            }

            fb.Id = info.Name;

            string name = XPath.GetFileName(fb.Path);
            foreach (var it in info.EnumerateFiles())
            {
                if (it.Name == INFO_FILE)
                    continue;

                var item = MakeFileBackupItemInfo(it, name);
                if (item == null)
                    continue;

                fb.Items.TryAdd(item.LV, item);
            }

            return fb;
        }

        /// <summary>
        /// Returns null unless info.Name has the same extension as name and its stem starts with
        /// name's stem. The text after that stem and one separator, with trailing dots removed,
        /// must be numeric for long.Parse and becomes LV. MakeBackupFileName writes report.123..txt
        /// for report.txt, because Path.GetExtension keeps the leading dot; the trimmed dots are
        /// those doubled separators.
        /// </summary>
        private FileBackup.Item MakeFileBackupItemInfo(FileInfo info, string name)
        {
            string n = XPath.GetFileNameWithoutExtension(name);
            string e = XPath.GetExtension(name);

            string n2 = XPath.GetFileNameWithoutExtension(info.Name);
            string e2 = XPath.GetExtension(info.Name);

            if (e2 != e)
                return null;

            int idx = n2.IndexOf(n);
            if (idx != 0)
                return null;

            int b = idx + n.Length + 1;
            int r = n2.Length - b;
            if (r < 0)
                return null;

            string f2 = n2.Substring(b, r).TrimEnd('.');
            if (f2.Length == 0)
                return null;

            long lv = long.Parse(f2);
            return new Models.FileBackup.Item
            {
                LV = lv,
                Name = XPath.ValidName(info.FullName),
                Size = info.Length,
            };
        }

        private string EnableFileBackupDirectory(string bkId)
        {
            return XPath.EnableSubDirectory(Ctx.GetBackupDirectory(), bkId);
        }

        private string MakeBackupFileName(FileInfo info)
        {
            string e = Path.GetExtension(info.Name);
            string n = XPath.GetFileNameWithoutExtension(info.Name);

            // The file's last write time, converted through XFileTime, becomes the number that
            // MakeFileBackupItemInfo later parses back as LV.
            long ts = XFileTime.ToTimestamp(info, FileTimeType.LastWriteTime, XTime.UtcNow);
            return string.Format("{0}.{1}.{2}", n, ts, e);
        }

        private void MakeBackupInfoFile(string dir, string syncPath, FileInfo lfi)
        {
            string p = XPath.Combine(dir, INFO_FILE);
            using (var fs = new FileStream(p, FileMode.OpenOrCreate, FileAccess.ReadWrite))
            using (var sw = new StreamWriter(fs))
            {
                sw.WriteLine(syncPath);
            }
        }

        #endregion
    }

}
