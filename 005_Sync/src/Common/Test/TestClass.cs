/*
 * Runs test methods found by reflection on the subclass. Run calls OnBeginAll, then RunAll invokes
 * every instance method marked with TestFuncAttribute that is not set to ignore, wrapping each one
 * in OnBeginCase and OnAfterCase. OnAfterAll runs last, even on failure. The first failing case
 * stops the run, because its exception is rethrown.
 */
using System;
using System.Reflection;

namespace Sync.Common.Test
{
    public class TestClass : TestProxy
    {
        protected virtual void OnBeginAll() { }
        protected virtual void OnAfterAll() { }

        protected virtual object OnBeginCase(string name) { return null; }
        protected virtual void OnAfterCase(string name, object ctx) { }

        protected void RunAll()
        {
            // 获取类型信息
            Type ty = this.GetType();
            // GetMethods returns methods in no guaranteed order, so cases must not depend on
            // running in a given sequence.
            MethodInfo[] mis = ty.GetMethods(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
            foreach (MethodInfo mi in mis)
            {
                // 获取函数特性参数
                TestFuncAttribute attr = (TestFuncAttribute)Attribute.GetCustomAttribute(mi, typeof(TestFuncAttribute), false);
                if (attr == null) continue;
                if (attr.Ignore)
                    Console.WriteLine("[{0}] {1} ignored!", ty.FullName, mi.Name);
                else
                {
                    // 调用方法函数
                    RunCase(mi, attr);
                    Console.WriteLine("[{0}] {1} over!", ty.FullName, mi.Name); 
                }
            }
        }

        protected void RunCase(MethodInfo mi, TestFuncAttribute attr)
        {
            object ctx = OnBeginCase(attr.Name);
            try
            {
                // Each test method must take exactly one parameter, which receives the object
                // returned by OnBeginCase. Any other signature makes Invoke throw.
                mi.Invoke(this, new object[] { ctx });
            }
            catch (Exception e)
            {
                // Invoke wraps a test's exception in TargetInvocationException, so the inner
                // exception is the one printed.
                var inner = (e.InnerException ?? e);
                Console.Error.WriteLine("{0}:{1}", inner.Message, inner.StackTrace);
                throw;
            }
            finally
            {
                // This receives the same ctx even when the case threw.
                OnAfterCase(attr.Name, ctx);
            }
        }

        public override void Run()
        {
            try
            {
                OnBeginAll();
                RunAll();
            }
            catch (Exception e)
            {
                var inner = e.InnerException ?? e;
                Console.Error.WriteLine("Run Failed: {0}:{1}", inner.Message, inner.StackTrace);
                throw;
            }
            finally
            {
                OnAfterAll();
            }
        }
    }
}
