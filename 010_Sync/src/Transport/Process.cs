/*
 * Declares download and upload processor contracts that combine processing, aborting, executing
 * and waiting, expose a string id, and hold a settable completion callback.
 */
using System;
using Sync.Transport;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using Nano.Extensive;
using Nano.Http;
using Sync.Common;
using Nano.Json;
using Sync.Database;
using Sync.Threadings;
using Sync.Cores;
using Sync.Engines;
using Sync.Models;

namespace Sync.Transport 
{	
	public interface IDownloadProcesser : IProcesser, IAbortable, IExecutable, IWaitable
	{
		String Id { get; }
		/// <summary>
		/// Proc can be set after creation, and it takes the matching DoneDownloadProc or
		/// DoneUploadProc signature.
		/// </summary>
		DoneDownloadProc Proc { get; set; }
	}

	public interface IUploadProcesser : IProcesser, IAbortable, IExecutable, IWaitable
	{
		String Id { get; }
		DoneUploadProc Proc { get; set; }
	}
}
