using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Sync.Common.Test;
using Sync.Database.Tests;

namespace Sync.Database.InternalTestRunner
{
    /// <summary>
    /// Registers the fixture modules, runs every TestClass of Sync.Database in a fresh folder and
    /// counts the asserts that fail (Assert reports them through Debug.Assert).
    /// </summary>
    class Program
    {
        class FailCounter : TraceListener
        {
            public int Count;

            public override void Fail(string message, string detail)
            {
                Count++;
                Console.Error.WriteLine("Assert failed: {0} {1}", message, detail);
                Console.Error.WriteLine(new StackTrace(true));
            }

            public override void Write(string message) { }
            public override void WriteLine(string message) { }
        }

        static int Main(string[] args)
        {
            var fixtures = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Fixtures");
            foreach (var file in Directory.GetFiles(fixtures, "*.xml"))
                TestResource.Obtain(Path.GetFileNameWithoutExtension(file)).AddXml("def", File.ReadAllText(file));

            var counter = new FailCounter();
            Debug.Listeners.Clear();
            Debug.Listeners.Add(counter);

            var dir = Path.Combine(Path.GetTempPath(), "sync-database-tests-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            Environment.CurrentDirectory = dir;

            int passed = 0, failed = 0;
            var suites = typeof(InternalTest).Assembly.GetTypes().Where(t => t.IsSubclassOf(typeof(TestClass)));
            foreach (var t in suites.OrderBy(t => t.Name))
            {
                int before = counter.Count;
                bool ok;
                try
                {
                    ((TestProxy)Activator.CreateInstance(t, true)).Run();
                    ok = counter.Count == before;
                }
                catch (Exception)
                {
                    ok = false;
                }
                Console.WriteLine("{0} {1}", ok ? "[PASS]" : "[FAIL]", t.Name);
                if (ok) passed++; else failed++;
            }
            Console.WriteLine("{0} passed, {1} failed", passed, failed);
            return failed == 0 ? 0 : 1;
        }
    }
}
