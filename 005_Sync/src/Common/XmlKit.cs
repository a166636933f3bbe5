/*
 * Shared XML utilities: writers that all use one settings object, loaders that build an
 * XmlDocument from a path, stream or string, typed attribute readers, and two stack-based walks
 * over element trees. LoadTree converts an element tree into caller nodes through a ParseTreeNode
 * callback. CompareTree drives an IXmlElementComparer through BeginCompare, one Compare per child
 * and EndCompare for each element, and returns false as soon as Compare or EndCompare does.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;

namespace Sync.Common
{
    public static class XmlKit
    {
        public delegate TNode ParseElement<TNode, TData>(XmlElement e, TNode parent, TData data);
        public delegate TNode ParseTreeNode<TNode, TData>(XmlElement e, TNode parent, TData data);
        /// <summary>
        /// Built once in the static constructor and reused by every CreateWriter overload: CRLF
        /// line breaks, two-space indentation and UTF-8 encoding.
        /// </summary>
        static XmlWriterSettings m_xmlws;
        static XmlKit()
        {
            m_xmlws = new XmlWriterSettings();
            m_xmlws.NewLineChars = "\r\n";
            m_xmlws.Indent = true;
            m_xmlws.IndentChars = "  ";
            m_xmlws.Encoding = Encoding.UTF8;
        }

        public static XmlWriter CreateWriter(Stream stream)
        {
            return XmlWriter.Create(stream, m_xmlws);
        }

        public static XmlWriter CreateWriter(TextWriter tw)
        {
            return XmlWriter.Create(tw, m_xmlws);
        }

        public static XmlWriter CreateWriter(string path)
        {
            return XmlWriter.Create(path, m_xmlws);
        }

        public static XmlWriter CreateWriter(StringBuilder sb)
        {
            return XmlWriter.Create(sb, m_xmlws);
        }

        public static XmlDocument Load(string path)
        {
            XmlDocument doc = new XmlDocument();
            // With no resolver, external DTDs and entities referenced by the file are not fetched.
            doc.XmlResolver = null;
            doc.Load(path);
            return doc;
        }

        public static XmlDocument Load(Stream stream, bool ignoreComments = true)
        {
            XmlDocument doc = new XmlDocument();
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreComments = ignoreComments;
            doc.Load(XmlReader.Create(stream, settings));
            return doc;
        }

        public static XmlDocument LoadXml(string xml, bool ignoreComments = true)
        {
            // The string is re-encoded as UTF-8 and read through the stream overload, so comment
            // handling matches Load(Stream). The document is complete before the memory stream is
            // disposed.
            byte[] bs = Encoding.UTF8.GetBytes(xml);
            using (MemoryStream ms = new MemoryStream(bs))
            {
                return Load(ms, ignoreComments);
            }
        }

        public static XmlElement SelectSingle(string xml, string xpath, bool ignoreComments = true)
        {
            XmlDocument doc = LoadXml(xml, ignoreComments);
            return SelectSingle(doc, xpath);
        }

        public static XmlElement SelectSingle(XmlDocument doc, string xpath)
        {
            // Null when nothing matches or when the first match is not an element, such as an
            // attribute or text node.
            return doc.SelectSingleNode(xpath) as XmlElement;
        }

        public static XmlElement SelectSingle(XmlElement e, string xpath)
        {
            return (e.SelectSingleNode(xpath) as XmlElement);
        }

        public static long GetLong(this XmlElement e, string key, long def = 0)
        {
            long value;
            // A missing attribute reads as an empty string, which fails to parse and returns def.
            return (long.TryParse(e.GetAttribute(key), out value) ? value : def);
        }

        public static int GetInt(this XmlElement e, string key, int def = 0)
        {
            int value;
            return (int.TryParse(e.GetAttribute(key), out value) ? value : def);
        }

        public static T GetEnum<T>(this XmlElement e, string key, T def, bool ingoreCase = true, bool verify = false) where T : struct
        {
            T value;
            string s = e.GetAttribute(key);
            bool b = Enum.TryParse<T>(s, ingoreCase, out value);
            // On failure with verify set, Guard reports LERR_ENUM_PARSE_FAILED; otherwise def is
            // returned silently.
            if (b)
                return value;
            else
                Guard.Verify(!verify, "LERR_ENUM_PARSE_FAILED", "get {0} as {1} failed", key, typeof(T));
            return def;
        }

        public static TNode LoadTree<TNode, TData>(XmlElement ele, TNode parent, ParseTreeNode<TNode, TData> parse, TData data = default(TData))
        {
            // Each stack entry pairs an element with the node parsed for it, so its children are
            // parsed with that node as their parent.
            Stack<Tuple<XmlElement, TNode>> pars = new Stack<Tuple<XmlElement, TNode>>();
            var node_root = parse(ele, parent, data);
            pars.Push(Tuple.Create(ele, node_root));

            while (pars.Count > 0)
            {
                var t = pars.Pop();
                XmlElement e = t.Item1;
                TNode node = t.Item2;
                // Text, comment and other non-element children are skipped. Siblings are parsed in
                // document order but pushed onto a stack, so the last child's subtree is expanded
                // first. For A with children B and C, the order is A, B, C, then C's subtree, then
                // B's.
                foreach (var subchild in e.ChildNodes)
                {
                    XmlElement sub = subchild as XmlElement;
                    if (sub == null)
                        continue;
                    var nodesub = parse(sub, node, data);
                    pars.Push(Tuple.Create(sub, nodesub));
                }
            }
            return node_root;
        }

        public static bool Compare(XmlElement e, string attr, string value, bool ignoreCase = false)
        {
            // A missing attribute compares as an empty string.
            return string.Compare(e.GetAttribute(attr), value, ignoreCase) == 0;
        }

        public interface IXmlElementComparer<T>
        {
            bool BeginCompare(XmlElement e, T node);
            bool Compare(XmlElement sub, out T child);
            bool EndCompare();
        }
        public static bool CompareTree<TNode>(XmlElement ele, TNode node, IXmlElementComparer<TNode> com)
        {
            Stack<Tuple<XmlElement, TNode>> pars = new Stack<Tuple<XmlElement, TNode>>();
            pars.Push(Tuple.Create(ele, node));

            while (pars.Count > 0)
            {
                var t = pars.Pop();
                XmlElement e = t.Item1;
                TNode node_e = t.Item2;

                // A false BeginCompare skips this element's subtree without failing the
                // comparison, and EndCompare is then not called for it.
                if (!com.BeginCompare(e, node_e))
                    continue;

                foreach (var subchild in e.ChildNodes)
                {
                    XmlElement sub = subchild as XmlElement;
                    if (sub == null)
                        continue;
                    TNode child;
                    
                    // A false from Compare ends the whole walk with false at once, leaving later
                    // siblings and queued elements unvisited.
                    if(!com.Compare(sub, out child))
                        return false;

                    pars.Push(Tuple.Create(sub, child));
                }

                // Children are visited only after this EndCompare, so the Begin, Compare and End
                // calls for one element never interleave with another element's calls.
                if (!com.EndCompare())
                    return false;
            }
            return true;
        }
    }
}
