/*
 * Holds integer sync policy settings for conflicts, merges and deletes of files and directories,
 * one group per direction. The JNode and JField attributes mark the struct and each field for
 * Nano.Json mapping.
 */
using Sync.Database;
using Nano.Extensive;
using Sync.Common;
using Nano.Json;

namespace Sync.Cores
{
	[JNode]
	public struct SyncConfig
	{
		/// <summary>
		/// Fields are grouped by Up_, Down_ and Both_ prefixes, with directory and file cases in
		/// each group.
		/// </summary>
		[JField]public int Up_DirectoryConflict;
		[JField]public int Up_DirectoryDelete;
		[JField]public int Up_DirectoryDeleteConflict;

		[JField]public int Up_FileConflict;
		[JField]public int Up_FileMerge;
		[JField]public int Up_FileDelete;
		[JField]public int Up_FileDeleteConflict;

		/// <summary>
		/// The Down_ group orders its fields differently from Up_ and Both_, so match settings by
		/// name, not by position.
		/// </summary>
		[JField]public int Down_DirectoryConflict;
		[JField]public int Down_FileConflict;
		[JField]public int Down_DirectoryDelete;
		[JField]public int Down_DirectoryDeleteConflict;
		[JField]public int Down_FileMerge;
		[JField]public int Down_FileDelete;
		[JField]public int Down_FileDeleteConflict;

		[JField]public int Both_DirectoryConflict;
		[JField]public int Both_DirectoryDelete;
		[JField]public int Both_DirectoryDeleteConflict;
		[JField]public int Both_FileConflict;
		[JField]public int Both_FileMerge;
		[JField]public int Both_FileDelete;
		[JField]public int Both_FileDeleteConflict;
		/// <summary>
		/// This field stands apart from the direction groups.
		/// </summary>
		[JField]public int TryTimes_Backup_LFI;
	}
}
