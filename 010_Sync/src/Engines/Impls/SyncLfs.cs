/*
 * Implements the local file system side of sync on disk. It turns FileInfo and DirectoryInfo
 * metadata into LFileInfo records, opens files for reading, lists the children of a directory and
 * deletes entries. Open failures on IOException are thrown as XError, while delete failures are
 * returned as XResult values.
 */
using Sync.Common;
using Sync.Database;
using Sync.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using Nano.Ext.Error;

namespace Sync.Engines.Impls
{
    class SyncLfs : AbstructLfs
    {
        /// <summary>
        /// Ctx is assigned again after the base constructor runs, so this class's own accesses use
        /// this context.
        /// </summary>
        public SyncLfs(SyncContext ctx) : base(ctx) 
        {
            Ctx = ctx;
        }

        /// <summary>
        /// The share flags let other processes keep writing, renaming or deleting the file while it
        /// is being read. Only IOException is wrapped as LERR_IO_EXCEPTION, and other exceptions
        /// propagate unchanged.
        /// </summary>
        public override Stream OpenFile(LFileInfo lfi)
        {
            try
            {
                return new FileStream(lfi.FullName, FileMode.Open, FileAccess.Read,
                            FileShare.Read | FileShare.Write | FileShare.Delete);
            }
            catch (IOException ioe)
            {
                throw new XError("LERR_IO_EXCEPTION", ioe.Message, ioe);
            }
        }

        public override Boolean Exists(LFileInfo lfi)
        {
            return lfi.IsDirectory() ? XPath.DirectoryExists(lfi.FullName) : XPath.FileExists(lfi.FullName);
        }

        /// <summary>
        /// Lazy iterator: the directory is read only as the caller enumerates. A non-directory
        /// yields nothing, and a null predicate keeps every entry.
        /// </summary>
        public override IEnumerable<LFileInfo> Select(LFileInfo lfi, Predicate<LFileInfo> pred)
        {
            if (lfi.IsDirectory())
            {
                DirectoryInfo di = new DirectoryInfo(lfi.FullName);
                foreach (FileSystemInfo fsi in di.EnumerateFileSystemInfos())
                {
                    LFileInfo newInfo = new LFileInfo();
                    UpdateInfo(newInfo, fsi);
                    if (pred == null || pred(newInfo))
                        yield return newInfo;
                }
            } 
        }

        protected override XResult RemoveFile(String fullPath)
        {
            try
            {
                File.Delete(fullPath);
                return XResult.OK; 
            }
            catch (Exception ex)
            {
                return XResult.Parse(ex);
            }
        }

        /// <summary>
        /// Directory.Delete without the recursive flag succeeds only on an empty directory.
        /// Otherwise the exception becomes a failed XResult.
        /// </summary>
        protected override XResult RemoveDirectory(String fullPath)
        {
            try
            {
                Directory.Delete(fullPath);
                return XResult.OK;
            }
            catch (Exception ex)
            {
                return XResult.Parse(ex);
            }
        }

        /// <summary>
        /// Creates the directory on disk and then reads its metadata back.
        /// </summary>
        protected override LFileInfo EnableDirectory(String syncPath)
        {
            String path = Ctx.GetFullPath(syncPath);
            XPath.EnableDirectory(path);
            return GetInfo(syncPath);
        }

        /// <summary>
        /// The directory test runs first, so a path that is a directory never gets file metadata.
        /// Returns null when nothing exists at the path.
        /// </summary>
        protected override LFileInfo FindByPath(String syncPath)
        {
            String path = Ctx.GetFullPath(syncPath);

            LFileInfo re = new LFileInfo();
            if (XPath.DirectoryExists(path))
            {
                DirectoryInfo di = new DirectoryInfo(path);
                UpdateInfo(re, di);
                return re;
            }
            else if (XPath.FileExists(path))
            {
                FileInfo fi = new FileInfo(path);
                UpdateInfo(re, fi);
                return re;
            }
            else return null; 
        }

        /// <summary>
        /// One timestamp is taken first and passed to all three time conversions, so they share the
        /// same reference time.
        /// </summary>
        private void UpdateInfo(LFileInfo lfi, FileSystemInfo info)
        {
            long now = XTime.Timestamp; 
            lfi.Name = info.Name;
            lfi.MTime = XFileTime.ToTimestamp(info, FileTimeType.LastWriteTimeUtc, now);
            lfi.ATime = XFileTime.ToTimestamp(info, FileTimeType.LastAccessTimeUtc, now);
            lfi.CTime = XFileTime.ToTimestamp(info, FileTimeType.CreationTimeUtc, now);
            lfi.Attr = (Int32)info.Attributes;
            // Size is the file length for files and 0 for directories.
            lfi.Size = info is FileInfo ? ((FileInfo)info).Length : 0;
            lfi.FullName = XPath.ValidName(info.FullName); 
        }
    }
}
