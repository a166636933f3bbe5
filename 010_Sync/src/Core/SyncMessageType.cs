/*
 * Defines the string identifiers used for sync messages. Every value starts with "ss.", and upload
 * and download events add the "ss.up." and "ss.down." sub-prefixes. Because these are const, their
 * values are compiled into every caller, so changing one means rebuilding each assembly that uses
 * it.
 */
namespace Sync.Core
{
    public class SyncMessageType
    {
        public const string SYNC_ANALYZE = "ss.Analyze";
        public const string SYNC_IDLE = "ss.Idle";
        public const string SYNC_SUCCEED = "ss.Succeed";
        public const string SYNC_FAILED = "ss.Failed";

        public const string SYNC_START = "ss.Start";
        public const string SYNC_STOP = "ss.Stop";

        public const string SYNC_PAUSE = "ss.Pause";
        public const string SYNC_PAUSED = "ss.Paused";

        public const string SYNC_QUIT = "ss.Quit";

        public const string SYNC_RESUME = "ss.Resume";
        public const string SYNC_RESUMED = "ss.Resumed";

        public const string SYNC_NOTIFY = "ss.Notify";
        public const string SYNC_MODIFY = "ss.Modify";

        public const string SYNC_UPLOAD_START = "ss.up.Start";
        public const string SYNC_UPLOAD_DONE = "ss.up.Done";

        public const string SYNC_DOWNLOAD_START = "ss.down.Start";
        public const string SYNC_DOWNLOAD_DONE = "ss.down.Done";

        public const string SYNC_TRANSFER = "ss.Transfer";
    }
}
