// Stand-in for NetOffice's core: a COMObject wraps an Office object, and Core wraps a proxy in its typed class.
using System;

namespace NetOffice
{
    public partial class COMObject : IDisposable
    {
        public COMObject(COMObject parentObject, object comProxy)
        {
            ParentObject = parentObject;
            // There is no COM: the proxy is the Office object itself, and every wrapper of it shares it.
            UnderlyingObject = comProxy is COMObject ? ((COMObject)comProxy).UnderlyingObject : comProxy ?? this;
        }

        public COMObject ParentObject { get; private set; }

        public object UnderlyingObject { get; private set; }

        // A wrapper holds no COM reference to release.
        public virtual void Dispose() { }
    }

    public partial class Core
    {
        public static Core Default { get; } = new Core();

        public COMObject CreateObjectFromComProxy(COMObject caller, object comProxy)
        {
            COMObject office = comProxy as COMObject;
            if (office == null)
                return new COMObject(caller, comProxy);
            return (COMObject)Activator.CreateInstance(office.UnderlyingObject.GetType(), caller, comProxy);
        }
    }
}
