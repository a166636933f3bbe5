/*
 * Marks a method as a test case for TestClass. Name is passed to the case hooks, and Ignore makes
 * the method be skipped.
 */
using System;

namespace Sync.Common.Test
{
    /// <summary>
    /// ignore前缀, 可以设置ignored属性
    /// </summary>
    public class TestFuncAttribute : Attribute
    {
        public string Name;
        public bool Ignore = false;

        public TestFuncAttribute(string name = null, bool ignore = false)
        {
            Name = name;
            Ignore = ignore;
        }
    }

}
