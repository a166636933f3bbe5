/*
 * Declares SyncSchedule_Test, an internal class with no members.
 */
using Sync.Models;
using Sync.Common;
using Sync.Common.Test;
using Sync.Database;
using Sync.Xnap;
using Sync.Impls;
using Sync.Cores;
using System.Linq.Expressions;

namespace Sync.Tests.Messages
{
    class SyncSchedule_Test
    {

    }
}
