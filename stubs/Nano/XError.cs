// Stand-in for Nano's error type (Nano.Ext.Error.XError): an exception that carries a status code.
using System;

namespace Nano.Ext.Error
{
    public class XError : Exception
    {
        public string Stat { get; private set; }

        public XError(string stat, string message = "", Exception inner = null)
            : base(string.IsNullOrEmpty(message) ? stat : message, inner)
        {
            Stat = stat;
        }

        public static bool Succeed(string stat)
        {
            return stat == "OK";
        }

        public static void Throw(string stat, string msg)
        {
            throw new XError(stat, msg);
        }
    }
}
