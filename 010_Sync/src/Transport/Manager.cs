/*
 * Declares the download and upload manager contracts. Each builds an item from an OpInfo, then
 * posts, stops, aborts, waits on or removes it by string id. The file also declares delegates that
 * receive a finished item.
 */
using System;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using Nano.Extensive;
using Nano.Http;
using Sync.Common;
using Sync.Threadings;
using Sync.Database;
using Sync.Engines;
using Nano.Json;
using Sync.Cores;
using Sync.Models;

namespace Sync.Transport
{
	public interface IDownloadManager {
		DownloadItem Create(OpInfo it);
		DownloadItem GetById(String id);
		/// <summary>
		/// IsPosted asks by id whether an item was already handed to Post.
		/// </summary>
		bool IsPosted(String id);
		bool Post(DownloadItem it);
		bool Stop(String it);
		void Abort(String id);
		void Wait(String it);
		void RemoveById(String id);
	}

	public interface IUploadManager {
		UploadItem Create(OpInfo it);
		UploadItem GetById(String id);
		bool IsPosted(String id);
		bool Post(UploadItem it);
		bool Stop(String id);
		void Abort(String id);
		void Wait(String id);
		void RemoveById(String id);
	}

	/// <summary>
	/// The completion callbacks receive the item itself rather than its id.
	/// </summary>
	public delegate void DoneDownloadProc(DownloadItem it);
	public delegate void DoneUploadProc(UploadItem it);

}
