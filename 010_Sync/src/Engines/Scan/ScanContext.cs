/*
 * Holds the state of one scan and a work stack for walking remote entries. ScanContext carries the
 * local, remote and stored roots of the scanned path, along with its path, uri and sync type. It
 * passes checks and path conversions on to the SyncContext it wraps. DownCursor keeps Item entries
 * on a stack, so pushing a folder's children with Contact and popping them gives a depth-first
 * order. Each Item carries its own status and failing result.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Nano.Xapi;
using Nano.Xapi.Netdisk.Api;
using Nano.Json;
using Nano.Ext;

using Sync.Common;
using Sync.Models;
using Sync.Cores;

namespace Sync.Engines.Scan
{
    public class ScanContext
    {
        /// <summary>
        /// SyncEngine.ScanPrepare fills these three roots before any scanner runs; NRoot may stay
        /// null when no stored node exists.
        /// </summary>
        public LFileInfo LRoot;

        // remote
        public RFileInfo RRoot;

        // store
        public NodeInfo NRoot;

        public SyncContext Ctx { get; }
        
        public ScanContext(SyncContext ctx)
        {
            Ctx = ctx;
        }

        public string Path { get; set; }
        public XUri Uri { get; set; }
        public SyncType ST { get; set; }

        /// <summary>
        /// Read through Ctx.Engine on each access, so they return whatever services the engine
        /// built in its OnInit.
        /// </summary>
        public ILfs Lfs { get { return Ctx.Engine.Lfs; } }
        public IRfs Rfs { get { return Ctx.Engine.Rfs; } }
        public ILtr Ltr { get { return Ctx.Engine.Ltr; } }
        public IOpq Opq { get { return Ctx.Engine.Opq; } }

        public void Verify(XResult stat, string path)
        {
            Ctx.Verify(stat, path);
        }

        public void Verify(XResult stat, XUri uri)
        {
            Ctx.Verify(stat, uri);
        }

        /// <summary>
        /// Only an exact match counts, so with SyncType.Both this check and IsOnlyUp are both
        /// false.
        /// </summary>
        public bool IsOnlyDown()
        {
            return ST == SyncType.Down;
        }

        public bool IsOnlyUp()
        {
            return  ST == SyncType.Up;
        }

        public string CalcStor(LFileInfo lfi)
        {
            return Ctx.CalcStor(lfi);
        }

        public string GetSyncPath(string fullPath)
        {
            return Ctx.GetSyncPath(fullPath);
        }

        public string UriToSyncPath(XUri uri)
        {
            return Ctx.UriToSyncPath(uri);
        }

        public XUri SyncPathToUri(string path)
        {
            return Ctx.SyncPathToUri(path);
        }

        public string GetFullPath(string syncPath)
        {
            return Ctx.GetFullPath(syncPath);
        }
    }

    public class DownCursor
    {
        public enum ItemStatus { Normal, Ready, Scaned, Done, Error }

        private ScanContext Ctx;

        /// <summary>
        /// A LIFO stack: the most recently pushed item is the next one Peek and Pop return.
        /// </summary>
        private Stack<Item> Items;

        public DownCursor(ScanContext cctx)
        {
            Ctx = cctx;
            Items = new Stack<Item>();
        }

        public Item Create(Item parent, string path, RFileInfo info)
        {
            return new Item() { Ctx = this.Ctx, Path = path, Info = info };
        }

        public Item Create(Item parent, RFileInfo info)
        {
            string path = XPath.Combine(parent.Path, info.Name);
            Item item = Create(parent, path, info);
            return item;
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

        /// <summary>
        /// Pushes the entries in list order, so the last entry of files is popped first; an empty
        /// list pushes nothing.
        /// </summary>
        public void Contact(Item parent, List<RFileInfo> files)
        {
            foreach (RFileInfo rfi in files)
            {
                Items.Push(this.Create(parent, rfi));
            }
        }


        public class Item
        {
            public ScanContext Ctx;

            public RFileInfo Info;

            public string Path; // syncParentPath + "/" + Info.Name

            public ItemStatus Status = ItemStatus.Normal;
            public XResult Result;

            /// <summary>
            /// On success it returns false and leaves the item untouched. Otherwise it marks the
            /// item Error, keeps the failing result, and returns true, so callers can branch on one
            /// test.
            /// </summary>
            public bool Failed(XResult ret)
            {
                if (ret.Succeed()) return false;

                Status = ItemStatus.Error;
                Result = ret;

                return true;
            }

            /// <summary>
            /// Any status other than Normal counts as processed, including Error.
            /// </summary>
            public bool IsProcessed()
            {
                return Status != ItemStatus.Normal;
            }

            public bool IsReady()
            {
                return Status == ItemStatus.Ready;
            }
        }
    }
}
