/*
 * XSchema pairs protocol text with a numeric id, written "protocol:id". XUri pairs a schema with a
 * path that must start with '/', written as the two joined, such as "disk:5/a/b", and Parse reads
 * what ToString writes. The parent, child and same checks need equal schemas and then defer to
 * XPath, which ignores case in the path. The default values serve as Unknown and print as ":0",
 * which XUri.Parse turns back into XUri.Unknown.
 */
using System;

namespace Sync.Common
{
	public struct XSchema
	{
		public long Id { get; private set; }
		public string Protocol { get; private set; }

		public XSchema(string protocol, long id)
		{
			Id = id;
			Protocol = protocol;
		}

		public static XSchema Parse(string schema)
		{
			// Exactly one ':' is allowed; an id that is not a number makes Int64.Parse throw.
			string[] ss = schema.Split(':');
			G.Verify(ss.Length == 2, XStat.LERR_INVALID_SCHEMA);
			string protocol = ss[0];
			long id = Int64.Parse(ss[1]);
			return new XSchema(protocol, id);
		}

		public override string ToString()
		{
			return string.Format("{0}:{1}", Protocol, Id);
		}

		public string ToLowerString()
		{
			return ToString().ToLowerInvariant();
		}

		public static bool operator == (XSchema a, XSchema b)
		{
			if (object.ReferenceEquals(a, b))
			{
				return true;
			}

			if (((object)a == null) || ((object)b == null))
			{
				return false;
			}

			// Equality is ordinal on Protocol, so "Disk:5" and "disk:5" differ.
			return (a.Protocol == b.Protocol) && (a.Id == b.Id);
		}

		public static bool operator != (XSchema a, XSchema b)
		{
			return !(a == b);
		}

		public override bool Equals(object obj)
		{
			if (obj == null || !(obj is XSchema)) return false;
			XSchema other = (XSchema)obj;
			return other.Id == this.Id && other.Protocol == this.Protocol;
		}

		public override int GetHashCode()
		{
			return Tuple.Create<long, string>(Id, Protocol).GetHashCode();
		}

		/// <summary>
		/// Null protocol and id 0.
		/// </summary>
		public static readonly XSchema Unknown = new XSchema();
	}

	public struct XUri
	{
		public XSchema Schema { get; private set; }
		public string Path { get; private set; }

		public string Protocol
		{
			get
			{
				return Schema.Protocol;
			}
		}

		public long Id
		{
			get { return Schema.Id; }
		}


		#region construct function

		/// <summary>
		/// Skips the path check; Create is the checked route.
		/// </summary>
		internal XUri(XSchema schema, string path)
		{
			Schema = schema;
			Path = path;
		}

		#endregion

		public XUri GetParent()
		{
			// "/" has no parent; "/a/b" gives "/a".
			if (Path == "/")
				return Unknown;

			string pp = XPath.GetDirectory(Path);
			return new XUri(Schema, pp);
		}

		public XUri Full(string sub)
		{
			// "disk:5/a" with "./b" gives "disk:5/a/b"; the result passes through Create's check.
			string pp = XPath.FullPath(Path, sub);
			return Create(Schema, pp);
		}

		public bool IsParentOf(XUri uri)
		{
			if (uri.Schema != this.Schema)
				return false;
			return XPath.IsParentOf(this.Path, uri.Path);
		}

		public bool IsChildOf(XUri uri)
		{
			if (uri.Schema != this.Schema)
				return false;
			return XPath.IsParentOf(uri.Path, this.Path);
		}

		/// <summary>
		/// Case-insensitive on the path, unlike ==, which compares paths exactly.
		/// </summary>
		public bool IsSame(XUri uri)
		{
			if (uri.Schema != this.Schema)
				return false;
			return XPath.IsSame(this.Path, uri.Path);
		}

		#region creator methods

		public static XUri Create(string protocol, long id, string path)
		{
			XSchema schema = new XSchema(protocol, id);
			return Create(schema, path);
		}

		public static XUri Create(XSchema schema, string path)
		{
			G.Verify(path != null && path.Length > 0 && path[0] == '/', XStat.LERR_INVALID_URI, "Wrong path Format");
			return new XUri(schema, path);
		}

		public static XUri Parse(string uri, char sep = '/')
		{
			int sepIndex = uri.IndexOf(sep);
			if (sepIndex < 0)
			{
				// Without a separator, only ":0" is accepted.
				if (uri == ":0") return XUri.Unknown;
				G.Verify(sepIndex >= 0, XStat.LERR_INVALID_URI, "uri : {0}", uri);
			}

			string scheme = uri.Substring(0, sepIndex);
			XSchema sch = XSchema.Parse(scheme);
			// The path keeps its leading separator, so "disk:5/a/b" gives path "/a/b".
			// Any other separator is dropped, so "disk:5|/a/b" with '|' also gives "/a/b".
			string path = sep == '/' ? uri.Substring(sepIndex) : uri.Substring(sepIndex + 1);
			return Create(sch, path);
		}

		#endregion

		public override string ToString()
		{
			// The schema prints through its own ToString, so schema "disk:5" with path "/a" gives
			// "disk:5/a".
			return string.Format("{0}{1}", Schema, Path);
		}

		public string ToLowerString()
		{
			return ToString().ToLowerInvariant();
		}

		public static bool operator == (XUri a, XUri b)
		{
			if (object.ReferenceEquals(a, b))
			{
				return true;
			}

			if (((object)a == null) || ((object)b == null))
			{
				return false;
			}

			return (a.Schema == b.Schema) && (a.Path == b.Path);
		}

		public static bool operator != (XUri a, XUri b)
		{
			return !(a == b);
		}

		public override bool Equals(object obj)
		{
			if (obj == null || !(obj is XUri)) return false;
			XUri other = (XUri)obj;
			return other.Schema == this.Schema && other.Path == this.Path;
		}

		public override int GetHashCode()
		{
			return Tuple.Create<XSchema, string>(Schema, Path).GetHashCode();
		}

		public static readonly XUri Unknown = new XUri();
	}
}
