/*
 * Runs the listed test classes one after another, each through its TestProxy form.
 */
using Sync.Common.Test;
using Sync.Database.Tests.Impls;

namespace Sync.Database.Tests
{
    public class InternalTest
    {
        public void Run()
        {
            ((TestProxy)new MSyncSet_Test()).Run();
            ((TestProxy)new MMainSet_Test()).Run();
            ((TestProxy)new MLtrSet_Test()).Run();
            ((TestProxy)new MOpqSet_Test()).Run();
            ((TestProxy)new XmlMainStore_Test()).Run();
            ((TestProxy)new XmlSyncStore_Test()).Run();
        }
    }
}
