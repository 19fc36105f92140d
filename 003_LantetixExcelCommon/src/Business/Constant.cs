using System;

namespace Lantetix.Excel.Common.Business
{
	/// <summary>Values that the settings share (007 GlobalSettings, ModSettings).</summary>
	public static class Constant
	{
		/// <summary>The proxy kinds stored as "proxyType" (RegEfFull.GetProxyType); 0, none, is what LantetixComms skips.</summary>
		public enum ProxyType
		{
			NONE = 0,
			HTTPS = 1,
			SOCKS = 2
		}

		/// <summary>A program's file name without its ".exe" ("FenraLin.exe" gives "FenraLin"), as its log file is named.</summary>
		public static string removeExe(string fileName)
		{
			if (fileName != null && fileName.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
				return fileName.Substring(0, fileName.Length - 4);
			return fileName;
		}
	}
}
