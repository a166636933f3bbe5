/*
 * Provides test checks built on Debug.Assert. A failed check reports through the debug assertion
 * mechanism, and the calls are removed when DEBUG is not defined. Most checks come in three forms:
 * a format string with arguments, a plain message, or no message. The Verify methods run an action
 * that is expected to throw and then check what was caught.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Diagnostics;
using Nano.Ext.Error;
using Nano.Ext.Base.Buffers;

namespace Sync.Common.Test
{
    public class Assert
    {
        /// <summary>
        /// Calls the action with default(T), which is null for reference types, and expects it to
        /// throw. If the action returns, Fail is called. Because the catch takes every exception,
        /// one that is not a T is caught and then trips the assertion.
        /// </summary>
        public static void VerifyExcept<T>(Action<T> action)
        {
            try
            {
                action(default(T));
                Fail();
            }
            catch (Exception e)
            {
                Debug.Assert(e is T);
            }
        }

        /// <summary>
        /// Passes data to the action and expects an XError whose Stat equals stat. Exceptions that
        /// are not XError are not caught and reach the caller.
        /// </summary>
        public static void VerifyXError(string stat, Action<object> action, object data = null)
        {
            try
            {
                action(data);
                Fail();
            }
            catch (XError e)
            {
                Debug.Assert(e.Stat == stat);
            }
        }

        /// <summary>
        /// Works like the overload above but also requires the caught error to be a T. The action
        /// receives default(T), which is null because T is a class.
        /// </summary>
        public static void VerifyXError<T>(string stat, Action<T> action)
            where T : XError
        {
            try
            {
                action(default(T));
                Fail();
            }
            catch (XError e)
            {
                Debug.Assert(e is T);
                Debug.Assert(e.Stat == stat);
            }
        }

        #region Container.ContainsKey

        /// <summary>
        /// When lowerCase is true, the key is lowered with the invariant culture before lookup.
        /// This matches dictionaries that store lowercased keys, as TestModule and TestResource do.
        /// For example, key "Def" with lowerCase true looks up "def".
        /// </summary>
        public static void ContainsKey<T>(IDictionary<string, T> dict, string key, bool lowerCase, string message, params object[] args)
        {
            // args fill the placeholders in message before it is passed on.
            Debug.Assert(dict.ContainsKey(lowerCase ? key.ToLowerInvariant() : key), string.Format(message, args));
        }

        public static void ContainsKey<T>(IDictionary<string, T> dict, string key, bool lowerCase, string message)
        {
            Debug.Assert(dict.ContainsKey(lowerCase ? key.ToLowerInvariant() : key), message);
        }

        public static void ContainsKey<T>(IDictionary<string, T> dict, string key, bool lowerCase)
        {
            Debug.Assert(dict.ContainsKey(lowerCase ? key.ToLowerInvariant() : key));
        }

        /// <summary>
        /// This is the negated form: it passes when the key, lowered or not according to lowerCase,
        /// is absent.
        /// </summary>
        public static void NotContainsKey<T>(IDictionary<string, T> dict, string key, bool lowerCase, string message, params object[] args)
        {
            Debug.Assert(!dict.ContainsKey(lowerCase ? key.ToLowerInvariant() : key), string.Format(message, args));
        }

        public static void NotContainsKey<T>(IDictionary<string, T> dict, string key, bool lowerCase, string message)
        {
            Debug.Assert(!dict.ContainsKey(lowerCase ? key.ToLowerInvariant() : key), message);
        }

        public static void NotContainsKey<T>(IDictionary<string, T> dict, string key, bool lowerCase)
        {
            Debug.Assert(!dict.ContainsKey(lowerCase ? key.ToLowerInvariant() : key));
        }

        /// <summary>
        /// These generic-key forms leave the key unchanged and rely on the dictionary's own
        /// comparer.
        /// </summary>
        public static void ContainsKey<TKey, TValue>(IDictionary<TKey, TValue> dict, TKey key, string message, params object[] args)
        {
            Debug.Assert(dict.ContainsKey(key), string.Format(message, args));
        }

        public static void ContainsKey<TKey, TValue>(IDictionary<TKey, TValue> dict, TKey key, string message)
        {
            Debug.Assert(dict.ContainsKey(key), message);
        }

        public static void ContainsKey<TKey, TValue>(IDictionary<TKey, TValue> dict, TKey key)
        {
            Debug.Assert(dict.ContainsKey(key));
        }

        /// <summary>
        /// Passes when the dictionary's comparer finds no matching key.
        /// </summary>
        public static void NotContainsKey<TKey, TValue>(IDictionary<TKey, TValue> dict, TKey key, string message, params object[] args)
        {
            Debug.Assert(!dict.ContainsKey(key), string.Format(message, args));
        }

        public static void NotContainsKey<TKey, TValue>(IDictionary<TKey, TValue> dict, TKey key, string message)
        {
            Debug.Assert(!dict.ContainsKey(key), message);
        }

        public static void NotContainsKey<TKey, TValue>(IDictionary<TKey, TValue> dict, TKey key)
        {
            Debug.Assert(!dict.ContainsKey(key));
        }

        #endregion
        #region Buffer.ArrayEquals

        /// <summary>
        /// Compares count bytes of expected, starting at expectedOffset, with actual, starting at
        /// actualOffset, using XBufferKit.ArrayEquals.
        /// </summary>
        public static void ArrayEquals(byte[] expected, int expectedOffset, byte[] actual, int actualOffset, int count, string message, params object[] args)
        {
            Debug.Assert(XBufferKit.ArrayEquals(expected, expectedOffset, actual, actualOffset, count), string.Format(message, args));
        }

        public static void ArrayEquals(byte[] expected, int expectedOffset, byte[] actual, int actualOffset, int count, string message)
        {
            Debug.Assert(XBufferKit.ArrayEquals(expected, expectedOffset, actual, actualOffset, count), message);
        }

        public static void ArrayEquals(byte[] expected, int expectedOffset, byte[] actual, int actualOffset, int count)
        {
            Debug.Assert(XBufferKit.ArrayEquals(expected, expectedOffset, actual, actualOffset, count));
        }

        #endregion
        #region Buffer.VerifyData

        /// <summary>
        /// Asserts that XBufferKit.VerifyData accepts size bytes read from the stream for the given
        /// seed.
        /// </summary>
        public static void VerifyData(Stream stream, int size, byte seed, string message, params object[] args)
        {
            Debug.Assert(XBufferKit.VerifyData(stream, size, seed), string.Format(message, args));
        }

        public static void VerifyData(Stream stream, int size, byte seed, string message)
        {
            Debug.Assert(XBufferKit.VerifyData(stream, size, seed), message);
        }

        public static void VerifyData(Stream stream, int size, byte seed)
        {
            Debug.Assert(XBufferKit.VerifyData(stream, size, seed));
        }

        /// <summary>
        /// Runs the same check over the byte array, starting at offset, instead of a stream.
        /// </summary>
        public static void VerifyData(byte[] data, int offset, int size, byte seed, string message, params object[] args)
        {
            Debug.Assert(XBufferKit.VerifyData(data, offset, size, seed), string.Format(message, args));
        }

        public static void VerifyData(byte[] data, int offset, int size, byte seed, string message)
        {
            Debug.Assert(XBufferKit.VerifyData(data, offset, size, seed), message);
        }

        public static void VerifyData(byte[] data, int offset, int size, byte seed)
        {
            Debug.Assert(XBufferKit.VerifyData(data, offset, size, seed));
        }

        #endregion

        #region String.AreEqual

        /// <summary>
        /// Uses string.Compare, so two nulls count as equal and null never equals a non-null
        /// string. For example, "abc" and "ABC" pass with ignoreCase true and fail with false.
        /// </summary>
        public static void AreEqual(string expected, string actual, bool ignoreCase, string message, params object[] args)
        {
            Debug.Assert(string.Compare(expected, actual, ignoreCase) == 0, string.Format(message, args));
        }

        public static void AreEqual(string expected, string actual, bool ignoreCase, string message)
        {
            Debug.Assert(string.Compare(expected, actual, ignoreCase) == 0, message);
        }

        public static void AreEqual(string expected, string actual, bool ignoreCase)
        {
            Debug.Assert(string.Compare(expected, actual, ignoreCase) == 0);
        }

        /// <summary>
        /// The comparison here is always case-sensitive.
        /// </summary>
        public static void AreEqual(string expected, string actual)
        {
            Debug.Assert(string.Compare(expected, actual, false) == 0);
        }

        #endregion
        #region String.AreNotEqual

        /// <summary>
        /// Passes when the strings differ under the chosen case rule.
        /// </summary>
        public static void AreNotEqual(string expected, string actual, bool ignoreCase, string message, params object[] args)
        {
            Debug.Assert(string.Compare(expected, actual, ignoreCase) != 0, string.Format(message, args));
        }

        public static void AreNotEqual(string expected, string actual, bool ignoreCase, string message)
        {
            Debug.Assert(string.Compare(expected, actual, ignoreCase) != 0, message);
        }

        public static void AreNotEqual(string expected, string actual, bool ignoreCase)
        {
            Debug.Assert(string.Compare(expected, actual, ignoreCase) != 0);
        }

        #endregion
        #region Bool.IsTrue

        /// <summary>
        /// The message is formatted before the assertion runs. The format cost is paid on every
        /// call, and a malformed format string throws even when the condition holds.
        /// </summary>
        public static void IsTrue(bool conditions, string message, params object[] args)
        {
            Debug.Assert(conditions, string.Format(message, args));
        }

        public static void IsTrue(bool conditions, string message)
        {
            Debug.Assert(conditions, message);
        }

        public static void IsTrue(bool conditions)
        {
            Debug.Assert(conditions);
        }

        #endregion
        #region Bool.IsFalse

        /// <summary>
        /// Passes when the condition is false.
        /// </summary>
        public static void IsFalse(bool conditions, string message, params object[] args)
        {
            Debug.Assert(!conditions, string.Format(message, args));
        }

        public static void IsFalse(bool conditions, string message)
        {
            Debug.Assert(!conditions, message);
        }

        public static void IsFalse(bool conditions)
        {
            Debug.Assert(!conditions);
        }

        #endregion
        #region Bool.IsNull

        /// <summary>
        /// Only a null reference passes.
        /// </summary>
        public static void IsNull(object value, string message, params object[] args)
        {
            Debug.Assert(value == null, string.Format(message, args));
        }

        public static void IsNull(object value, string message)
        {
            Debug.Assert(value == null, message);
        }

        public static void IsNull(object value)
        {
            Debug.Assert(value == null);
        }

        #endregion
        #region Bool.IsNotNull

        /// <summary>
        /// Any non-null reference passes.
        /// </summary>
        public static void IsNotNull(object value, string message, params object[] args)
        {
            Debug.Assert(value != null, string.Format(message, args));
        }

        public static void IsNotNull(object value, string message)
        {
            Debug.Assert(value != null, message);
        }

        public static void IsNotNull(object value)
        {
            Debug.Assert(value != null);
        }

        #endregion
        #region Bool.Fail

        /// <summary>
        /// These always fail. The Verify methods call Fail to flag an action that returned without
        /// throwing.
        /// </summary>
        public static void Fail(string message, params object[] args)
        {
            Debug.Assert(false, string.Format(message, args));
        }

        public static void Fail(string message)
        {
            Debug.Assert(false, message);
        }

        public static void Fail()
        {
            Debug.Assert(false);
        }

        #endregion
    }
}
