using Nano.Ext.Commands;
using Sync.Common;

namespace Sync.Engines.Cmds
{
    public class Command
    {
        #region Const Members
        /// <summary>
        /// Quit the PickEngine.
        /// </summary>
        public const string Cmd_Quit = "Quit";

        /// <summary>
        /// Wait for the PickEngine.
        /// </summary>
        public const string Cmd_Wait = "Wait";
        #endregion

        /// <summary>
        /// Holds one of the Cmd_ constants.
        /// </summary>
        public string Cmd;

        /// <summary>
        /// Returns at once without waiting.
        /// </summary>
        public void Wait()
        {
        }
    }
}
