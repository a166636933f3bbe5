/*
 * Reflection helpers for parsing enums, copying values from one object onto another by member
 * name, and reading instance or static properties. A missing property yields either a default or a
 * failed Guard check.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Sync.Common
{
    public static class XReflex
    {
        /// <summary>
        /// Returns def when the text parses to no value of TEnum; numeric strings also parse.
        /// </summary>
        public static TEnum GetEnum<TEnum>(string value, TEnum def = default(TEnum)) where TEnum : struct
        {
            TEnum e;
            if (Enum.TryParse<TEnum>(value, out e))
                return e;
            return def;
        }

        /// <summary>
        /// Reads every public property of v and writes it into the public field of the same name on
        /// o, so the source exposes properties while the target exposes fields. A missing target
        /// field fails the check in SetValue.
        /// </summary>
        public static void SetupValue(object o, object v, bool checkType = true)
        {
            Type tTo, tFrom;

            tTo = o.GetType();
            tFrom = v.GetType();

            var vps = tFrom.GetProperties();
            foreach (var vflds in vps)
            {
                object value = vflds.GetValue(v, null);
                SetValue(o, tTo, vflds.Name, value, checkType);
            }
        }

        public static void SetupValue(object o, object v, Dictionary<string, bool> excepts)
        {
            Type tTo, tFrom;

            tTo = o.GetType();
            tFrom = v.GetType();

            var vps = tFrom.GetProperties();
            foreach (var vflds in vps)
            {
                object value = vflds.GetValue(v, null);
                // Any source property whose name is a key in excepts fails the check and stops the
                // copy; the dictionary's bool values are not consulted.
                Guard.Verify(!excepts.ContainsKey(vflds.Name),
                    "LERR_FIELD_TYPE_NOT_MATCHED", "{0}.{1} Should not be set to {1}", 
                    tTo.FullName, vflds.Name, v);
                SetValue(o, tTo, vflds.Name, value, true);
            }
        }

        public static void SetValue(object o, Type t, string name, object v, bool checkType = true)
        {
            // Only public fields are found by this lookup, so a private or misspelt name fails the
            // check below.
            FieldInfo fi = t.GetField(name);
            Guard.Verify(fi != null, "ERROR_INTERNAL_ERROR", "SetValue");
            // A null value skips the type check and is assigned as is.
            if(v!=null & checkType)
                Guard.Verify(fi.FieldType.IsInstanceOfType(v),
                    "LERR_FIELD_TYPE_NOT_MATCHED", "{0}.{1} cannot setted to {2}", 
                    t.FullName, name, v);
            fi.SetValue(o, v);
        }

        public static object GetPropertyValue(object o, Type t, string name, object def)
        {
            PropertyInfo pinfo = t.GetProperty(name);
            return (pinfo == null) ? def : pinfo.GetValue(o, null);
        }

        public static object GetPropertyValue(object o, Type t, string name)
        {
            PropertyInfo pinfo = t.GetProperty(name);
            Guard.Verify(pinfo != null, "ERROR_INTERNAL_ERROR");
            return pinfo.GetValue(o, null);
        }

        public static T GetPropertyValue<T>(object o, string name, T def = default(T))
        {
            return (T)GetPropertyValue(o, o.GetType(), name, def);
        }

        public static T GetPropertyValue<T>(object o, string name)
        {
            return (T)GetPropertyValue(o, o.GetType(), name);
        }

        /// <summary>
        /// Non-public static properties are searched too; a missing one yields def.
        /// </summary>
        public static object GetStaticPropertyValue(Type t, string name, object def)
        {
            BindingFlags flags = BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
            PropertyInfo pinfo = t.GetProperty(name, flags);

            return (pinfo == null) ? def : pinfo.GetValue(null, null);
        }

        public static TValue GetStaticPropertyValue<TType, TValue>(string name, TValue def = default(TValue))
        {
            return (TValue)GetStaticPropertyValue(typeof(TType), name, def);
        }
    }
}
