// Stand-in for Nano's JSON node (Nano.Json.JNode): a value over a Newtonsoft.Json token; its default is Undefined.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Nano.Json
{
    /// <summary>Marks a class whose [JField] fields JNode.Create writes.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct)]
    public class JNodeAttribute : Attribute { }

    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class JFieldAttribute : Attribute { }

    public struct JField
    {
        public string Name;
        public JNode Value;
    }

    public partial struct JNode
    {
        readonly JToken m_token;

        JNode(JToken token) { m_token = token; }

        public static readonly JNode Undefined = default(JNode);
        public static JNode Null { get { return new JNode(JValue.CreateNull()); } }
        public static JNode NewObject() { return new JNode(new JObject()); }
        public static JNode NewArray() { return new JNode(new JArray()); }
        public static JNode Parse(string json)
        {
            var reader = new JsonTextReader(new System.IO.StringReader(json)) { DateParseHandling = DateParseHandling.None };
            return new JNode(JToken.ReadFrom(reader));
        }

        public static JNode Create(object value)
        {
            return new JNode(ToToken(value));
        }

        static JToken ToToken(object value)
        {
            if (value == null) return JValue.CreateNull();
            if (value is JNode) return ((JNode)value).m_token ?? JValue.CreateNull();
            if (value is JToken) return (JToken)value;
            var type = value.GetType();
            bool anonymous = type.Name.Contains("AnonymousType");
            if (!anonymous && !type.IsDefined(typeof(JNodeAttribute), false)) return JToken.FromObject(value);
            var obj = new JObject();
            foreach (var m in type.GetMembers(BindingFlags.Public | BindingFlags.Instance))
            {
                if (m is PropertyInfo && (anonymous || m.IsDefined(typeof(JFieldAttribute), true)))
                    obj[m.Name] = ToToken(((PropertyInfo)m).GetValue(value, null));
                else if (m is FieldInfo && m.IsDefined(typeof(JFieldAttribute), true))
                    obj[m.Name] = ToToken(((FieldInfo)m).GetValue(value));
            }
            return obj;
        }

        JProperty Find(string name)
        {
            var obj = m_token as JObject;
            if (obj == null) return null;
            return obj.Property(name, StringComparison.OrdinalIgnoreCase);
        }

        public JNode this[string name]
        {
            get
            {
                var p = Find(name);
                return p == null ? Undefined : new JNode(p.Value);
            }
            set
            {
                var obj = m_token as JObject;
                if (obj == null) throw new InvalidOperationException("JNode is not an object");
                var p = Find(name);
                var token = ToToken(value);
                if (p != null) p.Value = token; else obj[name] = token;
            }
        }

        public bool IsUndefined { get { return m_token == null; } }
        public bool IsNull { get { return m_token != null && m_token.Type == JTokenType.Null; } }
        public bool IsText { get { return m_token != null && m_token.Type == JTokenType.String; } }
        public bool IsBoolean { get { return m_token != null && m_token.Type == JTokenType.Boolean; } }
        public bool IsInteger { get { return m_token != null && m_token.Type == JTokenType.Integer; } }
        public long IntValue { get { return (long)this; } }
        public bool BoolValue { get { return (bool)this; } }

        public bool TryGet(string name, out JNode value)
        {
            value = this[name];
            return !value.IsUndefined;
        }

        public bool TryAdd(string name, JNode value)
        {
            if (!(m_token is JObject) || Find(name) != null) return false;
            this[name] = value;
            return true;
        }

        public bool Remove(string name)
        {
            var p = Find(name);
            if (p == null) return false;
            p.Remove();
            return true;
        }

        public void Add(JNode value)
        {
            ((JArray)m_token).Add(ToToken(value));
        }

        public IEnumerable<JField> Fields
        {
            get
            {
                var obj = m_token as JObject;
                if (obj == null) return Enumerable.Empty<JField>();
                return obj.Properties().Select(p => new JField { Name = p.Name, Value = new JNode(p.Value) }).ToList();
            }
        }

        public string Dump()
        {
            return m_token == null ? "undefined" : m_token.ToString(Formatting.None);
        }

        public override string ToString()
        {
            return IsText ? (string)m_token : Dump();
        }

        public static bool operator ==(JNode a, string b) { return (a.IsText || a.IsNull) && (string)a == b; }
        public static bool operator !=(JNode a, string b) { return !(a == b); }
        public override bool Equals(object obj) { return obj is JNode && JToken.DeepEquals(m_token, ((JNode)obj).m_token); }
        public override int GetHashCode() { return m_token == null ? 0 : m_token.ToString().GetHashCode(); }

        public static implicit operator JNode(string v) { return new JNode(v == null ? JValue.CreateNull() : new JValue(v)); }
        public static implicit operator JNode(long v) { return new JNode(new JValue(v)); }
        public static implicit operator JNode(int v) { return new JNode(new JValue((long)v)); }
        public static implicit operator JNode(bool v) { return new JNode(new JValue(v)); }

        public static explicit operator string(JNode n) { return n.m_token == null || n.IsNull ? null : (string)n.m_token; }
        public static explicit operator long(JNode n) { return (long)Value(n); }
        public static explicit operator int(JNode n) { return (int)Value(n); }
        public static explicit operator bool(JNode n) { return (bool)Value(n); }

        static JToken Value(JNode n)
        {
            if (n.m_token == null || n.IsNull) throw new InvalidCastException("JNode has no value");
            return n.m_token;
        }
    }
}

namespace Nano.Json.Ext
{
    public static class JExtention
    {
        public static string Dump(JNode node)
        {
            return node.Dump();
        }
    }
}
