/*
 * Holds the items of the local walk on a stack. The scanner pushes the root, peeks the top, and
 * pushes a directory's children above it. The last child pushed is examined first, and the parent
 * is on top again only after all its children are popped.
 */
using System.Collections.Generic;
using Sync.Common;
using Sync.Models;

namespace Sync.Engines.Scan
{
    public class UpCursor
    {
        public enum ItemStatus
        {
            Normal,
            Ready,
            Scaned,
            Done,
            Error,
        }

        public class Item
        {
            public string Path;
            public LFileInfo Info;
            public ScanContext Ctx;
            /// <summary>
            /// Normal means not yet processed; IsProcessed treats every other status, Error
            /// included, as processed.
            /// </summary>
            public ItemStatus Status = ItemStatus.Normal;
            public XResult Result;

            /// <summary>
            /// On failure, records Error and the result and returns true; the scan loop then pops
            /// the item without listing its children.
            /// </summary>
            public bool Failed(XResult ret)
            {
                if (ret.Succeed())
                    return false;

                Status = ItemStatus.Error;
                Result = ret;
                return true;
            }

            public bool IsProcessed()
            {
                return Status != ItemStatus.Normal;
            }

            public bool IsReady()
            {
                return Status == ItemStatus.Ready;
            }
        }

        private ScanContext Ctx;

        private Stack<Item> Items;

        public UpCursor(ScanContext ctx)
        {
            Ctx = ctx;
            Items = new Stack<Item>();
        }

        public Item Create(string path, LFileInfo info)
        {
            return new Item()
            {
                Ctx = Ctx,
                Path = path,
                Info = info,
            };
        }

        /// <summary>
        /// The child path is the parent path joined with the entry name.
        /// </summary>
        public Item Create(Item parent, LFileInfo info)
        {
            string path = XPath.Combine(parent.Path, info.Name);
            return Create(path, info);
        }

        public void Push(Item item)
        {
            Items.Push(item);
        }

        public bool IsEmpty()
        {
            return Items.Count == 0;
        }

        public Item Peek()
        {
            return Items.Peek();
        }

        public Item Pop()
        {
            return Items.Pop();
        }

        public void Contact(Item parent, List<LFileInfo> files)
        {
            foreach (var info in files)
            {
                Items.Push(Create(parent, info));
            }
        }
    }

}
