/*
 * Builds the in-memory tree of an MLtrSet from XML. The root element is itself the tree's root
 * item and also carries the set's seed; its descendants become items linked to their parents. An
 * explicit stack replaces recursion, so deep trees do not grow the call stack.
 */
using System;
using Sync.Common;
using Sync.Database.Xml.Impls;
using System.Collections;
using System.Xml;

namespace Sync.Database.Xml.Parsers
{
    static class LtrMPLoader
    {
        public static void Load(MLtrSet ltr, string dir)
        {
            string path = XPath.Combine(dir, "ltr.db");
            XmlDocument doc = XmlKit.Load(path);
            Load(ltr, doc.DocumentElement);
            doc.Clone();
        }
        public static void Load(MLtrSet ltr, XmlElement root)
        {
            ltr.Seed = long.Parse(root.GetAttribute("seed"));
            LoadTree(ltr, root);
        }
        static void LoadTree(MLtrSet ltr, XmlElement root)
        {
            Stack stack = new Stack();
            ltr.Root = LoadTreeItem(ltr, null, root);
            // Every item, root included, is also indexed by id in the flat Items map; TryAdd keeps
            // the first item of any duplicate id.
            ltr.Items.TryAdd(ltr.Root.Id, ltr.Root);
            stack.Push(Tuple.Create(root, ltr.Root));
            while (stack.Count > 0)
            {
                var x = (Tuple<XmlElement, MLtrSet.LMPItem>)stack.Pop();
                XmlElement e = x.Item1;
                MLtrSet.LMPItem p = x.Item2;

                foreach (var node in e.ChildNodes)
                {
                    XmlElement item = node as XmlElement;
                    MLtrSet.LMPItem it = LoadTreeItem(ltr, p, item);
                    // Children are keyed by lowercase name, so only the first of two siblings that
                    // differ only in case stays in Children. The later one is still indexed by id,
                    // and its subtree is still loaded.
                    p.Children.TryAdd(it.Name.ToLowerInvariant(), it);
                    ltr.Items.TryAdd(it.Id, it);
                    stack.Push(Tuple.Create(item, it));
                }
            }

        }
        static MLtrSet.LMPItem LoadTreeItem(MLtrSet ltr, MLtrSet.LMPItem parent, XmlElement e)
        {
            MLtrSet.LMPItem item = new MLtrSet.LMPItem();
            item.Parent = parent;
            item.Id = long.Parse(e.GetAttribute("id"));
            item.LV = long.Parse(e.GetAttribute("lv"));
            item.RV = long.Parse(e.GetAttribute("rv"));
            // rcv is optional and defaults to 0; the other numeric attributes are parsed strictly
            // and throw when absent.
            item.RCV = XmlKit.GetLong(e, "rcv", 0);
            item.Attr = int.Parse(e.GetAttribute("attr"));
            item.Name = e.GetAttribute("name");
            item.Stor = e.GetAttribute("stor");
            item.Size = Int64.Parse(e.GetAttribute("size"));
            return item;
        }
    }
}
