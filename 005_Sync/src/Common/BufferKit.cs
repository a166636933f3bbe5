/*
 * Builds and checks deterministic test byte patterns and provides hashing and collection helpers.
 * XBufferKit fills buffers and streams with a sequence that starts at a seed byte and increases by
 * one per byte, wrapping from 255 to 0. It then verifies that pattern or hashes it with SHA-1.
 * XCollectionKit maps sequences through a function, and XCrypt hashes streams, byte arrays and
 * UTF-8 strings with SHA-1 and encodes the digest as standard or URL-safe Base64.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Security.Cryptography;

namespace Sync.Common
{
	public class XBufferKit
	{
		/// <summary>
		/// Writes size bytes starting at off as seed, seed+1, and so on, with byte wrap-around, and
		/// returns the next seed so a following call continues the sequence. For example, seed 254
		/// and size 3 write 254, 255, 0 and return 1.
		/// </summary>
		public static byte MakeData(byte[] data, int off, int size, byte seed)
		{
			for (int i = 0; i < size; i++) {
				data [off + i] = seed;
				seed++;
			}
			return seed;
		}
		public static byte[] MakeData(int size, byte seed)
		{
			var data = new byte[size];
			MakeData ( data, 0, size, seed);
			return data;
		}
		public static int ReadData(long pos , int length, byte[] buffer, int offset, byte seed)
		{
			// The pattern value at absolute position pos is seed + pos modulo 256, so a read at
			// any position matches what MakeData produces from position 0. For example, seed 10
			// and pos 300 give (10 + 300) mod 256 = 54 as the first byte.
			seed = (byte)((ulong)seed + (ulong)pos);
			for (int i = 0; i < length; i++) {
				var n = i + offset;
				Debug.Assert ( n < buffer.Length && n>= 0 );
				buffer [ n] = seed;
				seed++;
			}
			return length;
		}
		/// <summary>
		/// Seeks the stream to pos and writes the same position-based pattern one byte at a time,
		/// so the stream must be seekable and writable.
		/// </summary>
		public static int WriteData(long pos, int length, Stream s, int offset, byte seed)
		{
			seed = (byte)((ulong)seed + (ulong)pos);
			s.Seek ( pos, SeekOrigin.Begin);
			for (int i = 0; i < length; i++) {
				s.WriteByte ( seed ) ;
				seed++;
			}
			return length;
		}
		/// <summary>
		/// The digest covers exactly the size-byte pattern from seed, so it can be compared with
		/// the hash of data produced by MakeData.
		/// </summary>
		public static byte[] CalcSha1(int size, byte seed)
		{
			using (var sha1 = System.Security.Cryptography.SHA1.Create ()) {
				var data = XBufferKit.MakeData ( size, seed );
				return sha1.ComputeHash (data, 0, size);
			}
		}
		public static string CalcSha1String(int size, byte seed)
		{
			var Data = CalcSha1 ( size, seed );
			return System.Convert.ToBase64String (Data, 0, Data.Length);
		}
		/// <summary>
		/// A count of 0 returns true, and indexes past either array throw instead of returning
		/// false.
		/// </summary>
		public static bool ArrayEquals(byte[] expected, int expectedOffset, byte[] actual, int actualOffset, int count)
		{
			for (int i = 0; i < count; i++)
				if (expected [expectedOffset + i] != actual [actualOffset + i])
					return false;
			return true;
		}
		/// <summary>
		/// Reads the whole stream from its start with one Read call and throws IOException if that
		/// call returns fewer bytes than Length.
		/// </summary>
		public static byte[] ReadData(System.IO.Stream stream)
		{
			if (stream.Length > int.MaxValue)
				throw new IndexOutOfRangeException ();
			byte[] data = new byte[stream.Length];
			stream.Seek (0, System.IO.SeekOrigin.Begin);
			if (stream.Read (data, 0, data.Length) != data.Length)
				throw new System.IO.IOException ("Read failed");
			return data;
		}
		public static bool VerifyData(System.IO.Stream stream, int size, byte seed)
		{
			// A length mismatch returns false before anything is read.
			if (stream.Length != size)
				return false;

			byte[] data = ReadData ( stream );

			return VerifyData (data, 0, size, seed);
		}
		/// <summary>
		/// The first byte must equal seed, and each following byte must be one more, modulo 256.
		/// </summary>
		public static bool VerifyData(byte[] data, int offset, int size, byte seed)
		{
			for (int i = 0; i < size; i++) {
				if (data [offset + i] != seed)
					return false;
				seed++;
			}
			return true;
		}
	}

	/// <summary>
	/// Transform is lazy and runs make only while the result is enumerated. ToList runs make at
	/// once and turns a null source into an empty list.
	/// </summary>
	public static class XCollectionKit
	{
		public static IEnumerable<TResult> Transform<TItem, TResult>( 
			this IEnumerable<TItem> its, Func<TItem, TResult> make ) 
		{
			foreach (var it in its) 
				yield return make ( it ) ;
		}
		public static List<TResult> ToList<TItem, TResult>(this IEnumerable<TItem> src, 
			Func<TItem, TResult> make )
		{
			var lst = new List<TResult> ();
			if (src == null) return lst;

			foreach (var it in src) {
				lst.Add ( make ( it ) );
			}
			return lst;
		}
	}
	/// <summary>
	/// Overloads without a SHA1 argument create and dispose their own instance, while overloads
	/// that take one use the caller's instance and leave it open.
	/// </summary>
	public static class XCrypt
	{
		public static SHA1 CreateSHA1()
		{
			return System.Security.Cryptography.SHA1.Create ();
		}

		/// <summary>
		/// ComputeHash reads from the stream's current position to its end.
		/// </summary>
		public static byte[] ToSha1(this Stream stream)
		{
			using (var s = SHA1.Create ())
				return s.ComputeHash (stream);
		}
		public static byte[] ToSha1( this Stream stream, SHA1 sha1 )
		{
			return sha1.ComputeHash (stream);
		}
		public static string ToBase64Sha1(this Stream stream)
		{
			var hash = ToSha1 (stream);
			return Convert.ToBase64String (hash);
		}
		public static string ToBase64Sha1(this Stream stream, SHA1 sha1)
		{
			var hash = ToSha1(stream, sha1);
			return Convert.ToBase64String (hash);
		}
		public static string ToURLBase64Sha1(this Stream stream)
		{
			var hash = ToSha1 (stream);
			return ToUrlBase64 ( hash );
		}

		public static string ToURLBase64Sha1(this Stream stream, SHA1 sha1)
		{
			var hash = ToSha1 (stream, sha1);
			return ToUrlBase64 ( hash );
		}

		public static byte[] ToSha1(this byte[] data)
		{
			using (var s = SHA1.Create ())
				return s.ComputeHash ( data, 0, data.Length );
		}
		public static byte[] ToSha1( this byte[] data, SHA1 sha1 )
		{
			return sha1.ComputeHash (data, 0, data.Length);
		}
		public static string ToBase64Sha1(this byte[] data)
		{
			var hash = ToSha1 (data);
			return Convert.ToBase64String (hash);
		}
		public static string ToURLBase64Sha1(this byte[] data)
		{
			var hash = ToSha1 (data);
			return ToUrlBase64 ( hash );
		}

		public static byte[] ToSha1( this string str)
		{
			using (var s = CreateSHA1 ())
				return ToSha1 (str, s);
		}
		public static byte[] ToSha1( this string str, SHA1 sha1)
		{
			// Strings are hashed as their UTF-8 bytes, so equal text always gives the same digest.
			var data = System.Text.Encoding.UTF8.GetBytes(str);
			return sha1.ComputeHash ( data, 0, data.Length );
		}
		public static string ToBase64Sha1( this string str )
		{
			var data = ToSha1 ( str );
			return System.Convert.ToBase64String ( data );
		}
		public static string ToUrlBase64Sha1( this string str )
		{
			var data = ToSha1 ( str );
			return ToUrlBase64 ( data );
		}
		/// <summary>
		/// Makes Base64 URL-safe: '+' becomes '-', '/' becomes '_', and trailing '=' padding is
		/// dropped. For example, "ab+/==" becomes "ab-_".
		/// </summary>
		public static string ToSafeUrlPart( this string str )
		{
			return str.Replace ( '+', '-' )
				.Replace ( '/', '_' )
				.TrimEnd ( '=' );
		}
		public static string ToUrlBase64( this byte[] data )
		{
			var b64 = Convert.ToBase64String ( data );
			return ToSafeUrlPart ( b64 ) ;
		}
	}
}
