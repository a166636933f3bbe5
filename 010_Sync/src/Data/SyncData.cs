/*
 * Ties one sync's context to two metadata stores, a control store and a sync store. The manager's
 * data layer opens them (Load), creates them (Create) or removes them (Clean) in a metadata folder
 * beneath the sync root. Load or Create must run before SSync or SCtrl are used. Uninit closes
 * whatever was opened, and Clean also deletes the folder. The path helpers convert between full
 * local paths, paths relative to the sync root and remote URIs under the context's root URI.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using Sync.Cores;
using Sync.Common;
using Sync.Database;
using Sync.Engines;
using Sync.Models;

namespace Sync.Data
{
    /// <summary>
    /// Per-sync state: the context plus the control and sync metadata stores kept in a hidden
    /// ".calvinor-sync" folder under the sync root.
    /// </summary>
    public class SyncData
    {
        public SyncContext Ctx { get; private set; }

        public string Id { get { return Ctx.Id; } }

        public string Path { get { return Ctx.Path; } }

        public XUri Uri {  get { return Ctx.Uri; } }

        public SyncType ST { get { return Ctx.ST; } }

        /// <summary>
        /// Null until Load or Create sets it; Clean and Uninit check for null, so they also work
        /// when loading failed or never ran.
        /// </summary>
        public SyncStore SSync { get; internal set; }

        public CtrlStore SCtrl { get; internal set; }

        public SyncData(SyncContext ctx)
        {
            Ctx = ctx;
        }

        /// <summary>
        /// Both stores are loaded before either status is verified, so a failing control store does
        /// not stop the sync store load from being attempted.
        /// </summary>
        public void Load(SyncManager sm)
        {
            var dm = sm.Data;
            var userId = sm.Settings.User.Id;
            var metaPath = MakeMetaPath(sm, false);

            SCtrl = dm.LoadCtrlStore(metaPath, Path);
            SSync = dm.LoadSyncStore(metaPath, userId, Id, Path, Uri, ST.ToString());

            G.Verify(SCtrl.Stat);
            G.Verify(SSync.Stat);
        }

        /// <summary>
        /// Passing true to MakeMetaPath makes sure the folder exists and is hidden before the
        /// stores are created in it.
        /// </summary>
        public void Create(SyncManager sm)
        {
            var dm = sm.Data;
            var userId = sm.Settings.User.Id;
            var metaPath = MakeMetaPath(sm, true);

            SCtrl = dm.CreateCtrlStore(metaPath, Path);
            SSync = dm.CreateSyncStore(metaPath, userId, Id, Path, Uri, ST.ToString());

            G.Verify(SCtrl.Stat);
            G.Verify(SSync.Stat);
        }

        public void Clean(SyncManager sm)
        {
            var dm = sm.Data;
            var metaPath = MakeMetaPath(sm, false);

            if (SCtrl != null)
                dm.CleanCtrlStore(metaPath, SCtrl);

            if (SSync != null)
                dm.CleanSyncStore(metaPath, SSync);

            RemoveMetaPath(sm);
        }

        public string GetSyncPath(string fullPath)
        {
            return XPath.SubPath(fullPath, Path);
        }

        public string GetFullPath(string syncPath)
        {
            var its = XPath.RemoveCurrent(syncPath);
            return XPath.FullPath(Path, its); 
        }

        public string GetSyncPath(LFileInfo lfi)
        {
            return GetSyncPath(lfi.FullName);
        }

        /// <summary>
        /// Keeps the root URI's schema and joins the sync path onto the root URI's path.
        /// </summary>
        public XUri GetUri(string syncPath)
        {
            var path = XPath.FullPath(Uri.Path, syncPath);
            return XUri.Create(Uri.Schema, path);
        }

        public XUri GetUri(LFileInfo lfi)
        {
            var syncPath = GetSyncPath(lfi);
            return GetUri(syncPath);
        }

        /// <summary>
        /// Always returns the same folder path. The folder is created and marked hidden only when
        /// create is true, a manager is given and its local file system type is DataType.Normal, so
        /// other types never touch the disk here.
        /// </summary>
        private string MakeMetaPath(SyncManager sm, bool create = true)
        {
            var metaPath = XPath.Combine(Ctx.Path, ".calvinor-sync");

            if (create && sm != null &&
                sm.Settings.LfsType == DataType.Normal)
            {
                var di = new DirectoryInfo(metaPath);
                if (!di.Exists)
                {
                    di.Create();
                    // Refresh reloads the cached directory state so the Attributes read below
                    // belong to the newly created folder.
                    di.Refresh();
                }

                var attr = di.Attributes;
                // OR-ing in Hidden keeps any attributes the folder already has.
                attr = attr | FileAttributes.Hidden;
                File.SetAttributes(metaPath, attr);
            }

            return metaPath;
        }

        private void RemoveMetaPath(SyncManager sm)
        {
            var metaPath = XPath.Combine(Ctx.Path, ".calvinor-sync");

            if (sm != null &&
                sm.Settings.LfsType == DataType.Normal)
            {
                var di = new DirectoryInfo(metaPath);
                if (di.Exists)
                {
                    var attr = di.Attributes;
                    // The Hidden bit is cleared first, then the recursive delete removes the
                    // folder with all its contents.
                    attr &= ~FileAttributes.Hidden;
                    File.SetAttributes(metaPath, attr);
                    di.Delete(true);
                }
            }
        }

        /// <summary>
        /// Closes whichever stores are open without deleting anything on disk.
        /// </summary>
        public void Uninit()
        {
            if (SCtrl != null)
                SCtrl.Close();
            if (SSync != null)
                SSync.Close(); 
        }
    }
}
