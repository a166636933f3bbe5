/*
 * Declares the controller-side contracts for backing up sync paths, moving cached items, and
 * creating, checking, fetching and removing sync events. The event manager exposes the
 * IEventHandler that consumes the events.
 */
using System;
using System.Collections.Generic;
using Sync.Common;
using Sync.Models;
using Nano.Json;

namespace Sync.Controls
{
    public interface IBackupManager
    {
        String MakeBackupId(String syncPath);
        void BackupFile(String syncPath);
        /// <summary>
        /// start and count select one page of the backup list.
        /// </summary>
        IEnumerable<FileBackup> ListAll(int start, int count);
    }

    public interface ICacheManager
    {
        void MoveTo(String id, String subPath);
        String MakeCachePath(String id);
    }

    public interface IEventHandler
    {
        bool HandleEvent(SyncEvent evt);
    }

    public interface IEventManager
    {
        IEventHandler Handler { get; }
        /// <summary>
        /// Events can be built from explicit fields or from an OpInfo. Check also judges an OpInfo.
        /// </summary>
        SyncEvent Create(EventType t, String id, String path, XUri uri, XResult stat, JNode data);
        SyncEvent Create(OpInfo it);
        bool Check(OpInfo it);
        void GetById(String id);
        void RemoveById(String id);
    }
}
