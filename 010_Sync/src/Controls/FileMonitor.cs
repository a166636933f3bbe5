/*
 * Watches one local folder tree and turns any change in it into a payload-less "ss.Modify" message
 * on the owning controller's context. Start replaces any current watcher with one for the folder,
 * or leaves none if the folder is missing; Stop disposes it. Each created, changed, deleted or
 * renamed entry, at any depth, is mapped to a sync path and passed through the engine's filter
 * before the message is posted, so receivers learn that something changed but not what.
 */
using System;
using System.IO;

using Nano.Ext.Logs;

using Sync.Common;
using Sync.Models;

namespace Sync.Controls
{
    public class FileMonitor
    {
        public SyncControler Ctrl { get; }
        private FileSystemWatcher m_watcher;

        public FileMonitor(SyncControler se)
        {
            this.Ctrl = se;
        }

        public void Start(string path)
        {
            // Stopping first keeps at most one watcher alive, so repeated Start calls don't double
            // the events.
            Stop();

            if (XPath.DirectoryExists(path))
                this.m_watcher = CreateWatcher(path, "*.*");
        }

        public void Stop()
        {
            if (m_watcher != null)
            {
                m_watcher.Dispose();
                m_watcher = null;
            }
        }

        private void OnFSWHandle(object source, FileSystemEventArgs e)
        {
            try
            {
                // A null sync path means the file lies outside what the context maps, and the
                // event is dropped.
                var path = Ctrl.Ctx.GetSyncPath(e.FullPath);
                if (path != null && Ctrl.Ctx.Engine.FilterLFI(path))
                {
                    Log.d("[OnFSWHandle] {0}:{1}", e.ChangeType, e.FullPath);
                    Ctrl.Ctx.PostMessage(new Message("ss.Modify", null));
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and swallowed so a failure on one event does not escape the
                // watcher callback.
                Log.w(ex, "[OnFSWHandle] {0}:{1}", e.ChangeType, e.FullPath);
            }
        }

        /// <summary>
        /// For renames the new full path is filtered, so the file's new name decides whether the
        /// message is posted.
        /// </summary>
        private void OnFSWHandle(object sender, RenamedEventArgs e)
        {
            try
            {
                var path = Ctrl.Ctx.GetSyncPath(e.FullPath);
                if (path != null && Ctrl.Ctx.Engine.FilterLFI(path))
                {
                    Log.d("[OnFSWHandle] {0}:{1}", e.ChangeType, e.FullPath);
                    Ctrl.Ctx.PostMessage(new Message("ss.Modify", null));
                }
            }
            catch (Exception ex)
            {
                Log.w(ex, "[OnFSWHandle] {0}:{1}", e.ChangeType, e.FullPath);
            }
        }

        private FileSystemWatcher CreateWatcher(string path, string filter)
        {
            FileSystemWatcher mWatcher = new FileSystemWatcher(path);
            mWatcher.Changed += new FileSystemEventHandler(this.OnFSWHandle);
            mWatcher.Created += new FileSystemEventHandler(this.OnFSWHandle);
            mWatcher.Deleted += new FileSystemEventHandler(this.OnFSWHandle);
            mWatcher.Renamed += new RenamedEventHandler(this.OnFSWHandle);
            mWatcher.Filter = filter;
            mWatcher.EnableRaisingEvents = true;
            mWatcher.NotifyFilter =
                NotifyFilters.FileName | NotifyFilters.DirectoryName
                | NotifyFilters.Size |
                NotifyFilters.LastWrite |
                NotifyFilters.CreationTime;
            // Subdirectories are included so changes anywhere below the root reach the handlers.
            mWatcher.IncludeSubdirectories = true;
            return mWatcher;
        }
    }
}
