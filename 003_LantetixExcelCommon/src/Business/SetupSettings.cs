/*
 * Deploys an add-in's files into per-user folders and keeps Excel's per-user OPEN startup values
 * and the Start Menu shortcuts in line with it. Folder deployment runs through UpdateFiles, which
 * calls the recursive CopyAllFiles and deletes the source only after everything copied; a
 * destination folder named template is zipped beside itself first. Both registry methods treat a
 * value as an OPEN entry when its name starts with OPEN and is under seven characters, and keep
 * those entries numbered OPEN, OPEN1, OPEN2. The copy, zip and registry methods log errors and
 * return false instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using Microsoft.Win32;
using log4net;
using Lantetix.Excel.Common.Utils;

namespace Lantetix.Excel.Common.Business
{
	public static class SetupSettings
	{
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Each target path is the source path with the source prefix replaced by destiny, so
		/// copying src to dst sends src\a\b.xla to dst\a\b.xla. Returns false at the first failing
		/// file or subfolder, leaving what was already copied in place.
		/// </summary>
		public static bool CopyAllFiles(string source, string destiny, bool overwrite = true, string backupFolder = null)
		{
			try
			{
				// The backup runs only when the destination already exists and its own folder name
				// matches backupFolder, ignoring case; the archive is written next to it as
				// name.zip, replacing any earlier one.
				if (!Directory.Exists(destiny))
				{
					Directory.CreateDirectory(destiny);
				}
				else if (new DirectoryInfo(destiny).Name.EqualsIgnoreCase(backupFolder))
				{
					//we backup the folder before to update the xla
					CreateZipFile(destiny, destiny + ".zip");
				}

				foreach (var file in Directory.GetFiles(source))
				{
					File.Copy(file, file.Replace(source, destiny), overwrite);
				}
				foreach (var directory in Directory.GetDirectories(source))
				{
					var directoryName = directory.Replace(source, destiny);
					// backupFolder is passed down, so a nested folder with that name is zipped
					// too.
					if (!CopyAllFiles(directory, directoryName, overwrite, backupFolder))
					{
						return false;
					}
				}
			}
			catch (Exception e)
			{
				Log.Error($"CopyFiles({source}, {destiny}, {overwrite}) - HResult:{e.HResult}.", e);
				return false;
			}
			return true;
		}

		private static bool UpdateFiles(string source, string destiny, bool deleteSourceFolder = true)
		{
			Log.Info("Start UpdateFiles.");

			if (!Directory.Exists(source))//in case the folder doesn't exist anymore because of the exit wihtout cleaned (2.2.29, 2.9...)
			{
				Log.Info($"[UpdateFiles] - Xla already deployed : ({source}) - fodler doesn't exist anymore");
				return true;
			}

			// Passing template means only a destination folder of that name gets a zip backup
			// before being overwritten.
			if (CopyAllFiles(source, destiny, true, "template"))
			{
				Log.Info($"UpdateFiles : copy from {source} to {destiny}");
				Log.Info("All files have been copied. ");
				if (deleteSourceFolder)
				{
					// The source is removed only after a full copy, so a failed run leaves it for
					// the next attempt.
					Directory.Delete(source, recursive: true);
					Log.Info($"folder {source} deleted");
				}
				return true;
			}
			else
			{
				Log.Info("Files not copied");
				return false;
			}
		}

		/// <summary>
		/// All three folders are attempted even when an earlier one fails, and the result is false
		/// if any failed; Tools and Config come from folders under the application's base
		/// directory.
		/// </summary>
		public static bool UserInstallCopyXLAandTools(string sourceXLA, string destinyXLA)
		{
			bool success = true;

			Log.Info("Start UpdateFiles.");

			//XLA
			if (!UpdateFiles(sourceXLA, destinyXLA))
			{
				Log.Error("UpdateFiles : xla directory failed");
				success = false;
			}
			//Tools
			string sourceTools = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tools"));
			string destinyTools = AppFolder.getFolder(AppFolder.folderTags.tools);
			if (!UpdateFiles(sourceTools, destinyTools))
			{
				Log.Error("UpdateFiles : tools directory failed");
				success = false;
			}
			//Config
			string sourceConfig = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config"));
			string destinyConfig = AppFolder.getFolder(AppFolder.folderTags.config);
			if (!UpdateFiles(sourceConfig, destinyConfig))
			{
				Log.Error("UpdateFiles : config directory failed");
				success = false;
			}

			Log.Info("End UpdateFiles");

			return success;
		}

		/// <summary>
		/// An existing config folder is left untouched. In Debug the source is two levels above the
		/// base directory, and in Server it is the base directory itself. For any other mode the
		/// source stays empty, UpdateFiles finds no such folder, and the method reports success
		/// without copying.
		/// </summary>
		public static bool InstallCopyConfig()
		{
			bool success = true;
			string sourceConfig = "";

			Log.Info("Start InstallCopyConfig.");

			string destinyConfig = AppFolder.getFolder(AppFolder.folderTags.config);

			//if the folder already exists we do nothing
			if (Directory.Exists(destinyConfig))
			{
				Log.Info("Config Folder already exisitng.");
				return success;
			}

			switch (AppFolder.ContextExeMode)
			{
				case AppFolder.ExeMode.Debug:
					//Config
					sourceConfig = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "Config"));
					break;
				case AppFolder.ExeMode.Server:
					//Config
					sourceConfig = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config"));
					break;
			}

			// Passing false keeps the source config folder, unlike the user install path, which
			// deletes it.
			if (!UpdateFiles(sourceConfig, destinyConfig, false))
			{
				Log.Error("UpdateFiles : config directory failed");
				success = false;
			}

			Log.Info("End InstallCopyConfig");

			return success;
		}

		public static void DeleteShortcutsFunctionModule()
		{
			List<string> links = new List<string>();

			//Programs -> "Usually equals "C:\Users\{username}\AppData\Roaming\Microsoft\Windows\Start Menu\Programs""
			string IFMFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Programs), "Lantetix Analytics");
			links.AddRange(GetShortCuts(Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)));
			links.AddRange(GetShortCuts(Environment.GetFolderPath(Environment.SpecialFolder.Programs)));
			links.AddRange(GetShortCuts(IFMFolder));

			foreach (var link in links)
			{
				// Matching is on the full path, so a shortcut also matches when a folder on its
				// path contains either phrase; a failed delete is logged and the loop goes on.
				if (link.ContainsIgnoreCase("Lantetix Function Module") || link.ContainsIgnoreCase("Lantetix Excel Engine"))
				{
					try
					{
						System.IO.File.Delete(link);
					}
					catch (Exception e)
					{
						Log.Error($"DeleteShortcuts :{link} - HResult:{e.HResult}.", e);
					}
				}
			}
		}

		/// <summary>
		/// Searches only the folder itself, not its subfolders, and returns an empty list for a
		/// missing folder.
		/// </summary>
		public static IEnumerable<string> GetShortCuts(string path)
		{
			if (!Directory.Exists(path))
			{
				return new List<string>();
			}
			//get .lnk files in the folder
			var directory = new DirectoryInfo(path);

			return directory.GetFiles("*.lnk")
							   .Select(fi => fi.FullName);
		}

		/// <summary>
		/// A value whose name contains an application name is deleted. When applications is not
		/// empty, every OPEN value is deleted too, its path kept unless it names an application.
		/// Kept paths are then written back in the order read: OPEN a.xla, OPEN1 ours, OPEN2 b.xla
		/// become OPEN a.xla, OPEN1 b.xla, and the result is true. Returns false when the key is
		/// missing or nothing matched.
		/// </summary>
		public static bool ClearFromRegistry(string keyAddress, string[] applications)
		{
			RegistryKey key = null;
			bool found = false;
			List<string> excelOpenKeys = new List<string>();

			try
			{
				key = Registry.CurrentUser.OpenSubKey(keyAddress, true);
				if (key == null)
				{
					return found;
				}

				foreach (var keyName in key.GetValueNames())
				{
					foreach (var app in applications)
					{
						if (keyName.ContainsIgnoreCase(app))
						{
							found = true;
							key.DeleteValue(keyName);
							break;
						}
						//we want to remove all open keys
						else if (keyName.StartsWith("OPEN", StringComparison.InvariantCultureIgnoreCase) && keyName.Length < 7)
						{
							string p = key.GetValue(keyName).ToString();
							if (applications.Any(a => p.ContainsIgnoreCase(a)))
							{
								found = true;
							}
							else
							{
								excelOpenKeys.Add(p);
							}
							key.DeleteValue(keyName);
							break;
						}
					}
				}
				//need to reassign keys because some keys may be empty
				for (int i = 0; i < excelOpenKeys.Count; i++)
				{
					// The first rewritten entry has no number, matching the OPEN, OPEN1 sequence.
					string count = i == 0 ? "" : i.ToString();
					key.SetValue("OPEN" + count, excelOpenKeys[i]);
				}
			}
			catch (Exception e)
			{
				Log.Error($"ClearFromRegistry - HResult:{e.HResult}.", e);
			}
			finally
			{
				if (key != null)
				{
					key.Close();
				}
			}
			return found;
		}

		/// <summary>
		/// Returns false when the Options key for that Excel version is missing. An OPEN entry
		/// whose path contains appName is rewritten to the quoted full path unless it already holds
		/// it. Otherwise a new entry is numbered by the count of OPEN values: with OPEN and OPEN1
		/// present it becomes OPEN2, which relies on the numbering having no gaps.
		/// </summary>
		public static bool InsertToExcelOpenRegistry(string appFullPath, string appName, string excelVersion)
		{
			var keyAddress = "Software\\Microsoft\\Office\\" + excelVersion + "\\Excel\\Options";
			RegistryKey key = null;
			bool found = false;

			try
			{
				key = Registry.CurrentUser.OpenSubKey(keyAddress, true);
				if (key == null)
				{
					return found;
				}

				var notFound = true;
				int maxIndexKey = 0;
				foreach (var keyName in key.GetValueNames())
				{
					if (keyName.StartsWith("OPEN", StringComparison.InvariantCultureIgnoreCase) && keyName.Length < 7)
					{
						maxIndexKey++;
						string p = key.GetValue(keyName).ToString();
						if (p.ContainsIgnoreCase(appName))
						{
							if (!p.ContainsIgnoreCase(appFullPath))
							{
								key.SetValue(keyName, "\"" + appFullPath + "\"");
								Log.Debug("Setted => key: " + keyName + ", value: " + appFullPath);
							}
							notFound = false;
							found = true;
						}
					}
				}
				if (notFound)
				{
					var index = maxIndexKey == 0 ? "" : maxIndexKey.ToString();
					key.SetValue("OPEN" + index, "\"" + appFullPath + "\"");
					Log.Debug("Setted => key: OPEN" + index + ", value: " + appFullPath);
					found = true;
				}
			}
			catch (Exception e)
			{
				Log.Error($"InsertToExcelOpenRegistry - HResult:{e.HResult}.", e);
			}
			finally
			{
				if (key != null)
				{
					key.Close();
				}
			}
			return found;
		}

		/// <summary>
		/// Any earlier archive is deleted first because ZipFile.CreateFromDirectory fails when the
		/// target file exists; false for includeBaseDirectory puts the folder's contents, not the
		/// folder itself, at the archive root.
		/// </summary>
		public static bool CreateZipFile(string directoryPath, string filePath)
		{
			try
			{
				if (File.Exists(filePath))
				{
					File.Delete(filePath);
				}

				ZipFile.CreateFromDirectory(directoryPath, filePath, CompressionLevel.Fastest, false);
				return true;
			}
			catch (Exception e)
			{
				Log.Error($"CreateZipFile({directoryPath}, {filePath})", e);
				return false;
			}
		}
	}
}
