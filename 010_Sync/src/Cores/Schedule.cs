/*
 * Defines the data, schedule, modify and status enums. ScheduleStatus is declared twice, in
 * Sync.Cores and in Sync.Models, with different members.
 */
using System;
using Sync.Database;
using Nano.Extensive;
using Sync.Common;
using Nano.Json;

namespace Sync.Cores
{
    public enum DataType
    {
        Normal,
        Memory
    }

    public enum ScheduleType
    {
        /// <summary>
        /// The explicit values fix each schedule type's number at 0, 1 and 2.
        /// </summary>
        RealTime = 0,
        Interval = 1,
        Regular = 2
    }
}

namespace Sync.Cores
{
    public enum ModifyType
    {
        Unknow,
        Dirty,
        Clean
    }

    public enum ScheduleStatus
    {
        Normal,
        Failed,
        Ready,
        Disabled
    }
}

namespace Sync.Models
{
    /// <summary>
    /// Ready is 1 here but 2 in Sync.Cores.ScheduleStatus, so casting between the two enums changes
    /// the meaning.
    /// </summary>
    public enum ScheduleStatus
    {
        Created,
        Ready,
        Disabled,
        Failed,
        Fatal
    }
}
