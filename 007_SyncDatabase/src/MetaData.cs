/*
 * Plain record types for what the stores hold: main items, a sync store's identity, ltr and opq
 * entries, download and upload progress, and change records, plus DataSet, the base that ties a
 * data set to its owning store. Only DataSet has behaviour; it sends commands and save requests to
 * that store.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Sync.Common;
using Nano.Json;
using Sync.Database.Xml.Parsers;
using Nano.Ext.Logs;


namespace Sync.Database
{
    public class MainMeta
    {
        public class Item
        {
            public string  FsId;
            public string  Path;
            public XUri    Uri;
            public string  ST;

            public string  SST;
            public long    SSV;
            public long    SSM;
            public long    CTime;
    
            public string  Status;
            public XResult Stat;

            public JNode   Cfg;
            public string  Name;
            public string  FullPath;
        }
    }

    public class SyncMeta
    {
        public string	FsId;
        public XUri	    Uri;

        /// <summary>
        /// UserId, Uri and FsId are the values LoadSyncStore compares with the caller's
        /// expectations; ST is not compared.
        /// </summary>
        public long	    UserId;
        public string	ST;     // Storage Type
    }

    public class LtrMeta
    {
        public int Version;

        public class Item
        {
            public long Id;
            public long RV;
            public long LV;
            public long RCV;
            public int Attr;

            public string Name;
            public string Stor;
            public long Size;
        }
    }
    public class OpMeta
    {
        public int Version;

        public class Item
        {
            public string Op;
            public string Path;
            public string ExtId;
            public XUri Uri;
            public XResult Stat;

            public string Stor;
            public long RV;
            public long LV;
            public long Size;
            public long CreateTime;

            public string ST;
            public int Times;
        }
    }
    public class DownloadMeta
    {
        public class Part
        {
            public int Index;
            public XRange Range = new XRange();
            public uint Crc;
            public string Id;
            public int Size;

            /// <summary>
            /// Node is a struct, so an element read from this list is a copy; changing it does not
            /// change the list until it is stored back.
            /// </summary>
            public List<DownloadMeta.Node> Nodes;
        }
        public class Item
        {
            public StorageType ST;
            public string    Id;
            public string    Stor;
            public long	    Size;
            public string	Path;
            public long	    MTime;
            public long     LMTime;

            public XUri	    Uri;
            public string   DownloadId;
            public string   Prepared;
            /// <summary>
            /// Stat starts as OK, so a new item reads as not failed before anything sets it.
            /// </summary>
            public XResult  Stat = XResult.OK;
        }

        /// <summary>
        /// A separate enum from UploadMeta.StorageType with the same member names; the two types do
        /// not convert implicitly.
        /// </summary>
        public enum StorageType
        {
            Ufa, Reifs
        }
        public struct Node
        {
            public int Access;
            public string Addr;
            public int Weight;
        }
    }
    public class UploadMeta
    {
        public class Part
        {
            public int Index;
            public byte[] Sha1;
            public int Size;
            public XRange Range;
            public string CommitId;
        }
        public class Item
        {
            public string	Id;
            public StorageType ST;
            public XUri	    Uri;
            public string	Path;
            public long	    MTime;
            public string	UploadId;
            public string	Stor;
            public int      ErrorCount;

            public List<Node> Nodes;
            public XResult  Stat = XResult.OK;
        }
        public enum StorageType
        {
            Ufa, Reifs
        }
        public struct Node
        {
            public string Addr;
        }
    }

    public class RecodMeta
    {
        public class Item
        {//记录，可读”本次是否需要同步“
            public string  Path;
            public XUri    Uri;    // from store.ltr.uri or fsclient.walk.uri
            public string  Type;   // the modify type
            public XResult Stat;  // the conflict resolve result

            // 标记前后Path 的 Uri ,用于移动与重命名设置
            public XUri DestUri;
            // 以下使用1970-1-1 到修改时间（秒）的整数表示去掉小数部分
            // 操作发生的时间--即本地文件的修改时间
            public long Time;
            // ltrItem时为本地版本,walkItem时未知
            public long LV;
            // ltrItem时为服务器版本,walkItem时为服务器版本号或0
            public long RV;
        }

    }

    public class DataSet
    {
        public IStore Store { get; }
        public DataSet(IStore store)
        {
            Store = store;
        }

        /// <summary>
        /// Goes through the store's Execute, which passes the command to the manager's worker
        /// unless OnExecute handles it; a Waitable command blocks here until it has run. With no
        /// store nothing happens.
        /// </summary>
        public void Execute(DataCommand cmd)
        {
            Store?.Execute(cmd);
        }

        public void Flush()
        {
            // Persist saves the whole store, not only this set, and the XML stores log save errors
            // instead of throwing them.
            Store?.Persist();
        }
    }
}
