// Stand-in for the LevelDB wrapper: a sorted key-value store kept as a log of puts and deletes in its folder.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace LevelDB
{
    public struct Slice
    {
        readonly string m_text;

        Slice(string text) { m_text = text; }

        public static implicit operator Slice(string text) { return new Slice(text); }
        public static implicit operator Slice(long value) { return new Slice(value.ToString()); }

        public override string ToString() { return m_text; }
    }

    public class LevelDBException : Exception
    {
        public LevelDBException(string message) : base(message) { }
    }

    public class Options
    {
        public static Options Default { get { return new Options(); } }
        public bool CreateIfMissing;
        public bool ErrorIfExists;
        public bool ParanoidChecks;
        public bool ReuseLogs;
        public int BlockSize = 4096;
        public int BlockRestartInterval = 16;
        public int MaxOpenFiles = 1000;
        public int WriteBufferSize = 4 << 20;
        public int Compression;
        public object FilterPolicy;
    }

    public class ReadOptions
    {
        public static ReadOptions Default { get; } = new ReadOptions();
    }

    public class WriteOptions
    {
        public static WriteOptions Default { get; } = new WriteOptions();
    }

    /// <summary>Nothing fills a batch, so it holds no operations.</summary>
    public class WriteBatch
    {
    }

    public class Snapshot
    {
        internal SortedDictionary<string, string> Data;
    }

    public class DB : IDisposable
    {
        const string LogName = "data.log";
        SortedDictionary<string, string> m_data = new SortedDictionary<string, string>(StringComparer.Ordinal);
        BinaryWriter m_log;

        public static DB Open(string dir, Options options)
        {
            var path = Path.Combine(dir, LogName);
            bool exists = File.Exists(path);
            if (!exists && !options.CreateIfMissing) throw new LevelDBException("Invalid argument: " + dir + " does not exist");
            if (exists && options.ErrorIfExists) throw new LevelDBException("Invalid argument: " + dir + " exists");
            var db = new DB();
            if (exists)
            {
                using (var reader = new BinaryReader(File.OpenRead(path)))
                    while (reader.BaseStream.Position < reader.BaseStream.Length)
                    {
                        var key = reader.ReadString();
                        if (reader.ReadBoolean()) db.m_data[key] = reader.ReadString(); else db.m_data.Remove(key);
                    }
            }
            // The log is rewritten with the live entries only, then appended to.
            db.m_log = new BinaryWriter(File.Create(path));
            foreach (var kv in db.m_data) db.Append(kv.Key, kv.Value);
            db.m_log.Flush();
            return db;
        }

        void Append(string key, string value)
        {
            m_log.Write(key);
            m_log.Write(value != null);
            if (value != null) m_log.Write(value);
        }

        public void Put(WriteOptions options, Slice key, Slice value)
        {
            lock (m_data)
            {
                m_data[key.ToString()] = value.ToString();
                Append(key.ToString(), value.ToString());
                m_log.Flush();
            }
        }

        public void Delete(WriteOptions options, Slice key)
        {
            lock (m_data)
            {
                m_data.Remove(key.ToString());
                Append(key.ToString(), null);
                m_log.Flush();
            }
        }

        public bool TryGet(ReadOptions options, Slice key, out Slice value)
        {
            lock (m_data)
            {
                string text;
                bool found = m_data.TryGetValue(key.ToString(), out text);
                value = text;
                return found;
            }
        }

        public Slice Get(ReadOptions options, Slice key)
        {
            Slice value;
            if (!TryGet(options, key, out value)) throw new LevelDBException("NotFound: " + key);
            return value;
        }

        public void Write(WriteOptions options, WriteBatch batch)
        {
        }

        public Snapshot GetSnapshot()
        {
            lock (m_data)
                return new Snapshot { Data = new SortedDictionary<string, string>(m_data, StringComparer.Ordinal) };
        }

        public Iterator NewIterator(ReadOptions options)
        {
            lock (m_data)
                return new Iterator(m_data.ToList());
        }

        public void Dispose()
        {
            if (m_log != null) m_log.Dispose();
            m_log = null;
        }
    }

    /// <summary>Walks the entries in key order as they were when it was made.</summary>
    public class Iterator : IDisposable
    {
        readonly List<KeyValuePair<string, string>> m_items;
        int m_pos = -1;

        internal Iterator(List<KeyValuePair<string, string>> items) { m_items = items; }

        public bool Valid() { return m_pos >= 0 && m_pos < m_items.Count; }
        public void SeekToFirst() { m_pos = 0; }
        public void SeekToLast() { m_pos = m_items.Count - 1; }
        public void Seek(Slice target)
        {
            m_pos = m_items.FindIndex(x => string.CompareOrdinal(x.Key, target.ToString()) >= 0);
            if (m_pos < 0) m_pos = m_items.Count;
        }
        public void Next() { m_pos++; }
        public void Prev() { m_pos--; }
        public Slice Key() { return m_items[m_pos].Key; }
        public Slice Value() { return m_items[m_pos].Value; }
        public void Dispose() { }
    }
}
