using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Reflection;
using log4net;

namespace Lantetix.Excel.Common.Business
{
	/// <summary>
	/// The suite's folders. Working folders live in %LOCALAPPDATA%\Lantetix Analytics (the folder 005 copies
	/// the XLA into); the programs' folder is the one the running program was started from, where all the
	/// suite's programs and libraries are installed side by side.
	/// </summary>
	public static class AppFolder
	{
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>The tags of the folders. Several tags name one folder (see getFolder).</summary>
		public enum folderTags
		{
			AppFolder, APP_LOCALAPPDATA, appData, ArchiveFolder, Batch, bin, Cache, config, engine, fintemp,
			FolderAdxl, FolderPluginInstall, folderResultsDir, indir, InDirFolder, indirTmp, input, InstallFolder,
			json_IfEngine, log, Logs, mngrXlaFolder, Outdir, QRTemplate, root, RtdModule, scriptsFolder, settings,
			Temp, Templates, tools, UploadError, vbs, XLADegug, xlaFolder, _WIZ
		}

		/// <summary>
		/// How the programs are installed. 007 Program.Main switches on 0 (developer build), 1 (Squirrel)
		/// and 2 (system installer), so names of one mode share its value.
		/// </summary>
		public enum ExeMode
		{
			Dev = 0, Debug = Dev, DevMode = Dev,
			Squirrel = 1, PACKAGE = Squirrel, Release = Squirrel,
			Server = 2, APP_FOLDER_INNO = Server,
			Beta = 3,
			ExeTest = 4,
			BatchMode = 5
		}

		/// <summary>The kind of a peer group request (007 AdapterService.GetPeers).</summary>
		public enum PeerTypeEnum
		{
			ByCountry, ByZone, Generic
		}

		public static ExeMode ContextExeMode = ExeMode.Dev;

		private static readonly string ProductFolder =
			Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Lantetix Analytics");
		private static readonly string ProgramFolder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/');
		private static readonly ConcurrentDictionary<folderTags, string> Overrides = new ConcurrentDictionary<folderTags, string>();

		/// <summary>The folders the programs write their work into; the others are filled by the installers.</summary>
		private static readonly folderTags[] WorkingFolders =
		{
			folderTags.APP_LOCALAPPDATA, folderTags.indir, folderTags.ArchiveFolder, folderTags.log,
			folderTags.Templates, folderTags.settings, folderTags.Cache
		};

		/// <summary>
		/// The folder of a tag, without a trailing separator. A working folder is created if missing; the
		/// install folders (config, tools, Xla) are not, as SetupSettings deploys them only where they are absent.
		/// </summary>
		public static string getFolder(folderTags tag)
		{
			string path;
			if (!Overrides.TryGetValue(tag, out path)) path = DefaultFolder(tag);
			if (WorkingFolders.Any(w => DefaultFolder(w) == DefaultFolder(tag)) && !Directory.Exists(path))
			{
				try { Directory.CreateDirectory(path); }
				catch (Exception e) { Log.Warn("getFolder " + path, e); }
			}
			return path;
		}

		public static void setFolder(folderTags tag, string path)
		{
			Overrides[tag] = path;
		}

		private static string DefaultFolder(folderTags tag)
		{
			switch (tag)
			{
				// the programs' folder (FenraLin.exe, Lantetix.Excel.URL.Protocol.exe, the DLLs, the staged XLA/Tools)
				case folderTags.bin:
				case folderTags.AppFolder:
				case folderTags.engine:
				case folderTags.Outdir:
				case folderTags.RtdModule:
				case folderTags.FolderAdxl:
					return ProgramFolder;
				// above it: the Squirrel root that holds app.ico
				case folderTags.FolderPluginInstall:
					return Path.GetDirectoryName(ProgramFolder);
				// the job files FenraLin watches
				case folderTags.folderResultsDir:
				case folderTags.indir:
				case folderTags.InDirFolder:
				case folderTags.json_IfEngine:
				case folderTags.input:
					return Path.Combine(ProductFolder, "InDir");
				case folderTags.ArchiveFolder:
					return Path.Combine(ProductFolder, "InDirOld");
				// logs, and the .csv/.err answers that FenraLin writes there and the add-in reads as Temp
				case folderTags.log:
				case folderTags.Logs:
				case folderTags.Temp:
				case folderTags.indirTmp:
				case folderTags.fintemp:
					return Path.Combine(ProductFolder, "Log");
				case folderTags.root:
				case folderTags.xlaFolder:
				case folderTags.mngrXlaFolder:
				case folderTags.XLADegug:
					return Path.Combine(ProductFolder, "Xla");
				case folderTags.config:
				case folderTags._WIZ:
					return Path.Combine(ProductFolder, "Config");
				case folderTags.tools:
				case folderTags.scriptsFolder:
				case folderTags.Batch:
				case folderTags.vbs:
					return Path.Combine(ProductFolder, "tools");
				case folderTags.Templates:
				case folderTags.QRTemplate:
					return Path.Combine(ProductFolder, "Templates");
				case folderTags.settings:
					return Path.Combine(ProductFolder, "Settings");
				case folderTags.Cache:
					return Path.Combine(ProductFolder, "Cache");
				default: // APP_LOCALAPPDATA, appData, UploadError, InstallFolder
					return ProductFolder;
			}
		}

		/// <summary>The mode's name; a mode with several names shows its first one.</summary>
		public static string getContextExeMode()
		{
			switch (ContextExeMode)
			{
				case ExeMode.Dev: return "Dev";
				case ExeMode.Squirrel: return "Squirrel";
				case ExeMode.Server: return "Server";
				default: return ContextExeMode.ToString();
			}
		}

		/// <summary>Sets ContextExeMode from the folder the engine was started from.</summary>
		public static void CheckInEnignePath(string startupPath)
		{
			string folder = (startupPath ?? "").TrimEnd('\\', '/');
			string parent = Path.GetDirectoryName(folder) ?? "";
			string programFiles = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
			if (Path.GetFileName(folder).StartsWith("app-", StringComparison.OrdinalIgnoreCase) && File.Exists(Path.Combine(parent, "Update.exe")))
				ContextExeMode = ExeMode.Squirrel;
			else if (programFiles.Length > 0 && folder.StartsWith(programFiles, StringComparison.OrdinalIgnoreCase))
				ContextExeMode = ExeMode.Server;
			else
				ContextExeMode = ExeMode.Dev;
			Log.Info($"Engine path {folder}: mode {getContextExeMode()}");
		}

		/// <summary>Creates the working folders.</summary>
		public static bool CheckWorkingDirectories()
		{
			try
			{
				foreach (folderTags tag in WorkingFolders) Directory.CreateDirectory(getFolder(tag));
				return true;
			}
			catch (Exception e)
			{
				Log.Error("CheckWorkingDirectories", e);
				return false;
			}
		}

		/// <summary>
		/// Points the XLA tags at the first folder holding EfFull.xla: the XLA folder in use, else an Xla
		/// folder beside the programs. False only if the folders cannot be read.
		/// </summary>
		public static bool AutoDetectXllandXlaPath()
		{
			try
			{
				string[] candidates = { getFolder(folderTags.xlaFolder), Path.Combine(ProgramFolder, "Xla") };
				string found = candidates.FirstOrDefault(c => File.Exists(Path.Combine(c, "EfFull.xla")));
				if (found != null)
				{
					foreach (folderTags tag in new[] { folderTags.root, folderTags.xlaFolder, folderTags.mngrXlaFolder, folderTags.XLADegug })
						setFolder(tag, found);
				}
				Log.Info("XLA folder: " + getFolder(folderTags.root));
				return true;
			}
			catch (Exception e)
			{
				Log.Error("AutoDetectXllandXlaPath", e);
				return false;
			}
		}

		/// <summary>Stores the list separator of the user's culture for the add-in (007 ClsJob writes the same value).</summary>
		public static void SetExtraEfSettings(string listSeparator)
		{
			RegEfFull.SetSettingValue("EfSettingsListSeparator", listSeparator);
		}
	}
}
