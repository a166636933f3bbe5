/*
 * Adds an upload button to Excel, on the ribbon for newer versions or on the classic Standard
 * command bar when the major version is 13 or lower, and hands the active workbook's saved file to
 * a local desktop drive client when the button is pressed. A click queues
 * UploadAttachmentsTaskFunc on the thread pool. That method pings the client and, if the ping
 * fails, launches the client from its registry install path. Otherwise it saves the workbook and
 * passes its path to UploadFileHandle, which polls the client every five seconds until each file
 * reaches an end state. Two shared flags set the button's state: BtnEnable is cleared by a
 * double-click and set again by any cell change, and HasJob is held true while an upload runs.
 * LoadAction must store _ribbon before Invalidate can refresh the ribbon; without a ribbon, the
 * classic button's Enabled is set directly.
 */
using System;
using NetOffice.Tools;
using NetOffice.ExcelApi.Tools;
using System.IO;
using NetOffice.ExcelApi;
using NetOffice.OfficeApi;
using NetOffice.OfficeApi.Enums;
using System.Diagnostics;
using System.Management;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json;
using System.Collections.Generic;
using System.IO.Pipes;
using System.Threading;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace AlvoLia
{
	#region COM AddIn

	/// <summary>
	/// The Guid and ProgId identify the add-in's COM registration, which RegistryLocation places
	/// under the current user's hive.
	/// </summary>
	[COMAddin("", "", 3), CustomUI("AlvoLia.RibbonUI.xml"), RegistryLocation(RegistrySaveLocation.CurrentUser), Guid("400f629b-4099-40e4-9a2b-7cd6537e8916"), ProgId("AlvoLia")]
	public class COMEntry : COMAddin
	{
		/// <summary>
		/// Pause in milliseconds between polling requests in UploadFileHandle and
		/// CreateShareLinkHandle, so each round waits 5 seconds before asking the client again.
		/// </summary>
		const int QueryCommandExecSpace = 5000;
		private IRibbonUI _ribbon;
		/// <summary>
		/// NetOffice wrapper around the host Excel, set in Addin_OnConnection and read by the event
		/// handlers and the upload path; if that wrapping failed it stays null, and the handlers'
		/// catch blocks absorb the resulting exceptions.
		/// </summary>
		private NetOffice.ExcelApi.Application _excelApplication;
		/// <summary>
		/// Turns false on a sheet double-click and true on a sheet change; together with HasJob it
		/// decides what OnGetPressedBtn returns.
		/// </summary>
		private bool BtnEnable = true;
		/// <summary>
		/// True from the start of UploadAttachmentsTaskFunc until it ends, changed only through
		/// refresh so the ribbon is invalidated with each change.
		/// </summary>
		private bool HasJob = false;
		/// <summary>
		/// Classic command-bar button, used only when no ribbon was loaded; it is looked up by the
		/// caption taken from the NorvaViaUpload config value.
		/// </summary>
		private CommandBarButton btnUploadAttachments;

		#region 构造函数
		public COMEntry()
			: base()
		{
			// The handlers are attached in the constructor so they are in place before the host
			// calls them; OnConnection sets _excelApplication, which OnStartupComplete then needs.
			base.OnStartupComplete += new OnStartupCompleteEventHandler(Addin_OnStartupComplete);
			base.OnConnection += new OnConnectionEventHandler(Addin_OnConnection);
			base.OnDisconnection += new OnDisconnectionEventHandler(Addin_OnDisconnection);
		}
		#endregion

		#region 生成CustomUI

		public override string GetCustomUI(string RibbonID)
		{
		    string xmlString = "";
		    // Only the workbook ribbon gets markup, built by Common.ConvertXmlToString from the
		    // name TabMailUI; every other ribbon ID gets an empty string, so no controls are added
		    // there.
		    if (RibbonID == "Microsoft.Excel.Workbook")
		        xmlString = Common.ConvertXmlToString("TabMailUI");
		    else
		        xmlString = "";
		    
			return xmlString;
        }

		#endregion

        #region CallBack for Customization

        public stdole.IPictureDisp GetButtonImage(NetOffice.OfficeApi.IRibbonControl control)
		{
            // Every control that asks for an image gets the same logo resource, converted to the
            // IPictureDisp form the ribbon accepts.
            return PictureConverter.ImageToPictureDisp(Properties.Resources.logo);
        }

		public void LoadAction(NetOffice.OfficeApi.IRibbonUI control)
		{
			// Keeping the ribbon lets the other handlers call Invalidate, which makes Office query
			// callbacks such as OnGetPressedBtn again; the immediate Invalidate applies the
			// current flags.
			_ribbon = control;
			_ribbon.Invalidate();
		}

		public bool OnGetPressedBtn(IRibbonControl control)
		{
			try
			{
				// True only when no double-click is pending and no upload is running: after a
				// double-click BtnEnable is false and this returns false, and during an upload
				// HasJob is true and it also returns false. The classic path calls it with a null
				// control, which the body never reads.
				if (this.BtnEnable && !HasJob) return true;
				return false;
			}
			catch(Exception )
			{
				return false;
			}
		}		

		public string GetMailGroupLabel(IRibbonControl control)
		{
			// Group label, upload label and tooltip all come from configuration, under the keys
			// NorvaViaMail, NorvaViaUpload and NorvaViaUploadTooltip.
			return Common.GetConfigValue("NorvaViaMail");
		}

		public string GetUploadLabel(IRibbonControl control)
		{
            return Common.GetConfigValue("NorvaViaUpload");
		}

		public string onGetDescriptionBtn(IRibbonControl control)
		{
			return Common.GetConfigValue("NorvaViaUploadTooltip");
		}
        #endregion

        #region Addin Express Handlers
        private void Addin_OnStartupComplete(ref Array custom)
		{
            try
            {
                // Only the major version counts: "12.0" splits to 12, which is at most 13, so the
                // classic button is added; "16.0" gives 16 and the ribbon is used instead. A null
                // _excelApplication or an unparsable version lands in the empty catch, and no
                // classic button is added.
                if (Convert.ToInt32(_excelApplication.Version.Split('.')[0]) <= 13)
                {
                    AddClassicControls();
                }
            }
            catch
            {

            }
		}
		private void Addin_OnConnection(object app, ext_ConnectMode ConnectMode, object AddInInst, ref Array custom)
		{
			try
			{
				// Wrapping the host object gives NetOffice access to Excel; the two sheet events
				// then drive BtnEnable.
				_excelApplication = new NetOffice.ExcelApi.Application(null, app);
				_excelApplication.SheetBeforeDoubleClickEvent += new Application_SheetBeforeDoubleClickEventHandler(SheetBeforeDoubleClickEvent);
				_excelApplication.SheetChangeEvent += new Application_SheetChangeEventHandler(SheetChangeEvent);
			}
			catch
			{
			}
		}

		private void SheetChangeEvent(object Sh, Range Target)
		{
            try
            {
                // Any cell change re-enables the button. With a ribbon, Invalidate makes Office
                // re-read OnGetPressedBtn; without one, the classic button is updated directly,
                // but only if it was already found.
                BtnEnable = true;
                if (_ribbon != null)
                    _ribbon.Invalidate();
                else if (btnUploadAttachments != null)
                    btnUploadAttachments.Enabled = OnGetPressedBtn(null);
            }
            catch
            {
            }
		}

		private void SheetBeforeDoubleClickEvent(object Sh, Range Target, ref bool Cancel)
		{
			try
			{
				// A double-click disables the button until the next sheet change; Cancel is left
				// untouched, so Excel still carries out its own double-click action.
				BtnEnable = false;
				if (_ribbon != null)
				{
					_ribbon.Invalidate();
				}
				else
				{
					string text = Common.GetConfigValue("NorvaViaUpload");

					// On the classic path the button is fetched again by caption from the Standard
					// bar, using the workbook's command bars when present and the application's
					// otherwise; if no control has that caption the lookup throws and the empty
					// catch leaves the button unchanged.
					NetOffice.OfficeApi.CommandBar commandBar = (_excelApplication.ActiveWorkbook.CommandBars ?? _excelApplication.CommandBars)["Standard"] as NetOffice.OfficeApi.CommandBar;
					this.btnUploadAttachments = commandBar.Controls[text] as CommandBarButton;
					btnUploadAttachments.Enabled = OnGetPressedBtn(null);
				}
			}
			catch
			{
			}
			
		}

		private void Addin_OnDisconnection(ext_DisconnectMode RemoveMode, ref Array custom)
		{
			try
			{
				if (_excelApplication != null)
				{
					// Disposing the NetOffice wrapper releases the Excel objects it holds; this is
					// skipped when OnConnection never set the field.
					_excelApplication.Dispose();
				}
			}
			catch
			{
			}
		}

		public void UploadAttachments(IRibbonControl control)
		{
			// Ribbon callback that forwards to the parameterless UploadAttachments, the same entry
			// point the classic button uses.
			UploadAttachments();
		}

		public void OpenWebsite(IRibbonControl control)
		{
			// Ribbon callback that opens the configured WebSite address.
			OpenWebsite();
		}

        #endregion

        #region 稻壳CustomUI

		/// <summary>
		/// 添加传统插件代码
		/// </summary>
        private void AddClassicControls()
        {
            // The bar comes from the active workbook when it has command bars and from the
            // application otherwise. This line and the config reads sit outside the try, so their
            // failures reach the catch in Addin_OnStartupComplete and no button is added.
            NetOffice.OfficeApi.CommandBar commandBar = (_excelApplication.ActiveWorkbook.CommandBars ?? _excelApplication.CommandBars)["Standard"] as NetOffice.OfficeApi.CommandBar;
            string label = Common.GetConfigValue("NorvaViaUpload");
            string tooltip = Common.GetConfigValue("NorvaViaUploadTooltip");
            // The caption indexer throws when no control has that caption, and the catch treats
            // that as the signal to create the button; the last argument to Add marks the new
            // control temporary, so it does not persist after Excel closes and is created again on
            // the next startup.
            try
            {
                // 查找控件是否已经添加
                this.btnUploadAttachments = commandBar.Controls[label] as CommandBarButton;
            }
            catch
            {
                // 添加自定义控件
                this.btnUploadAttachments = commandBar.Controls.Add(MsoControlType.msoControlButton,Type.Missing, Type.Missing, Type.Missing, true) as CommandBarButton;

                this.btnUploadAttachments.Caption = label;
                this.btnUploadAttachments.Style = MsoButtonStyle.msoButtonIconAndCaption;
                this.btnUploadAttachments.Picture = PictureConverter.ImageToPicture(Properties.Resources.logo);
                this.btnUploadAttachments.TooltipText = tooltip;
                // Clicks on the newly created button run UploadAttachments through
                // btnUploadAttachments_ClickEvent.
                this.btnUploadAttachments.ClickEvent += new CommandBarButton_ClickEventHandler(btnUploadAttachments_ClickEvent);
            }

        }

        private void btnUploadAttachments_ClickEvent(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            UploadAttachments();
        }

        private void btnOpenWebsite_ClickEvent(CommandBarButton Ctrl, ref bool CancelDefault)
        {
            OpenWebsite();
        }

        #endregion


        #region 文件外链生成
        public void UploadAttachments()
		{
            // The upload runs on a pool thread because it makes blocking pipe calls and sleeps
            // five seconds per polling round; on Excel's own thread that would freeze the
            // interface.
            ThreadPool.QueueUserWorkItem(UploadAttachmentsTaskFunc, this);
        }

		public void OpenWebsite()
		{
			// Mono's shell execute can't open an address; the desktop's xdg-open does.
			if (Environment.OSVersion.Platform == PlatformID.Unix)
				Process.Start("xdg-open", Common.GetConfigValue("WebSite"));
			else
				Process.Start(Common.GetConfigValue("WebSite"));
		}

        /// <summary>
        /// 刷新任务状态
        /// </summary>
        /// <param name="hasJob"></param>
        private void refresh(bool hasJob)
        {
            // HasJob feeds OnGetPressedBtn, and invalidating the ribbon makes Office re-read it,
            // so the button greys out during an upload and comes back afterwards; the classic
            // button is not updated here.
            this.HasJob = hasJob;
            try
            {
                if (_ribbon != null)
                    _ribbon.Invalidate();
            }
            catch
            {

            }
        }

		private void UploadAttachmentsTaskFunc(object obj)
        {
            // The job flag is set before any pipe traffic, and each return below, as well as the
            // end of the method, calls refresh(false) to clear it again.
            refresh(true);

            PingCommand pingCmd = new PingCommand();
            // A ping that cannot be delivered, or that gets a status other than OK, is taken to
            // mean the client is not running. RunClient then tries to start it and this attempt
            // ends, so the user has to click again once the client is up.
            if (!pingCmd.postCommand() || pingCmd.result.stat != HttpErrorDict.OK)
            {
                RunClient();
                refresh(false);
                return;
            }
            Workbook workbook = null;
            try
            {
                // Reading ActiveWorkbook can throw, which the catch reports as an unsaved
                // document; a null result means no workbook is open.
                workbook = _excelApplication.ActiveWorkbook;

                if (workbook == null)
                {
                    MessageBox.Show(
                        "当前没有文档打开",
                        "请保存选择文档",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning,
                        MessageBoxDefaultButton.Button1,
                        MessageBoxOptions.DefaultDesktopOnly
                    );
                    refresh(false);
                    return;
                }

            }
            catch
            {
                MessageBox.Show(
                    "检测到您当前还未保存文档，请保存后上传",
                    "请保存选择文档",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button1,
                    MessageBoxOptions.DefaultDesktopOnly
                );
                refresh(false);
                return;
            }

            // A workbook that was never saved has a FullName that is only its name, such as Book1,
            // which File.Exists rejects, so the user is asked to save it locally first.
            if (!LocalPathExist(workbook))
            {
                string mail = Common.GetConfigValue("NorvaViaMail");
                MessageBox.Show(
                    string.Format("请先将文档保存至本地，再选择“上传至{0}”", mail),
                    "文件不存在",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button1,
                    MessageBoxOptions.DefaultDesktopOnly
                );
                refresh(false);
                return;
            }

            // Saving and uploading happen in UploadMailItemAttachment, which shows its own
            // messages; refresh(false) then clears the job flag whatever the outcome.
            UploadMailItemAttachment(workbook);

            refresh(false);
        }

        private bool LocalPathExist(Workbook workbook)
        {
            try
            {
                // Any failure while reading FullName or checking the disk counts as a missing
                // file, so callers get false instead of an exception.
                if (File.Exists(workbook.FullName))
                    return true;
                return false;
            }
            catch (Exception )
            {
                return false;
            }
        }

        private void UploadMailItemAttachment(Workbook workbook)
        {
            // These two checks repeat the caller's guards, so the method returns quietly for a
            // null workbook or a path that is not on disk.
            if (workbook == null)
                return;

            if (!LocalPathExist(workbook))
                return;

            FileList flist = new FileList();

            try
            {
                // The client receives the file path, not the workbook's contents, so unsaved edits
                // are written to disk first; a failed save stops the upload with an error box.
                if (!workbook.Saved)
                    workbook.Save();
            }
            catch (Exception )
            {
                MessageBox.Show("文件保存失败，请另存后再上传",
                    "文件保存",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1,
                    MessageBoxOptions.ServiceNotification
                   );
                return;
            }

            try
            {
                // One action per file, holding the full local path; CreateUpLoadCommand sends each
                // action's Name as a source path.
                Action act = new Action();
                act.Name = workbook.FullName;
                flist.Actions.Add(act);

				// UploadFileHandle fills gid and serPaths with the group id and server paths of
				// the finished files.
				long gid = 0;
				List<string> serPaths = new List<string> { };
					
                // HasJob is set again before the long polling call; the caller's refresh(false)
                // clears it once this method returns.
                refresh(true);
                UploadFileHandle(flist, ref gid ,ref serPaths);
            }
            catch (Exception )
            {
                // Any exception from building the request or from inside UploadFileHandle ends
                // here with the path-failure message.
                MessageBox.Show("获取文件路径失败",
                    "文件上传",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1,
                    MessageBoxOptions.ServiceNotification
                   );
            }
        }

        /// Xsvr相关接口处理函数

		/// <summary>
		/// 上传文件接口处理
		/// </summary>
		/// <param name="flist"></param>
		/// <param name="Gid"></param>
		/// <param name="serPaths"></param>
		/// <returns></returns>
        public bool UploadFileHandle(FileList flist, ref long Gid ,ref List<String> serPaths)
        {
            
            // create_upload asks the client to take the files. Its reply either says the user is
            // not logged in, gives an upload_id to poll, or carries another status that is shown
            // as a connection failure; a failed pipe exchange shows the connect-failed message
            // instead.
            CreateUpLoadCommand createupCmd = new CreateUpLoadCommand(flist);
            if (createupCmd.postCommand())
            {
                //没有登录
                if (createupCmd.result.stat == HttpErrorDict.ERR_CLIENT_NOT_LOGINED)
                {
                    // When the user is not logged in, the client is asked to show its main window
                    // so they can log in, and the upload stops; it has to be started again.
                    ShowMainWinCommand mainWinCmd = new ShowMainWinCommand();
                    mainWinCmd.postCommand();
                    MessageBox.Show("请先登录网盘，再进行上传",
                            "文件上传",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error,
                            MessageBoxDefaultButton.Button1,
                            MessageBoxOptions.ServiceNotification
                           );
                    return false;
                }
                else if (createupCmd.result.stat == HttpErrorDict.OK)
                {
                    // The loop has no round limit; it ends only when a reply reaches a final state
                    // or a pipe exchange fails.
                    while (true)
                    {
                        // Each round waits five seconds, then clears Gid and serPaths so they
                        // describe only the latest reply, not an earlier incomplete one.
                        Thread.Sleep(QueryCommandExecSpace);
                        Gid = 0;
                        serPaths.Clear();

                        // Every round queries the same upload_id from the create reply.
                        QueryUpLoadCommand queryupCmd = new QueryUpLoadCommand(createupCmd.result.data.upload_id);
                        if (queryupCmd.postCommand())
                        {
                            if (queryupCmd.result.stat == HttpErrorDict.OK)
                            {
                                // flagUploaded stays true only if no file is still pending; an
                                // empty uploads array leaves it true and counts as success.
                                bool flagUploaded = true;
                                foreach (QueryUpLoadCommand.Result.Data.UploadFileInfo fileinfo in queryupCmd.result.data.uploads)
                                {
                                    // break inside a case leaves only the switch, so scanning goes
                                    // on to the next file, while a return ends the whole upload at
                                    // the first deleted, denied or failed file. Example: statuses
                                    // 5 then 1 record the first file's gid and server path, mark
                                    // the second as pending, and the loop polls again.
                                    switch (fileinfo.status)
                                    {
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_QUEUEING:
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_RUNING:
                                            {
                                                flagUploaded = false;
                                                break;
                                            }
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_DONE:
                                            {
                                                // With several finished files, each one overwrites
                                                // Gid, so the last finished file's gid is the one
                                                // kept.
                                                Gid = fileinfo.gid;
                                                serPaths.Add(fileinfo.serverpath);
                                                break;
                                            }
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_DEL:
                                            {
                                                ShowUploadCancelMessage();
                                                return false;
                                            }
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_NO_ACCESS:
                                            {
                                                ShowNoAccessMessage();
                                                return false;
                                            }
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_PAUSED:
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_PREPARE:
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_REQUEST:
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_COMMIT:
                                        {
                                            flagUploaded = false;
                                            break;
                                        }
                                        // Status 4 and any code not named in UploadStatus, such as
                                        // 2, are treated as failures.
                                        case (int)QueryUpLoadCommand.UploadStatus.STAT_ERROR:
                                        default:
                                        {
                                            ShowUploadErrorMessage();
                                            return false;
                                        }
                                    }
                                }
                                // continue restarts the while loop, which sleeps before the next
                                // query.
                                if (!flagUploaded)
                                {
                                    continue;
                                }
                                /// 上传成功
                                string fileName = Path.GetFileName(flist.Actions[0].Name);
                                string mail = Common.GetConfigValue("NorvaViaMail");
                                MessageBox.Show(
                                    string.Format("{0}已成功上传至{1}", fileName, mail),
                                    "文件上传",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information,
                                    MessageBoxDefaultButton.Button1,
                                    MessageBoxOptions.ServiceNotification
                                );
                                return true;
                            }
                            else if (queryupCmd.result.stat == HttpErrorDict.ERR_UPLOAD_CANCEL)
                            {
                                /// 取消
                                ShowUploadCancelMessage();
                                return false;
                            }
                            else if (queryupCmd.result.stat == HttpErrorDict.ERR_CLIENT_NOT_LOGINED)
                            {
                                /// 注销
								MessageBox.Show("用户注销",
                                   "文件上传",
                                   MessageBoxButtons.OK,
                                   MessageBoxIcon.Error
                               );
                                return false;
                            }
                            else if (
                                queryupCmd.result.stat == HttpErrorDict.ERR_UI_BUSY ||
                                queryupCmd.result.stat == HttpErrorDict.ERR_UPLOAD_NOT_DONE
                                )
                            {
                                //上传过程
                                continue;
                            }
                            else 
                            {
                                // Busy and not-done replies above only repeat the poll; any other
                                // query status, including ERR_UPLOAD_FAILED and
                                // ERR_UPLOAD_ID_NOT_FOUND, ends the upload with the generic error
                                // message.
                                ShowUploadErrorMessage();
                                return false;
                            }
                        }
                        else
                        {
                            // A query that cannot be delivered ends polling at once, without a
                            // retry.
                            ShowConnectClientFailedMessage();
                            return false;
                        }
                    }
                }
                else
                {
                    // A create reply with any other status, such as ERR_SERVER_EXCEPTION, is
                    // reported as the drive client not running.
                    MessageBox.Show("连接失败，请查看网盘是否启动",
                    "文件上传",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error
                );
                    return false;
                }
            }
            else
            {
                ShowConnectClientFailedMessage();
                return false;
            }
        }

        /// <summary>
        /// 提示连接网盘失败
        /// </summary>
        private void ShowConnectClientFailedMessage()
        {
            // Shared by both pipe-failure paths of UploadFileHandle; the NorvaViaMail config value
            // names the target in the text.
            string mail = Common.GetConfigValue("NorvaViaMail");
            MessageBox.Show(
                string.Format("连接网盘失败，请重新登录{0}", mail),
                "文件上传",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error
           );
        }

        /// <summary>
        /// 提示已取消上传
        /// </summary>
        private void ShowUploadCancelMessage()
        {
            MessageBox.Show("您已成功取消上传",
               "文件上传",
               MessageBoxButtons.OK,
               MessageBoxIcon.Error
           );
        }

        /// <summary>
        /// 提示上传过程发生错误
        /// </summary>
        private void ShowUploadErrorMessage()
        {
            // Shown for a file whose status is error or unknown and for unexpected query statuses.
            MessageBox.Show("上传过程发生错误，请稍候重试",
                "文件上传",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error,
                MessageBoxDefaultButton.Button1,
                MessageBoxOptions.ServiceNotification
               );
        }

        /// <summary>
        /// 提示权限不允许
        /// </summary>
        private void ShowNoAccessMessage()
        {
            MessageBox.Show("由于所选目录没有相关权限,操作无法完成",
                "文件上传",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error,
                MessageBoxDefaultButton.Button1,
                MessageBoxOptions.ServiceNotification
                );
        }

		/// <summary>
		/// 创建分享链接接口处理
		/// </summary>
		/// <param name="Gid"></param>
		/// <param name="paths"></param>
		/// <param name="links"></param>
		/// <param name="bUploadShareDefault"></param>
		/// <returns></returns>
        private bool CreateShareLinkHandle(long Gid, List<string> paths, ref List<String> links, bool bUploadShareDefault)
        {
            // bUploadShareDefault picks create_upload_share over create_share in
            // CreateShareCommand; an OK reply carries the share_query_id polled below.
            CreateShareCommand shareCommand = new CreateShareCommand(Gid, paths,bUploadShareDefault);
            if (shareCommand.postCommand())
            {
                if (shareCommand.result.stat == HttpErrorDict.OK)
                {
                    string share_query_id = shareCommand.result.data.share_query_id;
                    QueryShareCommand queryShareCommand;
                    do
                    {
                        // Without the sleep the request frequency would rise
                        links.Clear();
                        Thread.Sleep(QueryCommandExecSpace);

                        // Each round asks query_share about the same id; links is cleared at the
                        // top of the round, so only the last reply's link survives.
                        queryShareCommand = new QueryShareCommand(share_query_id);
                        if (queryShareCommand.postCommand())
                        {
                            if (queryShareCommand.result.stat == HttpErrorDict.OK)
                            {


                                // Common.GetLinks combines url, passwd and expire_time into one
                                // link string; an empty result is not added, but the method still
                                // returns true with an empty list.
                                string link = Common.GetLinks(queryShareCommand.result.data.url,
                                    queryShareCommand.result.data.passwd,
                                    queryShareCommand.result.data.expire_time);

                                if (link.Length > 0)
                                    links.Add(link);

                                break;
                            }
                            else if (queryShareCommand.result.stat == HttpErrorDict.ERR_SHARE_CANCEL)
                            {
                                // Cancelled, failed and unexpected share statuses end quietly with
                                // false and no message, unlike the network failures.
                                return false;
                            }
                            else if (queryShareCommand.result.stat == HttpErrorDict.ERR_SHARE_FAILED)
                            {
                                return false;
                            }
                            else if (
                                queryShareCommand.result.stat == HttpErrorDict.ERR_UI_BUSY ||
                                queryShareCommand.result.stat == HttpErrorDict.ERR_SHARE_NOT_DONE
                                )
                            {
                                // continue in a do-while jumps to the always-true condition, so
                                // busy or not-done replies just lead to another five-second wait.
                                continue;
                            }
                            else 
                            {
                                return false;
                            }
                        }
                        else
                        {
                            MessageBox.Show("由于网络异常，外链生成失败",
                                "生成外链",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1,
                                MessageBoxOptions.ServiceNotification
                               );
                            return false;
                        }
                       
                    } while (true);
                   
                    return true;
                }
                else
                {
                    // A create reply with any status other than OK returns false without a
                    // message.
                    return false;
                }
            }
            else
            {
                MessageBox.Show("由于网络异常，外链生成失败",
                    "生成外链",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1,
                    MessageBoxOptions.ServiceNotification
                   );
                return false;
            }
        }

        #endregion

        // 获取32位/64位
        public string Detect3264()
        {
            ConnectionOptions oConn = new ConnectionOptions();
            ManagementScope mgmtScope = new ManagementScope(@"\\localhost", oConn);
            ObjectQuery objQuery = new System.Management.ObjectQuery("select AddressWidth from Win32_Processor");
            using (ManagementObjectSearcher objCPUSearcher = new ManagementObjectSearcher(mgmtScope, objQuery))
            using (ManagementObjectCollection CPUCollections = objCPUSearcher.Get())
            {
                // Queries WMI on the local machine for each processor's AddressWidth; with several
                // processors the last value read wins, and with none the result stays null.
                string res = null;
                foreach (ManagementObject mObj in CPUCollections)
                {
                    res = mObj["AddressWidth"].ToString();
                }
                return res;
            }
        }

        public void RunClient()
        {
            RegistryKey _rk_local = null;
            string str_InstallPath = "";
            string str_toReg = "";
            // appName names the install registry key and lancher the executable inside the install
            // folder; both come from configuration.
            string appName = Common.GetConfigValue("appName");
            string lancher = Common.GetConfigValue("lancher");
            // On a 64-bit system the key is read under Wow6432Node, where 32-bit programs' entries
            // are kept: appName X gives SOFTWARE\Wow6432Node\X there and SOFTWARE\X on a 32-bit
            // system.
            if (Environment.Is64BitOperatingSystem)
                str_toReg = string.Format(@"SOFTWARE\Wow6432Node\{0}", appName);
            else
                str_toReg = string.Format(@"SOFTWARE\{0}", appName);
            try
            {
                _rk_local = Registry.LocalMachine.OpenSubKey(str_toReg);
                // A missing key means nothing is started and no message is shown; a missing
                // InstallPath value makes ToString throw, which leads to the start-failed message.
                if(_rk_local != null)
                {
                    str_InstallPath = _rk_local.GetValue("InstallPath").ToString();
                    ProcessStartInfo processInfo = new ProcessStartInfo(Path.Combine(str_InstallPath, lancher));
                    // The launcher runs with its install folder as working directory, so any
                    // relative paths it uses resolve there.
                    processInfo.WorkingDirectory = str_InstallPath;
                    Process.Start(processInfo);
                }
            }
            catch (Exception )
            {
                string mail = Common.GetConfigValue("NorvaViaMail");
                MessageBox.Show(
                    string.Format("启动网盘失败，请自行启动{0}", mail),
                    "文件上传",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1,
                    MessageBoxOptions.ServiceNotification
               );
            }
            finally
            {
                // The key is closed in finally so it is released on both the success and the
                // failure path.
                if (_rk_local != null)
                    _rk_local.Close();
            }
        }
	}
	#endregion
}
