/*
 * Starts, re-checks and stops uploads and downloads for one schedule through the managers assigned
 * in Init, and keeps the items in flight. The ss.up and ss.down messages add items on start; on
 * done they remove them and hand them to the engine, so IsTransported is true once both lists are
 * empty. NetPostable, read from the manager's settings, turns the start, check and stop calls into
 * no-ops.
 */
using Sync.Common;
using Sync.Database;
using Sync.Models;
using Sync.Transport;
using System;
using System.Collections.Generic;

namespace Sync.Cores
{
    /// <summary>
    /// 内容下载和上传引擎
    /// </summary>
    public class SyncTransfer
    {
        public Boolean NetPostable = true;
        public SyncSchedule2 Ctx { get; }

        public IDownloadManager Ddm { get; internal set; }
        public IUploadManager Udm { get; internal set; }

        public SyncTransfer(SyncSchedule2 schdule)
        {
            this.Ctx = schdule;
            this.Uploads = new List<UploadItem>();
            this.Downloads = new List<DownloadItem>();
        }

        public void Init(SyncManager sm)
        {
            // Runs from both OnCreate and OnInit, each time assigning the managers the factory
            // returns.
            this.NetPostable = sm.Settings.OpAppendEnable;
            this.Udm = SyncFactory.CreateUPM(sm,this);

            this.Ddm = SyncFactory.CreateDLM(sm,this);
        }

        public void Start()
        {

        }

        public void Stop()
        {
            // Aborts and then waits for every item in flight. The lists are not cleared here;
            // items leave them only through the done handlers.
            foreach (var item in this.Uploads) {
                this.Udm.Abort(item.Id);
                this.Udm.Wait(item.Id);
            }

            foreach (var item in this.Downloads) {
                this.Ddm.Abort(item.Id);
                this.Ddm.Wait(item.Id);
            }
        }

        public void Uninit()
        {

        }

        public Boolean IsTransported()
        {
            return Downloads.Count == 0 && Uploads.Count == 0;
        }

        List<DownloadItem> Downloads;
        List<UploadItem> Uploads;

        public IUploadSet UploadSet { get { return Ctx.Control.Store.Uploads; } }
        public IDownloadSet DownloadSet { get { return Ctx.Control.Store.Downloads; } }
        
        public Boolean StartDownload(String id, OpInfo it)
        {
            if (!NetPostable)
                return false;

            // The control's id is saved in ExtId and persisted before posting, which lets
            // CheckDownload ask whether that transfer was posted.
            var ctl = Ddm.Create(it);
            it.ExtId = ctl.Id;
            it.Update();
            return Ddm.Post(ctl);
        }

        public void CheckDownload(String id, OpInfo it)
        {
            if (!NetPostable)
                return;

            // Looked up by id: a missing transfer is started anew, and an existing one whose ExtId
            // is not posted is posted again. A posted one is left alone.
            var dt = Ddm.GetById(id);
            if (dt == null) {
                this.StartDownload(id, it);
            }
            else if (!Ddm.IsPosted(it.ExtId))
                Ddm.Post(dt);
        }

        public void StopDownload(String id)
        {
            if (!NetPostable)
                return;

            Ddm.RemoveById(id);
        }

        public Boolean OnDownloadStart(DownloadItem it)
        {
            Downloads.Add(it);
            return true;
        }

        public Boolean OnDownloadDone(DownloadItem it)
        {
            try {
                // The item leaves the list before the engine sees it. If the engine or the removal
                // throws, the error goes into the item's Stat instead of propagating, the manager
                // removal is skipped when the engine throws, and true is still returned.
                Downloads.Remove(it);
                Ctx.Engine.DoneDownload(it);
                Ddm.RemoveById(it.Id);
            } catch (Exception ex) {
                it.Stat = XResult.Parse(ex);
            }
            return true;
        }

        public Boolean StartUpload(String id, OpInfo it)
        {
            if (!NetPostable)
                return false;

            var ctl = Udm.Create(it);
            it.ExtId = ctl.Id;
            it.Update();
            return Udm.Post(ctl);
        }

        public void CheckUpload(String id, OpInfo it)
        {
            if (!NetPostable)
                return;

            var ul = Udm.GetById(id);
            if (ul == null) {
                this.StartUpload(id, it);
            }
            else if (!Udm.IsPosted(it.ExtId))
                Udm.Post(ul);
        }

        public void StopUpload(String id)
        {
            if (!NetPostable)
                return;

            Udm.RemoveById(id);
        }

        public Boolean OnUploadStart(UploadItem it)
        {
            Uploads.Add(it);
            return true;
        }

        public Boolean OnUploadDone(UploadItem it)
        {
            try {
                // Same steps as OnDownloadDone, for uploads.
                Uploads.Remove(it);
                Ctx.Engine.DoneUpload(it);
                Udm.RemoveById(it.Id);
            } catch (Exception ex) {
                it.Stat = XResult.Parse(ex);
            }
            return true;
        }
    }

}
