using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using Nano.Ext.Logs;
using Xunit;

namespace Sync.Common.Tests
{
    public class CommonTests
    {
        [Fact]
        public void FileLoggerAppendsAndKeepsTheNewestHalfPastTheLimit()
        {
            var dir = Path.Combine(Path.GetTempPath(), "sync-log-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            Log.SetLogger(new FileLogger(dir));
            Log.e("first {0}", 1);
            Log.e("second");
            var lines = File.ReadAllLines(Path.Combine(dir, "error.txt"));
            Assert.Equal(2, lines.Length);
            Assert.EndsWith(": first 1", lines[0]);

            var big = Path.Combine(dir, "warning.txt");
            var head = new string('a', 4 * 1048576);
            var tail = new string('b', 4 * 1048576 + 10);
            File.WriteAllText(big, head + tail);
            Log.w("last");
            var text = File.ReadAllText(big);
            Assert.True(text.Length < 4 * 1048576 + 100);
            Assert.StartsWith("bbbb", text);
            Assert.EndsWith(": last" + Environment.NewLine, text);
        }

        [Fact]
        public void UriAndPathGiveWhatTheirCallersRelyOn()
        {
            var uri = XUri.Parse("disk:5/a/b");
            Assert.Equal("disk", uri.Protocol);
            Assert.Equal(5, uri.Id);
            Assert.Equal("/a/b", uri.Path);
            Assert.Equal("disk:5/a", uri.GetParent().ToString());
            Assert.Equal("disk:5/a/b/c", uri.Full("./c").ToString());
            Assert.True(uri.GetParent().IsParentOf(uri));
            Assert.False(XUri.Parse("disk:5/a").IsParentOf(XUri.Parse("disk:5/ab")));
            Assert.Equal(XUri.Unknown, XUri.Parse(":0"));
            Assert.Throws<Nano.Ext.Error.XError>(() => XUri.Parse("disk:5"));

            Assert.Equal("b/c", XPath.SubPath("/a/b/c", "/a"));
            Assert.Null(XPath.SubPath("/x/b", "/a"));
            Assert.True(XPath.IsParentOf("/A", "/a/b"));
            Assert.False(XPath.IsParentOf("/a", "/a"));
            Assert.True(XPath.IsParentOf("/a/", "/a/b"));
        }

        [Fact]
        public void StorHashesOnePartAsIsAndSeveralPartsFolded()
        {
            var data = BufferKitData(10);
            var one = XStor.Calc(new MemoryStream(data), 16, new byte[20], null);
            var sha1 = SHA1.Create();
            Assert.Equal(sha1.ComputeHash(data).Concat(new byte[] { 0, 0, 0, 10 }), one);

            var several = XStor.Calc(new MemoryStream(BufferKitData(40)), 16, new byte[20], null);
            Assert.Equal(27, several.Length);
            Assert.Equal(new byte[] { 0, 0, 0, 0, 0, 0, 40 }, several.Skip(20));

            var empty = XStor.Calc(new MemoryStream(), 16, Enumerable.Repeat((byte)7, 20).ToArray(), null);
            Assert.Equal(Enumerable.Repeat((byte)7, 20).Concat(new byte[4]), empty);
        }

        static byte[] BufferKitData(int size)
        {
            return Enumerable.Range(0, size).Select(i => (byte)i).ToArray();
        }

        [Fact]
        public void RangeMergesSplitsAndReadsBackItsText()
        {
            var r = new XRange();
            r.Add(16, 24);
            r.Add(0, 8);
            r.Add(8, 10);
            r.Add(20, 30);
            Assert.Equal("0-10,16-30", r.ToString());

            var full = new XRange();
            full.Add(0, 40);
            foreach (var it in r.Items)
                full.Remove(it.From, it.To);
            Assert.Equal("10-16,30-40", full.ToString());

            var copy = XRange.Parse(r.ToString());
            Assert.Equal(r.Items, copy.Items);
            var clone = copy.Clone();
            copy.Remove(0, 100);
            Assert.Empty(copy.Items);
            Assert.Equal("0-10,16-30", clone.ToString());
            Assert.Empty(XRange.Parse("").Items);
        }
    }
}
