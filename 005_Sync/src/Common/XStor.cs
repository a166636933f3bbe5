/*
 * Computes a content hash in chunks of partSize bytes, where each chunk contributes its SHA-1
 * followed by its length bytes. With one chunk, that entry is returned as is. With several chunks,
 * the result is the SHA-1 of all the entries plus the total length bytes after the first byte.
 * Zero-length data uses the caller's empty bytes in place of a chunk hash. All reads go through a
 * ReadFileDelegate, so files, streams and generated data share one path.
 */
using System;
using System.Linq;
using System.Security.Cryptography;
using System.IO;

namespace Sync.Common
{
	public static class XStor
	{
		public delegate int ReadFileDelegate(byte[] buffer, int offset, int count);

		public static byte[] Calc(string filename, int partSize, byte[] empty, Action verify)
		{
			// Sharing read, write and delete lets other processes keep using the file while it is
			// hashed.
			using (FileStream fstm = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read | FileShare.Write | FileShare.Delete))
			{
				return Calc(fstm, partSize, empty, verify);
			}
		}

		public static byte[] Calc(Stream stream, int partSize, byte[] empty, Action verify)
		{
			ReadFileDelegate ondelegate = delegate(byte[] b, int o, int c)
			{
				// verify runs before every read, so an exception from it stops hashing partway
				// through.
				if (verify != null) verify();
				return stream.Read(b, o, c);
			};
			return XStor.Calc(stream.Length, partSize, ondelegate, empty);
		}

		/// <summary>
		/// Hashes generated data of the given length instead of a file; pos advances by every
		/// returned count.
		/// </summary>
		public static byte[] Calc(byte seed, int length, int partSize, byte[] empty)
		{
			int pos = 0;
			ReadFileDelegate ondelegate = delegate(byte[] b, int o, int c)
			{
				// The fill byte is (seed + pos) cut to a byte, so seed 250 at pos 10 gives 4.
				int n = Math.Min(c, length - pos);
				if (n <= 0) return 0;
				XBufferKit.MakeData(b, o, n, (byte)(seed + pos));
				pos += n;
				return n;
			};
			return XStor.Calc(length, partSize, ondelegate, empty);
		}

		public static byte[] Calc(long length, int partSize, ReadFileDelegate onRead, byte[] empty)
		{
			byte[] buffer = new byte[partSize];
			using (SHA1 sha1 = XCrypt.CreateSHA1())

			using (MemoryStream ms = new MemoryStream())
			{
				int hashCount = XStor.CalcHash(ms, length, partSize, onRead, empty);
				// If partSize is 4 MB and every read fills the buffer, 8 MB of data gives
				// hashCount 2, and the two entries are hashed into one SHA-1 here.
				if (hashCount > 1)
				{
					byte[] dataHash = sha1.ComputeHash(ms);
					ms.SetLength(0L);
					ms.Write(dataHash, 0, dataHash.Length);

					byte[] lengthArray = XMath.ToByteArray(length, true);
					// The first byte of the length array is left out.
					ms.Write(lengthArray, 1, lengthArray.Length - 1);

					ms.Seek(0L, SeekOrigin.Begin);
				}
				return ms.ToArray();
			}
		}

		private static int CalcHash(Stream hash, long length, int partSize, ReadFileDelegate onRead, byte[] empty)
		{
			int hashCount = 0; //item count of content.hash

			byte[] buffer = new byte[partSize];
			using (SHA1 sha1 = XCrypt.CreateSHA1())
			while (true)
			{
				// The chunk count follows the read results, not length. A read returning fewer
				// bytes ends its chunk early, and reading stops at the first 0.
				int cc = onRead(buffer, 0, partSize);
				if (cc == 0)
				{
					break;
				}

				hashCount++;
				byte[] hashItem = sha1.ComputeHash(buffer, 0, cc);
				hash.Write(hashItem, 0, hashItem.Length);

				byte[] lengthItem = XMath.ToByteArray(cc, true);
				hash.Write(lengthItem, 0, lengthItem.Length);
			}

			// Only empty data writes this entry; with hashCount 1, the caller returns it
			// unchanged.
			if (length == 0L) //if file is empty 
			{
				hashCount = 1;
				hash.Write(empty, 0, empty.Length);

				byte[] lengthItem = XMath.ToByteArray(0, true);
				hash.Write(lengthItem, 0, lengthItem.Length);
			}

			// The stream is rewound so that ComputeHash in Calc reads the entries from the start.
			hash.Seek(0L, SeekOrigin.Begin);

			return hashCount;
		}

	}
}
