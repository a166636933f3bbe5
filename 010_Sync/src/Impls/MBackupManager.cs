/*
 * Keeps an in-memory record of backed-up files: one FileBackup per sync path, keyed by an id
 * derived from that path, with one entry for each local version. BackupFile reads the local file
 * info, records that version under the path's entry and removes the local file through the local
 * file system. ListAll pages through the recorded entries.
 */
using Sync.Common;
using Sync.Controls;
using Sync.Database;
using Sync.Engines;
using Sync.Models;
using System.Collections.Generic;
using System.Collections.Concurrent;

namespace Sync.Impls
{
    internal class MBackupManager : IBackupManager
    {
        public SyncControler Ctrl { get; }

        public ConcurrentDictionary<string, FileBackup> Items { get; }

        public MBackupManager(SyncControler ctx)
        {
            Ctrl = ctx;
            Items = new ConcurrentDictionary<string, FileBackup>();
        }

        /// <summary>
        /// BackupFile keys Items by the id returned here, so backups of one sync path are grouped
        /// under that path's FileBackup.
        /// </summary>
        public string MakeBackupId(string syncPath)
        {
            return XCrypt.ToUrlBase64Sha1(syncPath);
        }

        public void BackupFile(string syncPath)
        {
            var lfs = Ctrl.Ctx.Engine.Lfs;
            var lfi = lfs.GetInfo(syncPath);
            var localPath = Ctrl.GetFullPath(syncPath);
            var id = MakeBackupId(syncPath);
            var fi = null as FileBackup;
            // Uses GetOrAdd rather than a plain add. If another thread added the id between the
            // lookup and this line, that thread's entry is used and the new one is discarded.
            if (!Items.TryGetValue(id, out fi))
            {
                fi = Items.GetOrAdd(id, new FileBackup { Id = id, Path = syncPath, });
            }

            var fii = null as FileBackup.Item;
            // A version that is already recorded is left alone, and in that case the local file is
            // not removed.
            if (fi.Items.TryGetValue(lfi.Version, out fii))
            {
            }
            else
            {
                // The entry keeps only the version, name and size. It is built before RemoveFile,
                // so it holds the values read from lfi.
                var nfii = new FileBackup.Item { LV = lfi.Version, Name = lfi.FullName, Size = lfi.Size, };
                lfs.RemoveFile(lfi);
                fi.Items.TryAdd(nfii.LV, nfii);
            }
        }

        public IEnumerable<FileBackup> ListAll(int index, int count)
        {
            // The product is computed in long so that index times count cannot overflow int. For
            // example, index 2 and count 10 give from = 20, so the 21st to 30th entries are
            // yielded in enumeration order.
            long from = (long)index * count, n = 0;
            foreach (var kv in Items)
            {
                if (n < from) { n += 1; continue; }
                if (n >= from + count) break;
                var fi = kv.Value;
                n += 1;
                yield return fi;
            }

            yield break;
        }
    }
}
