/*
 * Declares UploadManager_Test, whose single method Test has an empty body and asserts nothing.
 */
using Sync.Models;
using Sync.Common;
using Sync.Common.Test;
using Sync.Database;
using Sync.Impls;
using Sync.Cores;
using System.Linq.Expressions;
using Sync.Engines;

namespace Sync.Tests.Transport
{
    class UploadManager_Test
    {
        public void Test()
        {

        }
    }
}
