using System.Collections.Generic;
using System.Linq;

namespace Sync.Common
{
    /// <summary>
    /// A set of byte ranges [From, To), kept sorted and merged; written as "0-16,32-48".
    /// </summary>
    public class XRange
    {
        public struct Item
        {
            public long From;
            public long To;
        }

        private List<Item> m_items = new List<Item>();

        public IEnumerable<Item> Items { get { return m_items; } }

        /// <summary>
        /// Overlapping and touching ranges are merged into one.
        /// </summary>
        public void Add(long from, long to)
        {
            if (from >= to) return;
            var keep = new List<Item>();
            foreach (var it in m_items)
            {
                if (it.To < from || it.From > to)
                    keep.Add(it);
                else
                {
                    from = System.Math.Min(from, it.From);
                    to = System.Math.Max(to, it.To);
                }
            }
            keep.Add(new Item { From = from, To = to });
            m_items = keep.OrderBy(x => x.From).ToList();
        }

        public void Remove(long from, long to)
        {
            var keep = new List<Item>();
            foreach (var it in m_items)
            {
                if (it.To <= from || it.From >= to)
                {
                    keep.Add(it);
                    continue;
                }
                if (it.From < from) keep.Add(new Item { From = it.From, To = from });
                if (it.To > to) keep.Add(new Item { From = to, To = it.To });
            }
            m_items = keep;
        }

        public XRange Clone()
        {
            var r = new XRange();
            r.Copy(this);
            return r;
        }

        public void Copy(XRange src)
        {
            m_items = src.m_items.ToList();
        }

        public override string ToString()
        {
            return string.Join(",", m_items.Select(x => x.From + "-" + x.To));
        }

        public static XRange Parse(string text)
        {
            var r = new XRange();
            foreach (var s in (text ?? "").Split(new[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries))
            {
                var ft = s.Split('-');
                r.Add(long.Parse(ft[0]), long.Parse(ft[1]));
            }
            return r;
        }
    }
}
