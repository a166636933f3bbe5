/*
 * Decides which finished operations get a stored record: uploads and downloads only when they
 * failed, remote-file-created operations always, and any other operation type never; true tells
 * the caller to store the record.
 */
using System.Collections.Generic;
using Nano.Ext.Logs;
using Nano.Json;
using Sync.Common;
using Sync.Models;

namespace Sync.Controls
{
    public class FilterManager
    {
        private Sync.Cores.SyncManager Manager { get; }
        private Dictionary<string, bool> RecordFilters { get; }

        public FilterManager(Sync.Cores.SyncManager sm)
        {
            this.Manager = sm;
        }

        public bool FilterRecord(OpType op, XResult stat)
        {
            switch (op)
            {
                case OpType.Upload:
                case OpType.Download:
                    return !stat.Succeed();
                case OpType.UpRFileCreated:
                case OpType.DownRFileCreated:
                    return true;
            }

            return false;
        }
    }
}
