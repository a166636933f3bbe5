/*
 * Wraps a LevelDB iterator so that it walks only the keys of one named set, meaning the keys that
 * start with the set name plus a dot. Each positioning method moves the raw iterator, then keeps
 * stepping in the same direction until KM reports a matching key or the iterator runs off the end.
 * After any move, Valid() therefore means a key of this set is current. Values are read as JSON
 * text and parsed into JNode, and disposing the wrapper disposes the raw iterator.
 */
using System;

using LevelDB;

using Nano.Json;

namespace Sync.Database.Jdb
{
    public class JdbIterator : IDisposable
    {
        private Iterator m_it;
        private string m_name;
        
        public JdbIterator(Iterator itor, string name)
        {
            m_it = itor;
            m_name = name;
        }

        public void Dispose()
        {
            m_it.Dispose();
        }

        public string Key()
        {
            // Strips the set prefix. A key from another set is returned whole.
            return S(m_it.Key());
        }

        public JNode Value()
        {
            string json = m_it.Value().ToString();
            return JNode.Parse(json);
        }

        public bool Valid()
        {
            return m_it.Valid();
        }

        /// <summary>
        /// Steps at least once while valid, then skips keys of other sets; on an already invalid
        /// iterator it does nothing.
        /// </summary>
        public void Next()
        {
            while (m_it.Valid())
            {
                m_it.Next();
                if (!m_it.Valid()) break;
                Slice key = m_it.Key();
                if (null != KM(key)) break;
            }
        }

        public void Prev()
        {
            while (m_it.Valid())
            {
                m_it.Prev();
                if (!m_it.Valid()) break;
                Slice key = m_it.Key();
                if (null != KM(key)) break;
            }
        }

        public void SeekToFirst()
        {
            m_it.SeekToFirst();
            while (m_it.Valid())
            {
                Slice key = m_it.Key();
                if (null != KM(key)) break;
                m_it.Next();
            }
        }

        public void SeekToLast()
        {
            m_it.SeekToLast();
            while (m_it.Valid())
            {
                Slice key = m_it.Key();
                if (null != KM(key)) break;
                m_it.Prev();
            }
        }

        public void Seek(Slice target)
        {
            // Only the target is prefixed. Keys of other sets after the landing point are skipped.
            m_it.Seek(K(target));
            while (m_it.Valid())
            {
                Slice key = m_it.Key();
                if (null != KM(key)) break;
                m_it.Next();
            }
        }

        private string K(Slice key)
        {
            return m_name + "." + key;
        }

        private string S(Slice key)
        {
            var s = key.ToString();
            var prefix = m_name + ".";
            int pos = s.IndexOf(prefix);
            if (pos == 0)
                return s.Substring(prefix.Length);
            return s;
        }

        /// <summary>
        /// Returns the key without its prefix, or null when the key lies outside this set; the
        /// positioning methods use only the null test. For set "ltr", "ltr.Seed" gives "Seed",
        /// while "ltrx.a" gives null because the dot is part of the prefix.
        /// </summary>
        private string KM(Slice key)
        {
            var s = key.ToString();
            var prefix = m_name + ".";
            int pos = s.IndexOf(prefix);
            if (pos == 0)
                return s.Substring(prefix.Length);
            return null;
        }
    }
}
