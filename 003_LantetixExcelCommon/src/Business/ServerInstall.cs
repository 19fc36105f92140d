using System;
using System.IO;
using System.Reflection;
using System.Text;
using log4net;
using Microsoft.Win32;

namespace Lantetix.Excel.Common.Business
{
	/// <summary>
	/// The machine-wide install that a system installer runs as "FenraLin.exe /install" (AppFolder.ExeMode.Server):
	/// Start-menu shortcuts for all users and an entry in Windows' list of programs whose uninstall command is
	/// "FenraLin.exe /server-uninstall", which calls Uninstall. Shell links (.lnk) can only be made through
	/// Windows' shell, so a shortcut is written as a small Internet Shortcut file pointing at its target.
	/// </summary>
	public static class ServerInstall
	{
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		private const string START_MENU_FOLDER = "Lantetix Analytics";
		private const string XLA_SHORTCUT = "Load Lantetix Excel Add-in (XLA)";
		private const string UNINSTALL_KEY = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\";

		/// <param name="startupPath">The programs' folder.</param>
		/// <param name="productName">The name shown in the Start menu and the list of programs.</param>
		/// <param name="friendlyName">The program's file name (FenraLin.exe).</param>
		public static void Install(string startupPath, string productName, string friendlyName)
		{
			Log.Info($"Install {productName} from {startupPath}");
			string exe = Path.Combine(startupPath, friendlyName);
			string folder = StartMenuFolder();
			if (folder != null)
			{
				createWindowsShortcut(exe, productName + ".lnk", folder, productName);
				createWindowsShortcut(Path.Combine(startupPath, "Xla", "EFFULL.XLA"), XLA_SHORTCUT + ".lnk", folder, XLA_SHORTCUT);
			}
			try
			{
				using (RegistryKey key = Registry.LocalMachine.CreateSubKey(UNINSTALL_KEY + productName))
				{
					key.SetValue("DisplayName", productName);
					key.SetValue("DisplayIcon", exe);
					key.SetValue("InstallLocation", startupPath);
					key.SetValue("UninstallString", "\"" + exe + "\" /server-uninstall");
				}
			}
			catch (Exception e)
			{
				Log.Error("Install: uninstall entry", e);
			}
		}

		/// <summary>Removes what Install made: the shortcuts (and their folder once empty) and the uninstall entry.</summary>
		public static void Uninstall(string productName)
		{
			Log.Info("Uninstall " + productName);
			string folder = StartMenuFolder();
			if (folder != null)
			{
				foreach (string name in new[] { productName + ".lnk", XLA_SHORTCUT + ".lnk" })
				{
					try
					{
						File.Delete(Path.Combine(folder, name));
					}
					catch (Exception e)
					{
						Log.Error("Uninstall: " + name, e);
					}
				}
				try
				{
					if (Directory.Exists(folder) && Directory.GetFileSystemEntries(folder).Length == 0)
						Directory.Delete(folder);
				}
				catch (Exception e)
				{
					Log.Error("Uninstall: " + folder, e);
				}
			}
			try
			{
				Registry.LocalMachine.DeleteSubKeyTree(UNINSTALL_KEY + productName, false);
			}
			catch (Exception e)
			{
				Log.Error("Uninstall: uninstall entry", e);
			}
		}

		/// <summary>Writes folder\lnkName (the folder is created if missing), pointing at target.</summary>
		public static void createWindowsShortcut(string target, string lnkName, string folder, string description)
		{
			try
			{
				Directory.CreateDirectory(folder);
				var text = new StringBuilder();
				text.AppendLine("[InternetShortcut]");
				text.AppendLine("URL=" + new Uri(Path.GetFullPath(target)).AbsoluteUri);
				text.AppendLine("WorkingDirectory=" + Path.GetDirectoryName(Path.GetFullPath(target)));
				text.AppendLine("Comment=" + description);
				File.WriteAllText(Path.Combine(folder, lnkName), text.ToString());
				Log.Info($"Shortcut {lnkName} -> {target}");
			}
			catch (Exception e)
			{
				Log.Error("createWindowsShortcut " + lnkName, e);
			}
		}

		/// <summary>The suite's folder in the all-users Start menu, or the user's when the system has none.</summary>
		private static string StartMenuFolder()
		{
			string startMenu = Environment.GetFolderPath(Environment.SpecialFolder.CommonStartMenu);
			if (startMenu.Length == 0) startMenu = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu);
			if (startMenu.Length == 0)
			{
				Log.Warn("No Start menu folder: no shortcut");
				return null;
			}
			return Path.Combine(startMenu, "Programs", START_MENU_FOLDER);
		}
	}
}
