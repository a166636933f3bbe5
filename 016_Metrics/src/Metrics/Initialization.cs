/*
 * Loads the listed Office interop and SQLite assemblies from the folder holding the running
 * assembly. The constructor fills a static name-to-file map and subscribes a static handler to the
 * current AppDomain's AssemblyResolve event. That handler reads the map, so an instance must be
 * created before those assemblies are first needed.
 */
using System;
using System.Collections.Generic;
using NetOffice;
using OfficeApi = NetOffice.OfficeApi;
using ExcelApi = NetOffice.ExcelApi;

namespace Metrics
{
	public class Initialization
	{
		/// <summary>
		/// Keys must match the requested full display name exactly, including version and token.
		/// </summary>
		private static Dictionary<string, string> m_assemblies;

		public Initialization()
		{
			
			System.Windows.Forms.Application.EnableVisualStyles();

			// create assembly dictionary and fill it
			m_assemblies = new Dictionary<string, string>(4);
			m_assemblies.Add("ExcelApi, Version=1.6.0.0, Culture=neutral, PublicKeyToken=26cf6d85ba68fa54", "ExcelApi.dll");
			m_assemblies.Add("NetOffice, Version=1.6.0.0, Culture=neutral, PublicKeyToken=acf636d62c39f8f5", "NetOffice.dll");
			m_assemblies.Add("OfficeApi, Version=1.6.0.0, Culture=neutral, PublicKeyToken=7c1c3e9d16cace88", "OfficeApi.dll");
			m_assemblies.Add("VBIDEApi, Version=1.6.0.0, Culture=neutral, PublicKeyToken=a3637beacf571e8a", "VBIDEApi.dll");
			m_assemblies.Add("System.Data.SQLite, Version=1.0.114.0, Culture=neutral, PublicKeyToken=db937bc2d44ff139", "System.Data.SQLite.dll");

			// attach resolve event handler
			System.AppDomain current = System.AppDomain.CurrentDomain;
			ResolveEventHandler handler = new ResolveEventHandler(AssemblyResolveEventHandler);
			current.AssemblyResolve += handler;
		}

		// Assembly Resoleve handler for loding managed assemblies with special folder
		private static System.Reflection.Assembly AssemblyResolveEventHandler(object sender, ResolveEventArgs args)
		{
			string result = null;
			// An unlisted name returns null, leaving resolution to the runtime or other handlers.
			if (m_assemblies.TryGetValue(args.Name, out result))
			{
				if (null != result)
				{
                    string location = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(
					System.Reflection.Assembly.GetExecutingAssembly().Location), result);
					System.Reflection.Assembly assembly = System.Reflection.Assembly.LoadFrom(location);
					return assembly;
				}
			}
			return null;
		}
	}
}
