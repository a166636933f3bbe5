namespace Sync.Common.Test
{
    /// <summary>
    /// a help class to look after testing domain.
    /// </summary>
    internal class TestManager
    {
        public static void RunTest(string cfg, string subProxyName)
        {
            DomainManager manager = new DomainManager();
            manager.Init(cfg);
            // The type name always gets the "Netdisk.AutoTest." prefix. If the instance is not a
            // TestProxy, proxy is null and Run throws.
            TestProxy proxy = manager.CreateInstance(string.Format("{0}.{1}", "Netdisk.AutoTest", subProxyName)) as TestProxy;
            proxy.Run();
        }
    }
}
