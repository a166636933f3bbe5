/*
 * Defines the status codes that are passed around as strings: OK for success, plus named error
 * codes grouped by area. The areas include process and looper states, IPC, stores, engines, local
 * and remote file systems, cache, the operation queue, uploads and downloads. Results are compared
 * by value, so the string, not the constant's name, is what must match. Every member is a const,
 * so other assemblies compile the text into themselves, and changing a value means rebuilding
 * them.
 */
namespace Sync.Common
{
	public class XStat
	{
		/// <summary>
		/// The single success value; any other string is one of the error codes below.
		/// </summary>
		public const string OK = "OK";		

		/// <summary>
		/// The value begins with ERROR_ rather than LERR_, so code matching the text must use this
		/// value and not the constant's name.
		/// </summary>
		public const string LERR_INTERNAL_ERROR			= "ERROR_INTERNAL_ERROR";
		/// <summary>
		/// Used by XSchema.Parse when the text does not split into exactly two parts on ':'.
		/// </summary>
		public const string LERR_INVALID_SCHEMA			= "LERR_INVALID_SCHEMA";
		/// <summary>
		/// Used by XUri.Create for a null, empty or non-'/'-prefixed path, and by XUri.Parse when
		/// the separator is missing and the text is not ":0".
		/// </summary>
		public const string LERR_INVALID_URI			= "LERR_INVALID_URI";
		
		public const string LERR_ENUM_PARSE_FAILED		= "LERR_ENUM_PARSE_FAILED";
		public const string LERR_ABORTED				= "LERR_ABORTED";

		/// <summary>
		/// Codes for process and looper states; each value equals its constant's name.
		/// </summary>
		public const string LERR_PROC_WRONG_STATUS = "LERR_PROC_WRONG_STATUS";
		public const string LERR_PROC_ABORTED		 = "LERR_PROC_ABORTED";
		public const string LERR_PROC_EXITED = "LERR_PROC_EXITED";

		public const string LERR_LOOPER_NOT_READY	= "LERR_LOOPER_NOT_READY";
		public const string LERR_LOOPER_ABORTED	= "LERR_LOOPER_ABORTED";
		public const string LERR_LOOPER_EXITED	= "LERR_LOOPER_EXITED";

		/// <summary>
		/// The IPC codes carry no LERR_ prefix; their values equal their names.
		/// </summary>
		public const string IPC_NOT_CONNECTED		= "IPC_NOT_CONNECTED";
		public const string IPC_WAITED					= "IPC_WAITED";
		public const string IPC_WAIT_TIMEOUT		= "IPC_WAIT_TIMEOUT";
		public const string IPC_NOT_SUPPORTED		= "IPC_NOT_SUPPORTED";

		public const string LERR_FILE_NOT_FOUND = "LERR_FILE_NOT_FOUND";
		public const string LERR_IO_EXCEPTION = "LERR_IO_EXCEPTION";
		public const string LERR_DB_KEYS_HAS_MORE_ITEMS = "LERR_DB_KEYS_HAS_MORE_ITEMS";
		public const string LERR_DB_KEY_NOT_FOUND = "LERR_DB_KEY_NOT_FOUND";
		public const string LERR_DB_NOT_FOUND = "LERR_DB_NOT_FOUND";
		public const string LERR_FIELD_TYPE_NOT_MATCHED = "LERR_FIELD_TYPE_NOT_MATCHED";

		public const string LERR_DATA_META_EXISTS = "LERR_DATA_META_EXISTS";		
		public const string LERR_DATA_META_NOT_FOUND = "LERR_DATA_URI_NOT_MATCHED";
		public const string LERR_DATA_META_OPEN_FAILED = "LERR_DATA_META_OPEN_FAILED";

		public const string LERR_DATA_META_CREATE_FAILED = "LERR_DATA_META_CREATE_FAILED";

		public const string LERR_LOOPER_QUITED = "LERR_LOOPER_QUITED";

		public const string LERR_SM_HAS_BEEN_INITED = "LERR_SM_HAS_BEEN_INITED";
		public const string LERR_SM_SYNCTYPE_NOTVALID = "LERR_SM_SYNCTYPE_NOTVALID";
		public const string LERR_SM_SYNC_SCHEDULE_TYPE_NOTVALID = "LERR_SM_SYNC_SCHEDULE_TYPE_NOTVALID";

		/// <summary>
		/// Codes with ERROR_ and ERR_ prefixes, whose values equal their names. ERR_FILE_NOT_FOUND
		/// is a different string from LERR_FILE_NOT_FOUND, so the two never match each other.
		/// </summary>
		public const string ERROR_UNEXP_NET_ERR = "ERROR_UNEXP_NET_ERR";
		public const string ERROR_BAD_NET_RESP = "ERROR_BAD_NET_RESP";
		public const string ERR_FILE_NOT_FOUND = "ERR_FILE_NOT_FOUND";
		public const string ERR_NOT_ENOUGH_QUOTA = "ERR_NOT_ENOUGH_QUOTA";
		public const string ERR_ACL_ACCESS_DENIED = "ERR_ACL_ACCESS_DENIED";



		//数据引擎相关

		public const string LERR_ENGINE_NOT_READY = "LERR_ENGINE_NOT_READY";
		/// <summary>
		/// The engine codes keep the same spelling in name and value, such as TRANSPRTING, ANLYSING
		/// and EXISTES, so a correctly spelled string will not match them.
		/// </summary>
		public const string LERR_ENGINE_ABORT = "LERR_ENGINE_ABORT";
		public const string LERR_ENGINE_FAILED = "LERR_ENGINE_FAILED";
		public const string LERR_ENGINE_EXITED = "LERR_ENGINE_EXITED";

		public const string LERR_ENGINE_TRANSPRTING = "LERR_ENGINE_TRANSPRTING";
		public const string LERR_ENGINE_TRANSPRT_FAILED = "LERR_ENGINE_TRANSPRT_FAILED";
		public const string LERR_ENGINE_ANLYSING = "LERR_ENGINE_ANLYSING";
		public const string LERR_ENGINE_DISABLED = "LERR_ENGINE_DISABLED";
		public const string LERR_ENGINE_ENABLED = "LERR_ENGINE_ENABLED";
		public const string LERR_ENGINE_FATAL_ERROR = "LERR_ENGINE_FATAL_ERROR";

		public const string LERR_ENGINE_RUNNING = "LERR_ENGINE_RUNNING";
		public const string LERR_ENGINE_EXISTES = "LERR_ENGINE_EXISTES";
		public const string LERR_ENGINE_NOT_FOUND = "LERR_ENGINE_NOT_FOUND";

		public const string LERR_DATA_STORE_OPEN_FAILED = "LERR_DATA_STORE_OPEN_FAILED";
		public const string LERR_DATA_STORE_CREATE_FAILED = "LERR_DATA_STORE_CREATE_FAILED";

		/// <summary>
		/// Path and URI codes for data engines, set in matching triples of exists, has parent and
		/// has child; each value equals its name.
		/// </summary>
		public const string LERR_DATA_ENGINE_PATH_EXISTS = "LERR_DATA_ENGINE_PATH_EXISTS";
		public const string LERR_DATA_ENGINE_PATH_HAS_PARENT = "LERR_DATA_ENGINE_PATH_HAS_PARENT";
		public const string LERR_DATA_ENGINE_PATH_HAS_CHILD = "LERR_DATA_ENGINE_PATH_HAS_CHILD";
		public const string LERR_DATA_ENGINE_URI_EXISTS = "LERR_DATA_ENGINE_URI_EXISTS";
		public const string LERR_DATA_ENGINE_URI_HAS_PARENT = "LERR_DATA_ENGINE_URI_HAS_PARENT";
		public const string LERR_DATA_ENGINE_URI_HAS_CHILD = "LERR_DATA_ENGINE_URI_HAS_CHILD";
		public const string LERR_DATA_ENGINE_FSID_CANNOT_MODIFY = "LERR_DATA_ENGINE_FSID_CANNOT_MODIFY";

		public const string LERR_DATA_ENGINE_EXISTS = "LERR_DATA_ENGINE_EXISTS";
		public const string LERR_DATA_ENGINE_NOT_ATTACTED = "LERR_DATA_ENGINE_NOT_ATTACTED";
		public const string LERR_DATA_REQUEST_DISABLE = "LERR_DATA_REQUEST_DISABLE";

		public const string LERR_DATA_ENGINE_NOT_FOUND = "LERR_DATA_ENGINE_NOT_FOUND";
		public const string LERR_DATA_FSID_NOT_MATCHED = "LERR_DATA_FSID_NOT_MATCHED";
		public const string LERR_DATA_USER_ID_NOT_MATCHED = "LERR_DATA_USER_ID_NOT_MATCHED";
		public const string LERR_DATA_URI_NOT_MATCHED = "LERR_DATA_URI_NOT_MATCHED";

		public const string LERR_DATA_ST_NOT_MATCHED = "LERR_DATA_ST_NOT_MATCHED";

		public const string LERR_DATA_UPGRADE_FAILED = "LERR_DATA_UPGRADE_FAILED";
		

		/// <summary>
		/// Codes split by the prefixes LTR, RFS and LFS. LERR_LTR_FILE_NOT_FOUND,
		/// LERR_RFS_FILE_NOT_FOUND and LERR_LFS_FILE_NOT_FOUND are distinct strings, so each prefix
		/// keeps its own not-found code.
		/// </summary>
		public const string LERR_LTR_INVALIED_DIRECTORY = "LERR_LTR_INVALIED_DIRECTORY";
		public const string LERR_LTR_FILE_NOT_FOUND = "LERR_LTR_FILE_NOT_FOUND";
		
		public const string LERR_RFS_NO_SYNC_RIGHTS = "LERR_RFS_NO_SYNC_RIGHTS";
		public const string LERR_RFS_INVALIED_ROOT = "LERR_RFS_INVALIED_ROOT";
		public const string LERR_RFS_INVALIED_DIRECTORY = "LERR_RFS_INVALIED_DIRECTORY";
		public const string LERR_RFS_DIRECTORY_NOT_FOUND = "LERR_RFS_DIRECTORY_NOT_FOUND";
		public const string LERR_RFS_FILE_NOT_FOUND = "LERR_RFS_FILE_NOT_FOUND";
		public const string LERR_RFS_FILE_EXISTS = "LERR_RFS_FILE_EXISTS";

		public const string LERR_LFS_DELETE_ITEM_FAILED = "LERR_LFS_DELETE_ITEM_FAILED";
		public const string LERR_LFS_MAKEDIR_FAILED = "LERR_LFS_MAKEDIR_FAILED";
		public const string LERR_LFS_INVALIED_DIRECTORY = "LERR_LFS_INVALIED_DIRECTORY";
		public const string LERR_LFS_DIRECTORY_NOT_FOUND = "LERR_LFS_DIRECTORY_NOT_FOUND";
		public const string LERR_LFS_DIRECOTRY_MODIFIED = "LERR_LFS_DIRECOTRY_MODIFIED";
		public const string LERR_LFS_ROOT_NOT_FOUND = "LERR_LFS_ROOT_NOT_FOUND";
		public const string LERR_LFS_FILE_NOT_FOUND = "LERR_LFS_FILE_NOT_FOUND";
		public const string LERR_LFS_FILE_EXISTS = "LERR_LFS_FILE_EXISTS";
		public const string LERR_LFS_FILE_MODIFIED = "LERR_LFS_DIRECOTRY_MODIFIED";
		

		public const string LERR_CACHE_FILE_NOT_FOUND = "LERR_CACHE_FILE_NOT_FOUND";
		public const string LERR_CACHE_FILE_EXISTS = "LERR_CACHE_FILE_EXISTS";
		public const string LERR_DS_BACKUP_FAILED = "LERR_DS_BACKUP_FAILED";

		/// <summary>
		/// Codes for the operation queue and operation states; each value equals its name.
		/// </summary>
		public const string LERR_OPQ_ITEM_EXISTS = "LERR_OPQ_ITEM_EXISTS";
		public const string LERR_OPQ_ITEM_NOT_FOUND = "LERR_OPQ_ITEM_NOT_FOUND";
		public const string LERR_OP_READY = "LERR_OP_READY";
		public const string LERR_OP_RUN = "LERR_OP_RUN";

		/// <summary>
		/// Upload codes. The download group below has matching entries, but two of its names drop
		/// OP (LERR_DOWNLOAD_NOT_FOUND and LERR_DOWNLOAD_NOT_PREPARED), and the values follow the
		/// names.
		/// </summary>
		public const string LERR_UPLOAD_OP_EXISTS = "LERR_UPLOAD_OP_EXISTS";
		public const string LERR_UPLOAD_OP_NOT_FOUND = "LERR_UPLOAD_OP_NOT_FOUND";
		public const string LERR_UPLOAD_OP_NOT_PREPARED = "LERR_UPLOAD_OP_NOT_PREPARED";
		public const string LERR_UPLOAD_UFA_FILE_EXISTS = "LERR_UPLOAD_UFA_FILE_EXISTS";
		public const string LERR_UPLOAD_UFA_UPLOADID_EXPIRED = "LERR_UPLOAD_UFA_UPLOADID_EXPIRED";
		public const string LERR_UPLOAD_UFA_UPLOAD_NOT_MATCH = "LERR_UPLOAD_UFA_UPLOAD_NOT_MATCH";
		public const string LERR_UPLOAD_FILE_CHANGED = "LERR_UPLOAD_FILE_CHANGED";

		public const string LERR_DOWNLOAD_OP_EXISTS = "LERR_DOWNLOAD_OP_EXISTS";
		public const string LERR_DOWNLOAD_NOT_FOUND = "LERR_DOWNLOAD_NOT_FOUND";
		public const string LERR_DOWNLOAD_NOT_PREPARED = "LERR_DOWNLOAD_NOT_PREPARED";
		public const string LERR_DOWNLOAD_UFA_FILE_EXISTS = "LERR_DOWNLOAD_UFA_FILE_EXISTS";
		public const string LERR_DOWNLOAD_UFA_DOWNLOAD_EXPIRED = "LERR_DOWNLOAD_UFA_DOWNLOAD_EXPIRED";
		public const string LERR_DOWNLOAD_UFA_DOWNLOAD_NOT_MATCH = "LERR_DOWNLOAD_UFA_DOWNLOAD_NOT_MATCH";

	}
}
