// Stand-in for NetOffice's core as the office monitor starts an application: a COMObject made from a ProgID.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace NetOffice
{
    public interface ICOMObject
    {
    }

    public partial class COMObject : ICOMObject
    {
        /// <summary>
        /// An application by its ProgID, e.g. "Word.Application". Only the Office stand-ins of this
        /// assembly are installed, so any other ProgID (WPS's among them) throws.
        /// </summary>
        public COMObject(string progId) : this(null, null)
        {
            if (Type.GetType("NetOffice." + progId.Replace(".", "Api.")) == null)
                throw new COMException("Class not registered: " + progId);
        }
    }

    /// <summary>
    /// An application's open documents, workbooks or presentations, in the order they were opened.
    /// </summary>
    public class OpenedCollection<T> : IEnumerable
    {
        internal readonly List<T> Opened = new List<T>();

        public int Count { get { return Opened.Count; } }

        public IEnumerator GetEnumerator()
        {
            return Opened.ToArray().GetEnumerator();
        }
    }
}
