// Stand-in for the cloud disk client's part transfer helpers (Nano.Xapi.Netdisk.Api.XUfa): 8 MiB parts, one SHA-1 each.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using Nano.Xapi.Netdisk.Model;

namespace Nano.Xapi.Netdisk.Api
{
    public static class XUfa
    {
        /// <summary>The SHA-1 of no bytes, the hash of an empty file.</summary>
        public static readonly byte[] EMPTY = SHA1.Create().ComputeHash(new byte[0]);

        public delegate int PartReadHandler(int index, int pos, int length, byte[] buffer, int offset);
        public delegate int PartWriteHandler(int index, int pos, int length, byte[] buffer, int offset);
        public delegate void ProgressHandler(int index, int pos);

        public interface IUploadPartDelegate
        {
            int OnReadPart(int index, int pos, int length, byte[] buffer, int offset);
            void OnProgress(int index, int pos);
        }

        public interface IDownloadPartDelegate
        {
            int OnWritePart(int index, int pos, int length, byte[] buffer, int offset);
            void OnProgress(int index, int pos);
        }

        public interface IUfaPartUploader
        {
            void Abort();
        }

        public interface IUfaPartDownloader
        {
            void Abort();
        }

        /// <summary>Bytes From up to To within a part.</summary>
        public struct Range
        {
            public long From;
            public long To;

            public Range(long from, long to)
            {
                From = from;
                To = to;
            }

            public static long Total(IEnumerable<Range> ranges)
            {
                return ranges.Sum(x => x.To - x.From);
            }
        }

        /// <summary>
        /// Reads the content part by part through read and gives each part's SHA-1 and size; an
        /// empty content has no part.
        /// </summary>
        public static List<NdRequestUploadPartInfo> MakeAllParts(long size, int partSize, PartReadHandler read)
        {
            var parts = new List<NdRequestUploadPartInfo>();
            var buffer = new byte[partSize];
            for (int index = 0; (long)index * partSize < size; ++index)
            {
                int length = (int)Math.Min(partSize, size - (long)index * partSize);
                for (int pos = 0; pos < length; )
                {
                    int n = read(index, pos, length - pos, buffer, pos);
                    if (n <= 0) throw new EndOfStreamException();
                    pos += n;
                }
                parts.Add(new NdRequestUploadPartInfo { Sha1 = SHA1.Create().ComputeHash(buffer, 0, length), Size = length });
            }
            return parts;
        }
    }
}
