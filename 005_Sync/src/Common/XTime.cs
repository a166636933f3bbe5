/*
 * Converts between DateTime and a time value counted in milliseconds since 1970-01-01 UTC. The
 * static constructor stores that epoch's tick count once for use in both directions. Timestamp and
 * ToTimestamp give raw 100 ns counts from different starting points.
 */
using System;
using System.Diagnostics;

namespace Sync.Common
{
	public static class XTime
	{
		static long m_baseTicks;

		static XTime()
		{
			DateTime dt = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
			m_baseTicks = dt.Ticks;
		}

		#region 交换本系统时间格式和毫秒数时间格式的函数

		/// <summary>
		/// DateTime ticks counted from year 1, so they are not comparable with ToTimestamp, which
		/// counts file time from 1601.
		/// </summary>
		public static long Timestamp
		{
			get
			{
				return DateTime.UtcNow.Ticks;
			}
		}

		public static long ToTimestamp(DateTime dt)
		{
			return dt.ToFileTimeUtc();
		}

		public static long UtcNow
		{
			get
			{
				return ToTimeValue(DateTime.UtcNow);
			}
		}

		/// <summary>
		/// Local midnight converted to UTC, so in UTC+8 it is 16:00 of the previous UTC day.
		/// </summary>
		public static long UtcToday
		{
			get
			{
				return ToTimeValue(DateTime.Today.ToUniversalTime());
			}
		}

		/// <summary>
		/// A value of 1000 gives 1970-01-01 00:00:01 UTC. Results past the end of DateTime's range
		/// treat value as raw ticks, and results before its start give the epoch.
		/// </summary>
		public static DateTime FromTimeValue(long value)
		{
			try
			{
				DateTime dt;
				// 10000 ticks per ms
				long ticks = checked((value * 10000) + m_baseTicks);
				if (ticks > DateTime.MaxValue.Ticks)
				{
					dt = new DateTime(value, DateTimeKind.Utc);
				}
				else if (ticks < DateTime.MinValue.Ticks)
				{
					dt = new DateTime(m_baseTicks, DateTimeKind.Utc);
				}
				else
				{
					// construct with ticks( 100 ns )
					dt = new DateTime(ticks, DateTimeKind.Utc);
				}

				return dt;
			}
			catch (Exception)
			{
				return new DateTime(value, DateTimeKind.Utc);
			}
		}


		public static long ToTimeValue(this DateTime utc)
		{
			Debug.Assert(utc.Kind == DateTimeKind.Utc);
			// 10000 ticks per ms
			long ret = (utc.Ticks - m_baseTicks) / 10000;
			return ret;
		}
		
		#endregion
	}
}
