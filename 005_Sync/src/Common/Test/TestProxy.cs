/*
 * Base for test entry objects created inside another AppDomain. Deriving from MarshalByRefObject
 * lets the caller hold a proxy and call Run across domains. RunTest builds the domain from cfg,
 * creates the type "Netdisk.AutoTest." plus subProxyName there, and runs it. Any failure is logged
 * instead of thrown.
 */
using System;
using Nano.Ext.Logs;
namespace Sync.Common.Test
{
    public abstract class TestProxy : MarshalByRefObject
    {
        public abstract void Run();

        /// <summary>
        /// cfg may be json xml script description. 
        /// </summary>
        /// <param name="cfg"></param>
        public static void RunTest(string cfg, string subProxyName)
        {
            // format manager
            DomainManager manager = new DomainManager();
            manager.Init(cfg);
            // excute tesing
            try
            {
                string name = string.Format("{0}.{1}", "Netdisk.AutoTest", subProxyName);
                var obj = manager.CreateInstance(name);
                TestProxy proxy = obj as TestProxy;
                // If the created object is not a TestProxy, proxy is null. The resulting exception
                // is caught and logged like any other failure.
                proxy.Run();
            }
            catch (Exception e)//为了能提供后续进程能够通知安装组件进程可退出
            {
                Log.e(e, "RunTest Failed {0}:{1}", subProxyName, cfg);
            }
        }
    }
}
