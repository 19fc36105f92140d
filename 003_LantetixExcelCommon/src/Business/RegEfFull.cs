using System;
using System.Diagnostics;
using System.Reflection;
using log4net;
using Microsoft.Win32;
using Lantetix.Excel.Common.View.Notification;

namespace Lantetix.Excel.Common.Business
{
	/// <summary>
	/// The suite's settings, kept per user in HKCU\Software\VB and VBA Program Settings\EfFull\&lt;section&gt;,
	/// the key that VB's GetSetting/SaveSetting("EfFull", ...) use and that 002 LantetixComms reads the proxy from.
	/// Sections: "Setting" (006 Constants.IFENGINE_REG_KEY, 007 REG_EFFULL_SETTING), "Lantetix_dll" (007
	/// REG_EFFULL_LANTETIX: IDS login and server) and "Proxy" (002 LantetixComms.setProxy).
	/// A missing value reads as "" (never null); the flags are true only for "YES" (any case).
	/// </summary>
	public static class RegEfFull
	{
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		private const string BASE_KEY = @"Software\VB and VBA Program Settings\EfFull\";
		private const string SECTION_SETTING = "Setting";
		private const string SECTION_LANTETIX = "Lantetix_dll";
		private const string SECTION_PROXY = "Proxy";
		private const string IDP_SOCKET_PORT = "IDPSocketPort";
		private const int DEFAULT_IDP_SOCKET_PORT = 50505;

		private static string Read(string section, string name)
		{
			try
			{
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(BASE_KEY + section))
				{
					return key?.GetValue(name)?.ToString() ?? "";
				}
			}
			catch (Exception e)
			{
				Log.Warn($"Read {section}\\{name}", e);
				return "";
			}
		}

		private static void Write(string section, string name, string value)
		{
			try
			{
				using (RegistryKey key = Registry.CurrentUser.CreateSubKey(BASE_KEY + section))
				{
					key.SetValue(name, value ?? "");
				}
			}
			catch (Exception e)
			{
				Log.Warn($"Write {section}\\{name}", e);
			}
		}

		public static string GetSettingValue(string key) => Read(SECTION_SETTING, key);
		public static void SetSettingValue(string key, string value) => Write(SECTION_SETTING, key, value);

		public static string GetLantetixValue(string key) => Read(SECTION_LANTETIX, key);
		public static void SetLantetixValue(string key, string value) => Write(SECTION_LANTETIX, key, value);

		public static string GetProxyValue(string key) => Read(SECTION_PROXY, key);
		public static void SetProxyValue(string key, string value) => Write(SECTION_PROXY, key, value);

		/// <summary>The stored proxyType as the int that LantetixComms.setProxy reads; 0 (none) when missing.</summary>
		public static int GetProxyType()
		{
			int type;
			return Int32.TryParse(GetProxyValue("proxyType"), out type) ? type : 0;
		}

		/// <summary>EfPartner is "Lantetix"/"LANTETIX" in partner mode and "NO" otherwise (007 ModSettings, GlobalSettings).</summary>
		public static bool isLantetixPartner()
		{
			string partner = GetSettingValue("EfPartner");
			return partner.Length > 0 && !partner.Equals("NO", StringComparison.OrdinalIgnoreCase);
		}

		public static bool isLantetixIPT() => "YES".Equals(GetSettingValue("EfPartnerIPT"), StringComparison.OrdinalIgnoreCase);
		public static bool isInvestmentManager() => "YES".Equals(GetSettingValue("EfPartnerIM"), StringComparison.OrdinalIgnoreCase);

		/// <summary>The terminal's process, the one 006/007 look for as "ontrade".</summary>
		public static bool isIPTRunning() => Process.GetProcessesByName("ontrade").Length > 0;

		/// <summary>The terminal installed for the whole machine: its key under HKLM.</summary>
		public static bool isServerInstalled()
		{
			try
			{
				using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Lantetix\ontrade"))
				{
					return key != null;
				}
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>GlobalSettings stores the inverse of its "display IDP manager" box as EfDisableRTDPanel.</summary>
		public static bool DisableIDPManager() => "YES".Equals(GetSettingValue("EfDisableRTDPanel"), StringComparison.OrdinalIgnoreCase);
		public static bool EnableContribution() => "YES".Equals(GetSettingValue("EfEnableContribution"), StringComparison.OrdinalIgnoreCase);
		public static bool DisableChainsOption() => "YES".Equals(GetSettingValue("EfDisableChains"), StringComparison.OrdinalIgnoreCase);
		public static bool GetDisplayLoadIndicator() => "YES".Equals(GetSettingValue("FmIndicator"), StringComparison.OrdinalIgnoreCase);
		public static bool GetAutoClose() => "YES".Equals(GetSettingValue("EfAutoClose"), StringComparison.OrdinalIgnoreCase);
		public static bool GetDisableConnectionWindows() => "YES".Equals(GetSettingValue("EfDisableConnectionWindows"), StringComparison.OrdinalIgnoreCase);
		public static bool ConvertGALSATOCodeToInstrument() => "YES".Equals(GetSettingValue("EfConvertGalsatoCode"), StringComparison.OrdinalIgnoreCase);

		/// <summary>"NA" or "ERROR".</summary>
		public static string GetDefaultDisplayError() => Or(GetSettingValue("FmDisplayError"), "NA");
		/// <summary>"TRUE" or "FALSE".</summary>
		public static string GetDisplayNewQRMode() => Or(GetSettingValue("FmQRMode"), "TRUE");
		/// <summary>A currency code of Currency's list; "REF" (the reporting currency) when none is stored.</summary>
		public static string GetDefaultCurrency() => Or(GetSettingValue("FmCurrency"), "REF");
		public static string GetDefaultScaleactor() => GetSettingValue("FmScaleactor");
		/// <summary>"HISTORICAL", "ESTIMATES" or "MANUAL".</summary>
		public static string GetPeriodParameter() => Or(GetSettingValue("FmPeriodParameter"), "HISTORICAL");

		/// <summary>
		/// The 127.0.0.1 port of the IDP manager (001). The server passes true: it stores the port it binds,
		/// so that its clients read the same value; a client, or the server's error message, passes false.
		/// </summary>
		public static int GetIDPSocketPort(bool store)
		{
			int port;
			if (!Int32.TryParse(GetSettingValue(IDP_SOCKET_PORT), out port) || port <= 0 || port > 65535)
			{
				port = DEFAULT_IDP_SOCKET_PORT;
				if (store) SetSettingValue(IDP_SOCKET_PORT, port.ToString());
			}
			return port;
		}

		/// <summary>Tells a terminal (IPT) user that the feature they asked for is not in their package.</summary>
		public static void notificationMessageIPT()
		{
			Notifier.ShowNotification("Feature not available - Upgrade to Lantetix Professional Terminal", 5000);
		}

		private static string Or(string value, string fallback) => value.Length > 0 ? value : fallback;
	}
}
