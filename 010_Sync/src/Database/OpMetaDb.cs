/*
 * Wraps a stored operation record in an OpInfo subclass that remembers its set, so the operation
 * can write its own changes back to storage.
 */
using System;
using System.Linq;

using Sync.Engines;
using Sync.Database;
using Sync.Models;

using Nano.Json;
using Nano.Ext;

namespace Sync.Database
{
    using Item = OpMeta.Item;

    /// <summary>
    /// Define methods for model OpMeta.
    /// </summary>
    public static class OpMetaDb
    {
        #region Item <---->OpInfo
        /// <summary>
        /// Create local operation from OpMeta.Item
        /// </summary>
        public static OpInfo ToItem(this Item it, IOpqSet set)
        {
            // A null record yields a null operation rather than an exception.
            if (it == null) return null;
            MOPI opItem = new MOPI(set, it);
            return opItem;
        }
        internal class MOPI : OpInfo
        {
            public IOpqSet Set { get; private set; }
            public MOPI(IOpqSet set, Item it)
            {
                Set = set;
                // Op and ST are stored as text and parsed ignoring case, so "upload" becomes
                // OpType.Upload. A name that is not a member of the enum throws ArgumentException.
                Op = (OpType)Enum.Parse(typeof(OpType), it.Op, true);
                ST = (SyncType)Enum.Parse(typeof(SyncType), it.ST, true);
                Path = it.Path;
                Uri = it.Uri;
                ExtId = it.ExtId;
                LV = it.LV;
                RV = it.RV;
                Time = it.CreateTime;
                Size = it.Size;
                Stor = it.Stor;
                MarkTimes = it.Times;
                Stat = it.Stat;
            }
            public override bool Update()
            {
                // Finds the stored record by the current Path and rewrites it from this object.
                // Enums go back as their member names, so a record read as "upload" is saved as
                // "Upload".
                return Set.UpdateItem(Path, x =>
                {
                    x.Op = Op.ToString();
                    x.ST = ST.ToString();
                    x.Path = Path;
                    x.Uri = Uri;
                    x.ExtId = ExtId;
                    x.LV = LV;
                    x.RV = RV;
                    x.CreateTime = Time;
                    x.Size = Size;
                    x.Stor = Stor;
                    x.Times = MarkTimes;
                    x.Stat = Stat;
                    return true;
                });
            }

        }
        #endregion
    }
}
