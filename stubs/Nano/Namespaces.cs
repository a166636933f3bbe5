// Stand-in for Nano's namespaces that the sync parts only import, and its XML helper (Nano.Xml.XmlKit).
using System.Xml;

namespace Nano.Ext { class NamespaceHolder { } }
namespace Nano.Ext.Base { class NamespaceHolder { } }
namespace Nano.Ext.Base.Buffers { class NamespaceHolder { } }
namespace Nano.Ext.Extension { class NamespaceHolder { } }
namespace Nano.Ext.Commands { class NamespaceHolder { } }
namespace Nano.Ext.Core { class NamespaceHolder { } }
namespace Nano.Ext.Exts { class NamespaceHolder { } }
namespace Nano.Ext.IO { class NamespaceHolder { } }
namespace Nano.Ext.Net { class NamespaceHolder { } }
namespace Nano.Ext.Security { class NamespaceHolder { } }
namespace Nano.Ext.Xml { class NamespaceHolder { } }
namespace Nano.Extensive { class NamespaceHolder { } }
namespace Nano.Http { class NamespaceHolder { } }

namespace Nano.Xml
{
    public static class XmlKit
    {
        public static XmlWriter CreateXmlWriter(string path)
        {
            return XmlWriter.Create(path, new XmlWriterSettings { Indent = true });
        }
    }
}
