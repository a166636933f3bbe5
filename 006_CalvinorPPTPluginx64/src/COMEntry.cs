/*
 * Hooks a COM add-in into PowerPoint that passes the active presentation's file path to a separate
 * local client for upload, through ribbon callbacks or, on hosts with major version 13 or lower, a
 * classic command-bar button. OnConnection wraps the host object in _pptApplication, which startup
 * and the upload path read later, and OnDisconnection disposes it. A click queues
 * UploadAttachmentsTaskFunc on the thread pool, which pings the client, starting it with RunClient
 * if the ping fails, checks that the presentation exists on disk, saves it, and then
 * UploadFileHandle posts create_upload and polls query_upload every five seconds until a final
 * status. HasJob together with ribbon invalidation drives the button's pressed state while work
 * runs, and each outcome is shown to the user in a message box.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using NetOffice;
using NetOffice.Tools;
using NetOffice.PowerPointApi;
using NetOffice.PowerPointApi.Tools;
using NetOffice.PowerPointApi.Enums;
using System.Runtime.InteropServices;
using NetOffice.OfficeApi;
using System.IO;
using System.Management;
using Microsoft.Win32;


namespace CalvinorPPTPlugin_x64
{
    /// <summary>
    /// The add-in is registered under the local machine hive, so it loads for every user and
    /// registering it needs write rights there; the Guid and ProgId are the COM identity Office
    /// uses to create this class.
    /// </summary>
    [COMAddin("", "", 3)]
    [CustomUI("CalvinorPPTPlugin_x64.RibbonUI.xml")]
    [RegistryLocation(RegistrySaveLocation.LocalMachine)]
    [Guid("41c9a0f6-01d7-4ec0-82dc-ff0084add5ec")]
    [ProgId("CalvinorPPTPlugin_x64")]
    public class COMEntry : COMAddin
    {

        /// <summary>
        /// Office asks for ribbon XML once per ribbon type; only the presentation window gets the
        /// TabMailUI resource, and every other RibbonID gets an empty string, meaning no custom UI
        /// for it.
        /// </summary>
        public override string GetCustomUI(string RibbonID)
        {
            if (RibbonID == "Microsoft.PowerPoint.Presentation")
            {
                return Common.ConvertXmlToString("TabMailUI");
            }
            else
            {
                return "";
            }
        }

        #region ribbon
        /// <summary>
        /// Ignores which control is asking and converts the same embedded logo to an IPictureDisp
        /// on each call.
        /// </summary>
        public stdole.IPictureDisp GetButtonImage(NetOffice.OfficeApi.IRibbonControl control)
        {
            return PictureConverter.ImageToPictureDisp(global::CalvinorPPTPlugin_x64.Properties.Resources.logo);
        }

        /// <summary>
        /// Null until the ribbon's onLoad callback runs; refresh skips invalidation while it is
        /// null, as on hosts that use the classic button.
        /// </summary>
        private IRibbonUI _ribbon = null;

        /// <summary>
        /// Keeping the IRibbonUI is what lets refresh later call Invalidate, which makes Office
        /// query the labels and OnGetPressedBtn again.
        /// </summary>
        public void LoadAction(NetOffice.OfficeApi.IRibbonUI control)
        {
            this._ribbon = control;
            this._ribbon.Invalidate();
        }

        /// <summary>
        /// Labels are read from officePlugin.config on every call; a missing key or unreadable file
        /// gives an empty label, because GetConfigValue returns string.Empty in those cases.
        /// </summary>
        public string GetMailGroupLabel(NetOffice.OfficeApi.IRibbonControl control)
        {
            return Common.GetConfigValue("NorvaViaMail");
        }

        public string GetUploadLabel(NetOffice.OfficeApi.IRibbonControl control)
        {
            return Common.GetConfigValue("NorvaViaUpload");
        }

        /// <summary>
        /// Supplies the description text for the upload button from the NorvaViaUploadTooltip key,
        /// the same key the classic button uses as its tooltip.
        /// </summary>
        public string onGetDescriptionBtn(NetOffice.OfficeApi.IRibbonControl control)
        {
            return Common.GetConfigValue("NorvaViaUploadTooltip");
        }
        #endregion

        #region add-in construction

        /// <summary>
        /// Only wires the three lifecycle handlers; the host application object does not exist
        /// until OnConnection runs.
        /// </summary>
        public COMEntry()
            : base()
        {
            this.OnStartupComplete += new OnStartupCompleteEventHandler(Addin_OnStartupComplete);
            this.OnConnection += new OnConnectionEventHandler(Addin_OnConnection);
            this.OnDisconnection += new OnDisconnectionEventHandler(Addin_OnDisconnection);

        }
        #endregion

        #region add-in events handling

        /// <summary>
        /// Set in OnConnection and read by startup, the classic button code and the worker thread;
        /// it stays null if wrapping the host object failed, and those readers then fail inside
        /// their own try blocks.
        /// </summary>
        Application _pptApplication;
        /// <summary>
        /// Milliseconds slept before each poll of upload or share status, so a poll happens every
        /// five seconds.
        /// </summary>
        private const int QueryCommandExecSpace = 5000;
        /// <summary>
        /// Holds the classic button so that it and its ClickEvent subscription stay referenced
        /// after AddClassicControls returns.
        /// </summary>
        private CommandBarButton btnUploadAttachments;

        /// <summary>
        /// Runs once the host has finished loading; any failure, including a null _pptApplication
        /// or an exception inside AddClassicControls, is swallowed so startup goes on.
        /// </summary>
        private void Addin_OnStartupComplete(ref System.Array custom)
        {
            try
            {
                // Only the part before the first dot is parsed: a Version of "12.0" gives 12,
                // which adds the classic button, while "15.0" gives 15 and leaves the work to the
                // ribbon.
                int iVersion = Convert.ToInt32(_pptApplication.Version.Split('.')[0]);
                if (iVersion <= 13)
                {
                    AddClassicControls();       // Office 2007 and before
                }
            }
            catch (Exception )
            {
            }
        }

        /// <summary>
        /// Wraps the raw host object in a NetOffice Application with no parent; if this throws, the
        /// field stays null.
        /// </summary>
        private void Addin_OnConnection(object app, ext_ConnectMode ConnectMode, object AddInInst, ref System.Array custom)
        {
            try
            {
                _pptApplication = new Application(null, app);
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Disposing the wrapper releases the host object it holds; any error is ignored so that
        /// disconnection always completes.
        /// </summary>
        private void Addin_OnDisconnection(ext_DisconnectMode RemoveMode, ref System.Array custom)
        {
            try
            {
                if (null != _pptApplication)
                    _pptApplication.Dispose();
            }
            catch (Exception)
            {

            }
        }
        #endregion

        #region ribbon callback

        /// <summary>
        /// Ribbon onAction callback; the control argument is not used, and the work goes to the
        /// parameterless overload that the classic button also calls.
        /// </summary>
        public void UploadAttachments(NetOffice.OfficeApi.IRibbonControl control)
        {
            this.UploadAttachments();
        }

        public void OpenWebsite(NetOffice.OfficeApi.IRibbonControl control)
        {
            this.OpenWebsite();
        }
        #endregion

        // Office 2007及以前版本目前不支持ribbon toolbar，因此在此处需要添加callback。
        private void AddClassicControls()
        {
            // Any exception from this lookup propagates to Addin_OnStartupComplete, which swallows
            // it, so no button is added.
            CommandBar docCommandBar = _pptApplication.ActivePresentation.CommandBars["Standard"];
            string label = Common.GetConfigValue("NorvaViaUpload");
            string tip = Common.GetConfigValue("NorvaViaUploadTooltip");
            try
            {
                // Indexing Controls by caption finds an existing button with the same label; when
                // the lookup throws, the catch branch creates the button and attaches the click
                // handler.
                btnUploadAttachments = (CommandBarButton)docCommandBar.Controls[label];
            }
            catch (Exception)
            {
                // The final true makes the control temporary, so it is not kept with the command
                // bar and is created again on the next startup.
                btnUploadAttachments = (CommandBarButton)docCommandBar.Controls.Add(
                    NetOffice.OfficeApi.Enums.MsoControlType.msoControlButton, System.Type.Missing,
                    System.Type.Missing, System.Type.Missing, true);
                btnUploadAttachments.Caption = label;
                btnUploadAttachments.Style = NetOffice.OfficeApi.Enums.MsoButtonStyle.msoButtonIconAndCaption;
                btnUploadAttachments.Picture = CalvinorPPTPlugin_x64.PictureConverter.ImageToPicture(global::CalvinorPPTPlugin_x64.Properties.Resources.logo);
                btnUploadAttachments.TooltipText = tip;
                // A click goes through UploadAttachments, which queues the work off the host's
                // thread.
                btnUploadAttachments.ClickEvent += new CommandBarButton_ClickEventHandler(btnUploadAttachments_ClickEvent);
            }
        }

        private void btnUploadAttachments_ClickEvent(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            this.UploadAttachments();
        }

        private void btnOpenWebsite_ClickEvent(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            this.OpenWebsite();
        }

        #region business functions

        /// <summary>
        /// Returns at once; the upload runs on a thread-pool thread, so the host UI stays
        /// responsive while the polling loop sleeps. The instance is passed as state, but the
        /// callback does not read it.
        /// </summary>
        public void UploadAttachments()
        {

            ThreadPool.QueueUserWorkItem(new WaitCallback(UploadAttachmentsTaskFunc), this);

        }

        /// <summary>
        /// The address is read from the WebSite key on each call and handed to an external launcher
        /// rather than opened inside the host.
        /// </summary>
        public void OpenWebsite()
        {
            // Mono's shell execute can't open an address; the desktop's xdg-open does.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
                System.Diagnostics.Process.Start("xdg-open", Common.GetConfigValue("WebSite"));
            else
                System.Diagnostics.Process.Start(Common.GetConfigValue("WebSite"));
        }

        /// <summary>
        /// Worker body. The ping decides whether the local client is reachable: if the post fails
        /// or stat is not OK, RunClient tries to start the client and this run ends, so the user
        /// has to click again once the client is up. Each early exit calls refresh(false) so the
        /// button leaves its busy state.
        /// </summary>
        private void UploadAttachmentsTaskFunc(object obj)
        {
            // Marks a job in progress so the ribbon button shows as unpressed while work runs.
            refresh(true);
            PingCommand pc = new PingCommand();
            // The || short-circuits, so result is read only after postCommand succeeded and
            // decodeJson has filled it.
            if (pc.postCommand() == false || pc.result.stat != "OK")
            {
                RunClient();
                refresh(false);
                return;
            }
            Presentation presentation_t = null;
            try
            {
                // Whether ActivePresentation comes back null or throws when nothing is open, both
                // branches show the same warning and end the job.
                presentation_t = _pptApplication.ActivePresentation;
                if (presentation_t == null)
                {
                    // DefaultDesktopOnly shows the box on the active desktop with no owner window,
                    // which fits this call being made from a worker thread.
                    System.Windows.Forms.MessageBox.Show("当前没有文档打开"
                        , "请保存选择文档"
                        , System.Windows.Forms.MessageBoxButtons.OK
                        , System.Windows.Forms.MessageBoxIcon.Warning
                        , System.Windows.Forms.MessageBoxDefaultButton.Button1
                        , System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly);
                    refresh(false);
                    return;
                }
            }
            catch (Exception)
            {
                System.Windows.Forms.MessageBox.Show("当前没有文档打开"
                        , "请保存选择文档"
                        , System.Windows.Forms.MessageBoxButtons.OK
                        , System.Windows.Forms.MessageBoxIcon.Warning
                        , System.Windows.Forms.MessageBoxDefaultButton.Button1
                        , System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly);
                refresh(false);
                return;
            }


            // A presentation whose FullName is not an existing file, such as one never saved to
            // disk, fails here and the user is asked to save it locally first.
            if (LocalPathExist(presentation_t) == false)
            {
                string strMail = Common.GetConfigValue("NorvaViaMail");
                System.Windows.Forms.MessageBox.Show(string.Format("请先将文档保存至本地，再选择“上传至{0}”"
                    , strMail)
                    , "文件不存在"
                    , System.Windows.Forms.MessageBoxButtons.OK
                    , System.Windows.Forms.MessageBoxIcon.Warning
                    , System.Windows.Forms.MessageBoxDefaultButton.Button1
                    , System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly);
                refresh(false);
                return;
            }

            // Saves and uploads on this thread and returns only after polling has ended, so the
            // refresh(false) after it clears the busy state at the right time.
            UploadMailItemAttachment(presentation_t);
            refresh(false);
            return;
        }


        /// <summary>
        /// Sets the flag first and then invalidates every ribbon control, so the getPressed
        /// callback that Office calls next reads the new value. When _ribbon is null only the flag
        /// changes, and any exception from Invalidate is ignored.
        /// </summary>
        private void refresh(bool hasJob)
        {
            HasJob = hasJob;
            try
            {
                if (_ribbon != null)
                {
                    _ribbon.Invalidate();
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Written by refresh from the worker thread and read by OnGetPressedBtn.
        /// </summary>
        private bool HasJob = false;

        /// <summary>
        /// Returns the inverse of HasJob, so the button reads as pressed when idle and unpressed
        /// while a job runs.
        /// </summary>
        public bool OnGetPressedBtn(NetOffice.OfficeApi.IRibbonControl control)
        {
            try
            {
                if (HasJob)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Any exception, for example while reading FullName, is reported as false.
        /// </summary>
        private bool LocalPathExist(Presentation presentation)
        {
            try
            {
                if (File.Exists(presentation.FullName))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Repeats the null and existence checks so it can be called on its own. Unsaved changes
        /// are saved in place first, so the file the client reads matches what is open; if Save
        /// throws, the user is told to use Save As and nothing is sent. The request carries only
        /// the file's full path, in a FileList with one entry.
        /// </summary>
        private void UploadMailItemAttachment(Presentation presentation)
        {
            if (presentation == null)
                return;

            if (LocalPathExist(presentation) == false)
            {
                return;
            }

            FileList fl = new FileList();
            try
            {
                // Any tri-state value other than msoTrue causes a save.
                if (presentation.Saved != NetOffice.OfficeApi.Enums.MsoTriState.msoTrue)
                    presentation.Save();
            }
            catch (Exception)
            {
                System.Windows.Forms.MessageBox.Show("文件保存失败，请另存后再上传", "文件保存", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
                return;
            }

            try
            {
                Action action = new Action();
                action.Name = presentation.FullName;
                fl.Actions.Add(action);
                // Filled by UploadFileHandle with the gid and server paths of the finished upload.
                long Gid = 0;
                List<string> serPaths = new List<string>();
                // Sets HasJob again; the caller's refresh(false) clears it after UploadFileHandle
                // returns.
                refresh(true);
                // Any exception from the upload and polling, such as a malformed reply, ends up in
                // the catch below with a generic error box.
                UploadFileHandle(fl, ref Gid, ref serPaths);
            }
            catch (Exception)
            {
                System.Windows.Forms.MessageBox.Show("获取文件路径失败", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
            }

        }
        #endregion

        #region 接口

        /// <summary>
        /// Sends create_upload with the file paths and, if the client accepts it, polls
        /// query_upload with the returned upload_id every QueryCommandExecSpace ms. Returns true
        /// only when every entry in the reply's uploads is STAT_DONE; each failure shows its own
        /// message box and returns false. Polling continues while entries are queueing, running,
        /// paused or in the prepare, request or commit stages, and while the reply is ERR_UI_BUSY
        /// or ERR_UPLOAD_NOT_DONE.
        /// </summary>
        public bool UploadFileHandle(FileList flist, ref long Gid, ref List<string> serPaths)
        {
            CreateUpLoadCommand cuc = new CreateUpLoadCommand(flist);
            if (cuc.postCommand())
            {
                // Not logged in: the client is asked to show its main window, and the user is told
                // to log in to the drive before uploading.
                if (cuc.result.stat == "ERR_CLIENT_NOT_LOGINED")
                {
                    ShowMainWinCommand smwc = new ShowMainWinCommand();
                    smwc.postCommand();
                    System.Windows.Forms.MessageBox.Show("请先登录网盘，再进行上传", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                    System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
                    return false;
                }
                else if (cuc.result.stat == "OK")
                {

                    // The sleep comes before the first query, so even an upload that finishes at
                    // once is reported no sooner than five seconds later.
                    while (true)
                    {

                        Thread.Sleep(QueryCommandExecSpace);
                        // Reset at the start of each round so Gid and serPaths describe only the
                        // latest reply; Gid ends as the gid of the last done entry.
                        Gid = 0;
                        serPaths.Clear();
                        QueryUpLoadCommand qupc = new QueryUpLoadCommand(cuc.result.data.upload_id);
                        if (qupc.postCommand())
                        {
                            if (qupc.result.stat == "OK")
                            {
                                bool bRes = true;
                                // With two entries where the first is STAT_DONE and the second
                                // STAT_RUNING, bRes becomes true & false = false and the loop
                                // polls again; once both are STAT_DONE, bRes stays true. One
                                // STAT_DEL, STAT_NO_ACCESS, STAT_ERROR or unknown status ends the
                                // whole call at once, and an empty uploads array leaves bRes true,
                                // which counts as success.
                                foreach (QueryUpLoadCommand.Result.Data.UploadFileInfo ufi in qupc.result.data.uploads)
                                {
                                    bool bUploadSucc = false;
                                    switch (ufi.status)
                                    {
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_QUEUEING:
                                            break;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_RUNING:
                                            break;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_DONE:
                                            bUploadSucc = true;
                                            Gid = ufi.gid;
                                            serPaths.Add(ufi.serverpath);
                                            break;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_DEL:
                                            System.Windows.Forms.MessageBox.Show("您已成功取消上传", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                                            return false;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_NO_ACCESS:
                                            System.Windows.Forms.MessageBox.Show("由于所选目录没有相关权限,操作无法完成", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                                            System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
                                            return false;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_PAUSED:
                                            break;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_PREPARE:
                                            break;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_REQUEST:
                                            break;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_COMMIT:
                                            break;
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_ERROR:
                                        // STAT_ERROR and any status number not in the enum share
                                        // this branch.
                                        default:
                                            System.Windows.Forms.MessageBox.Show("上传过程发生错误，请稍候重试", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                                            System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
                                            return false;

                                    }

                                    bRes &= bUploadSucc;
                                }
                                // The success message names only the first file in the list; with
                                // the single-entry list built by UploadMailItemAttachment, that is
                                // the saved presentation.
                                if (bRes == true)
                                {
                                    string fileName = Path.GetFileName(flist.Actions[0].Name);
                                    string strMail = Common.GetConfigValue("NorvaViaMail");
                                    System.Windows.Forms.MessageBox.Show(string.Format("{0}已成功上传至{1}", fileName, strMail), "文件上传",
                                        System.Windows.Forms.MessageBoxButtons.OK
                                        , System.Windows.Forms.MessageBoxIcon.Information,
                                        System.Windows.Forms.MessageBoxDefaultButton.Button1,
                                        System.Windows.Forms.MessageBoxOptions.ServiceNotification);
                                    return true;
                                }

                            }
                            else if (qupc.result.stat == "ERR_UPLOAD_CANCEL")
                            {
                                System.Windows.Forms.MessageBox.Show("您已成功取消上传", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                                return false;
                            }
                            else if (qupc.result.stat == "ERR_CLIENT_NOT_LOGINED")
                            {
                                System.Windows.Forms.MessageBox.Show("用户注销", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                                return false;
                            }
                            else if (qupc.result.stat == "ERR_UPLOAD_FAILED")
                            {
                                System.Windows.Forms.MessageBox.Show("上传过程发生错误，请稍候重试", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                                System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
                                return false;
                            }
                            else if (qupc.result.stat == "ERR_UI_BUSY" || qupc.result.stat == "ERR_UPLOAD_NOT_DONE")
                            {
                                // Busy or not yet done: go back to the top, sleep, and poll again.
                                continue;
                            }
                            else
                            {
                                System.Windows.Forms.MessageBox.Show("上传过程发生错误，请稍候重试", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                                System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
                                return false;
                            }
                        }
                        else  //没有收到回应
                        {
                            // If a poll gets no reply, the upload ends with a connection message
                            // and is not polled again.
                            string strMail = Common.GetConfigValue("NorvaViaMail");
                            System.Windows.Forms.MessageBox.Show(string.Format("连接网盘失败，请重新登录{0}",strMail), "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            return false;
                        }

                    }
                }
                else
                {
                    // Reached when the client answered create_upload with a stat other than OK or
                    // ERR_CLIENT_NOT_LOGINED.
                    System.Windows.Forms.MessageBox.Show("连接失败，请查看网盘是否启动", "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    return false;
                }
            }
            else
            {
                string strMail = Common.GetConfigValue("NorvaViaMail");
                System.Windows.Forms.MessageBox.Show(string.Format("连接网盘失败，请重新登录{0}",strMail), "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                return false;
            }
        }

        /// <summary>
        /// Follows the same two steps as uploads: create_upload_share or create_share, chosen by
        /// bUploadShareDefault, returns a share_query_id that is polled every QueryCommandExecSpace
        /// ms. On OK, links gets the text that Common.GetLinks builds from url, password and
        /// expiry, and the method returns true. Cancel, failure, a non-OK create reply and unknown
        /// stats return false with no message; only a failed send, at create time or while polling,
        /// reaches the network-error box at the end.
        /// </summary>
        private bool CreateShareLinkHandle(long Gid, List<string> paths, ref List<string> links, bool bUploadShareDefault)
        {
            CreateShareCommand csc = new CreateShareCommand(Gid, paths, bUploadShareDefault);
            if (csc.postCommand())
            {
                if (csc.result.stat == "OK")
                {
                    string queryID = csc.result.data.share_query_id;
                    while (true)
                    {
                        // Cleared each round, so links holds only the entry added from the latest
                        // OK reply.
                        links.Clear();
                        Thread.Sleep(QueryCommandExecSpace);
                        QueryShareCommand qsc = new QueryShareCommand(queryID);
                        if (qsc.postCommand())
                        {
                            if (qsc.result.stat == "OK")
                            {
                                string fullName = Common.GetLinks(qsc.result.data.url, qsc.result.data.passwd, qsc.result.data.expire_time);
                                if (fullName.Length > 0)
                                    links.Add(fullName);
                                return true;
                            }
                            else if (qsc.result.stat == "ERR_SHARE_CANCEL")
                            {
                                return false;
                            }
                            else if (qsc.result.stat == "ERR_SHARE_FAILED")
                            {
                                return false;
                            }
                            else if (qsc.result.stat == "ERR_UI_BUSY" || qsc.result.stat == "ERR_SHARE_NOT_DONE")
                            {
                                continue;
                            }
                            else
                            {

                                return false;
                            }

                        }
                        else
                        {
                            // Leaves the loop and falls through to the network-error box below.
                            break;
                        }
                    } //请求队列完成
                }  //响应请求队列成功
                else   //响应请求队列失败
                {
                    return false;
                }

            }  //发送请求队列成功

            //发送请求队列失败
            System.Windows.Forms.MessageBox.Show("由于网络异常，外链生成失败", "生成外链", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                    System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
            return false;
        }


        /// <summary>
        /// Runs a WMI query on the local machine for each processor's AddressWidth and returns the
        /// value of the last one enumerated as a string, such as "64"; with no results it returns
        /// null.
        /// </summary>
        public string Detect3264()
        {
            ConnectionOptions oConn = new ConnectionOptions();
            ManagementScope oMs = new ManagementScope("\\\\localhost", oConn);
            //get Operating system information
            ObjectQuery oQuery = new ObjectQuery("select AddressWidth from Win32_Processor");
            //execute query
            ManagementObjectSearcher oSearcher = new ManagementObjectSearcher(oMs, oQuery);
            ManagementObjectCollection oReturnCollection = oSearcher.Get();
            string sOs_Bit = null;
            foreach (ManagementObject oReturn in oReturnCollection)
            {
                sOs_Bit = oReturn["AddressWidth"].ToString();
            }
            return sOs_Bit;
        }

        //主程序没有启动时，先启动客户端
        public void RunClient()
        {
            // Reads InstallPath from HKLM under the configured appName and starts the configured
            // lancher file in that folder, using the folder as the working directory. On a 64-bit
            // OS the Wow6432Node path is used, which is where 32-bit installers write their HKLM
            // SOFTWARE keys. If the key is absent nothing starts and no message appears; a missing
            // InstallPath value makes ToString throw, and that, like a failed launch, shows the
            // start-failed box.
            RegistryKey oKey;
            string strInstallPath = "";
            string strRegPath = "";
            string strAppName = Common.GetConfigValue("appName");
            string strLancher = Common.GetConfigValue("lancher");
            //判断WIN64/WIN32
            if (Environment.Is64BitOperatingSystem)
                strRegPath = string.Format("SOFTWARE\\Wow6432Node\\{0}", strAppName);
            else
                strRegPath = string.Format("SOFTWARE\\{0}", strAppName);
            try
            {
                oKey = Registry.LocalMachine.OpenSubKey(strRegPath);
                if (oKey != null)
                {
                    strInstallPath = oKey.GetValue("InstallPath").ToString();
                    System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(Path.Combine(strInstallPath, strLancher)) { WorkingDirectory = strInstallPath });
                }
            }
            catch (Exception)
            {
                string strMail = Common.GetConfigValue("NorvaViaMail");
                System.Windows.Forms.MessageBox.Show(string.Format("启动网盘失败，请自行启动{0}",strMail), "文件上传", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                        System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.ServiceNotification);
            }

        }
        #endregion
    }
}
