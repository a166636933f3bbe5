/*
 * Stores JNode values as JSON text in a LevelDB database kept in the directory named by Name. Open
 * must run before any read or write, since Db stays null until then and Close sets it back to
 * null. Destroy closes the database and then deletes that directory. Put, Get, TryGet and Delete
 * pass keys through unchanged, so any prefixing is the caller's job.
 */
using LevelDB;

using Nano.Json;
using Nano.Json.Ext;

using Sync.Common;

namespace Sync.Database.Jdb
{
    public class JsonDatabase
    {
        public string Name { get; }

        public DB Db { get; internal set; }

        public JsonDatabase(string name)
        {
            Name = name;
        }

        public void Put(Slice key, JNode value)
        {
            // Undefined values are refused because TryGet uses Undefined to signal a missing key.
            G.Verify(!value.IsUndefined, "ERROR_INTERNAL_ERROR");
            Db.Put( WriteOptions.Default, key, value.Dump());
        }

        public bool TryGet(Slice key, out JNode value)
        {
            Slice val = default(Slice);
            if (!Db.TryGet(ReadOptions.Default, key, out val))
            {
                value = JNode.Undefined;
                return false;
            }
            value = JNode.Parse(val.ToString());
            return true;
        }

        public JNode Get(Slice key)
        {
            return JNode.Parse(Db.Get(ReadOptions.Default, key).ToString());
        }

        public void Delete(Slice key)
        {
            Db.Delete(WriteOptions.Default, key);
        }
        
        public void Write(WriteBatch b)
        {
            Db.Write(WriteOptions.Default, b);
        }

        public Snapshot GetSnapshot()
        {
            return Db.GetSnapshot();
        }

        public Iterator NewIterator()
        {
            return Db.NewIterator(ReadOptions.Default);
        }

        public void Open( bool create )
        {
            var dir = XPath.EnableDirectory(Name);
            Options dft = Options.Default;
            Db = (DB.Open(dir, Default(create)));
        }

        /// <summary>
        /// Copies every default option but ties CreateIfMissing and ErrorIfExists to create. With
        /// true, Open only makes a fresh database and fails on an existing one; with false, Open
        /// only opens an existing one.
        /// </summary>
        private Options Default(bool create )
        {
            var x = Options.Default;
            Options o = new Options
            {
                BlockSize = x.BlockSize,
                BlockRestartInterval = x.BlockRestartInterval,
                Compression = x.Compression,
                CreateIfMissing = create,
                ErrorIfExists = create,
                FilterPolicy = x.FilterPolicy,
                MaxOpenFiles = x.MaxOpenFiles,
                ParanoidChecks = x.ParanoidChecks,
                ReuseLogs = x.ReuseLogs,
                WriteBufferSize = x.WriteBufferSize,
            };

            return o;
        }

        public void Close()
        {
            // The null check lets Close run twice, or before Open, without error.
            if (Db != null)
            {
                Db.Dispose();
                Db = null;
            }
        }

        public void Destroy()
        {
            Close();
            XPath.DeleteDirectory(Name, true);
        }

        public void Flush()
        {
        }
    }
}
