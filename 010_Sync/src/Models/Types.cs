/*
 * Defines event kinds, overall sync states, and the three sync directions Up, Down and Both.
 */
namespace Sync.Models
{
    public enum EventType
    {
        Mark,
        Notify,
        Pull,
        Push,
        Warn,
        Alert,
        Abort,
        Fatal
    }

    /// <summary>
    /// SyncStatus adds Fatal and Paused to a state list much like EngineStatus, but with its own
    /// numbering.
    /// </summary>
    public enum SyncStatus
    {
        Disabled,
        Ready,
        Analysising,
        Transporting,
        Completed,
        Failed,
        Fatal,
        Paused,
        Stoped
    }

    public enum SyncType
    {
        Up,
        Down,
        Both
    }
}
