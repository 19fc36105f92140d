// Stand-in for Squirrel.Windows' UpdateManager, which no registry serves here. It reads the releases
// from a release folder (the path, relative to the program's folder, or file: URL given as urlOrPath,
// holding a RELEASES file and the .nupkg packages it lists), copies the chosen package into
// <root>\packages after checking its size and SHA1, and unpacks its lib\<framework>\ files into
// <root>\app-<version>. The root is the folder above the running app-<version> folder, or
// <rootDirectory or LocalAppData>\<applicationName> when a name is given. Shortcuts are written as
// Internet Shortcut (.url) files pointing at the program.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;

namespace Squirrel
{
	[Flags]
	public enum ShortcutLocation
	{
		StartMenu = 1 << 0,
		Desktop = 1 << 1
	}

	public class UpdateManager : IDisposable
	{
		private const string AppFolderPrefix = "app-";
		private readonly string updateSource;
		private readonly string applicationName;
		private FileStream updateLock;

		public string RootAppDirectory { get; }

		public UpdateManager(string urlOrPath, string applicationName = null, string rootDirectory = null, object urlDownloader = null)
		{
			updateSource = urlOrPath ?? "";
			string running = RunningAppFolder();
			if (string.IsNullOrEmpty(applicationName))
			{
				string parent = Path.GetDirectoryName(running) ?? running;
				this.applicationName = Path.GetFileName(parent);
				RootAppDirectory = rootDirectory == null ? parent : Path.Combine(rootDirectory, this.applicationName);
			}
			else
			{
				this.applicationName = applicationName;
				RootAppDirectory = Path.Combine(rootDirectory ?? Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), applicationName);
			}
		}

		private string PackagesDirectory
		{
			get { return Path.Combine(RootAppDirectory, "packages"); }
		}

		/// <summary>The release folder as a local path: a plain path (relative to the program's folder) or a file: URL.</summary>
		private string SourceFolder
		{
			get
			{
				Uri uri;
				if (Uri.TryCreate(updateSource, UriKind.Absolute, out uri) && !uri.IsFile)
					throw new NotSupportedException("Only a local release folder is read: " + updateSource);
				string folder = uri != null && uri.IsFile ? uri.LocalPath : updateSource;
				// A relative folder starts where a Squirrel program runs: its own app-<version> folder.
				return Path.IsPathRooted(folder) ? folder : Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, folder));
			}
		}

		private static string RunningAppFolder()
		{
			string exe = (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).Location;
			return Path.GetDirectoryName(exe) ?? AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/');
		}

		/// <summary>The version of the app-&lt;version&gt; folder that holds the executable (the running one by default); Nothing outside such a folder.</summary>
		public Version CurrentlyInstalledVersion(string executable = null)
		{
			string folder = string.IsNullOrEmpty(executable) ? RunningAppFolder() : Path.GetDirectoryName(Path.GetFullPath(executable));
			string name = Path.GetFileName(folder ?? "");
			Version version;
			if (name.StartsWith(AppFolderPrefix, StringComparison.OrdinalIgnoreCase) &&
				Version.TryParse(name.Substring(AppFolderPrefix.Length), out version))
				return version;
			return null;
		}

		/// <summary>
		/// Compares the release folder's RELEASES with what is installed: the newest release recorded in
		/// &lt;root&gt;\packages\RELEASES, else the running version.
		/// </summary>
		public Task<UpdateInfo> CheckForUpdate()
		{
			return Task.Run(() =>
			{
				string releasesFile = Path.Combine(SourceFolder, "RELEASES");
				if (!File.Exists(releasesFile))
					throw new FileNotFoundException("No RELEASES file in the release folder", releasesFile);
				List<ReleaseEntry> remote = ReleaseEntry.ReadReleaseFile(releasesFile);
				ReleaseEntry current = ReleaseEntry.ReadReleaseFile(Path.Combine(PackagesDirectory, "RELEASES"))
					.Where(r => !r.IsDelta).OrderBy(r => r.Version).LastOrDefault();
				Version running = CurrentlyInstalledVersion();
				if (current == null && running != null)
				{
					string package = remote.Select(r => r.PackageName).FirstOrDefault() ?? applicationName;
					current = new ReleaseEntry("", package + "-" + running + "-full.nupkg", 0);
				}
				return new UpdateInfo(current, remote);
			});
		}

		/// <summary>Copies the packages into &lt;root&gt;\packages; a size or SHA1 that differs from the RELEASES entry fails.</summary>
		public Task DownloadReleases(IEnumerable<ReleaseEntry> releasesToDownload)
		{
			return Task.Run(() =>
			{
				AcquireUpdateLock();
				Directory.CreateDirectory(PackagesDirectory);
				foreach (ReleaseEntry release in releasesToDownload)
				{
					string target = Path.Combine(PackagesDirectory, release.Filename);
					File.Copy(Path.Combine(SourceFolder, release.Filename), target, true);
					CheckPackage(release, target);
				}
			});
		}

		private static void CheckPackage(ReleaseEntry release, string path)
		{
			long size = new FileInfo(path).Length;
			if (release.Filesize != size)
			{
				File.Delete(path);
				throw new InvalidDataException($"{release.Filename}: {size} bytes, RELEASES says {release.Filesize}");
			}
			string sha1;
			using (var sha = System.Security.Cryptography.SHA1.Create())
			using (FileStream stream = File.OpenRead(path))
				sha1 = string.Concat(sha.ComputeHash(stream).Select(b => b.ToString("X2")));
			if (!sha1.Equals(release.SHA1, StringComparison.OrdinalIgnoreCase))
			{
				File.Delete(path);
				throw new InvalidDataException($"{release.Filename}: SHA1 {sha1}, RELEASES says {release.SHA1}");
			}
		}

		/// <summary>
		/// Unpacks the newest release to apply (downloaded before) into &lt;root&gt;\app-&lt;version&gt; and records it
		/// in &lt;root&gt;\packages\RELEASES. Returns that folder, or the running one when nothing is to apply.
		/// </summary>
		public Task<string> ApplyReleases(UpdateInfo updateInfo)
		{
			return Task.Run(() =>
			{
				ReleaseEntry release = updateInfo.ReleasesToApply.OrderBy(r => r.Version).LastOrDefault();
				if (release == null)
					return RunningAppFolder();
				AcquireUpdateLock();
				string package = Path.Combine(PackagesDirectory, release.Filename);
				string appFolder = Path.Combine(RootAppDirectory, AppFolderPrefix + release.Version);
				string staging = appFolder + ".partial";
				if (Directory.Exists(staging)) Directory.Delete(staging, true);
				using (ZipArchive zip = ZipFile.OpenRead(package))
				{
					foreach (ZipArchiveEntry entry in zip.Entries)
					{
						// lib/<framework>/<path>: the program's files in a NuGet package.
						string[] parts = entry.FullName.Replace('\\', '/').Split('/');
						if (parts.Length < 3 || !parts[0].Equals("lib", StringComparison.OrdinalIgnoreCase) || entry.Name.Length == 0)
							continue;
						string target = Path.Combine(staging, Path.Combine(parts.Skip(2).ToArray()));
						Directory.CreateDirectory(Path.GetDirectoryName(target));
						entry.ExtractToFile(target, true);
					}
				}
				if (!Directory.Exists(staging))
					throw new InvalidDataException(release.Filename + " holds no lib\\<framework>\\ files");
				if (Directory.Exists(appFolder)) Directory.Delete(appFolder, true);
				Directory.Move(staging, appFolder);

				string localReleases = Path.Combine(PackagesDirectory, "RELEASES");
				List<ReleaseEntry> recorded = ReleaseEntry.ReadReleaseFile(localReleases)
					.Where(r => r.Filename != release.Filename).ToList();
				recorded.Add(release);
				ReleaseEntry.WriteReleaseFile(recorded, localReleases);
				return appFolder;
			});
		}

		/// <summary>The shortcuts to the executable that exist in the given locations.</summary>
		public Dictionary<ShortcutLocation, string> GetShortcutsForExecutable(string exeName, ShortcutLocation locations)
		{
			var found = new Dictionary<ShortcutLocation, string>();
			foreach (KeyValuePair<ShortcutLocation, string> link in ShortcutPaths(exeName, locations))
			{
				if (File.Exists(link.Value))
					found[link.Key] = link.Value;
			}
			return found;
		}

		/// <summary>Writes the shortcuts; with updateOnly, only those that exist already are rewritten.</summary>
		public void CreateShortcutsForExecutable(string exeName, ShortcutLocation locations, bool updateOnly)
		{
			string target = LatestExecutable(exeName);
			foreach (string path in ShortcutPaths(exeName, locations).Values)
			{
				if (updateOnly && !File.Exists(path)) continue;
				Directory.CreateDirectory(Path.GetDirectoryName(path));
				var text = new StringBuilder();
				text.AppendLine("[InternetShortcut]");
				text.AppendLine("URL=" + new Uri(target).AbsoluteUri);
				text.AppendLine("WorkingDirectory=" + Path.GetDirectoryName(target));
				text.AppendLine("IconFile=" + target);
				text.AppendLine("IconIndex=0");
				File.WriteAllText(path, text.ToString());
			}
		}

		public void RemoveShortcutsForExecutable(string exeName, ShortcutLocation locations)
		{
			foreach (string path in ShortcutPaths(exeName, locations).Values)
			{
				if (File.Exists(path)) File.Delete(path);
			}
		}

		/// <summary>The executable in the newest app-&lt;version&gt; folder of the root, else beside the running program.</summary>
		private string LatestExecutable(string exeName)
		{
			string newest = null;
			if (Directory.Exists(RootAppDirectory))
			{
				newest = Directory.GetDirectories(RootAppDirectory, AppFolderPrefix + "*")
					.Select(d => new { Folder = d, Version = CurrentlyInstalledVersion(Path.Combine(d, exeName)) })
					.Where(d => d.Version != null && File.Exists(Path.Combine(d.Folder, exeName)))
					.OrderBy(d => d.Version).Select(d => d.Folder).LastOrDefault();
			}
			return Path.Combine(newest ?? RunningAppFolder(), exeName);
		}

		/// <summary>
		/// Where the shortcuts lie: Start menu\Programs\&lt;company&gt;\&lt;product&gt;.url and Desktop\&lt;product&gt;.url,
		/// named from the executable's version information. A location this system lacks is left out.
		/// </summary>
		private Dictionary<ShortcutLocation, string> ShortcutPaths(string exeName, ShortcutLocation locations)
		{
			string exe = LatestExecutable(exeName);
			string title = Path.GetFileNameWithoutExtension(exeName);
			string company = applicationName;
			if (File.Exists(exe))
			{
				FileVersionInfo info = FileVersionInfo.GetVersionInfo(exe);
				if (!string.IsNullOrWhiteSpace(info.ProductName)) title = info.ProductName;
				if (!string.IsNullOrWhiteSpace(info.CompanyName)) company = info.CompanyName;
			}
			var paths = new Dictionary<ShortcutLocation, string>();
			string startMenu = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu);
			if ((locations & ShortcutLocation.StartMenu) != 0 && startMenu.Length > 0)
				paths[ShortcutLocation.StartMenu] = Path.Combine(startMenu, "Programs", company, title + ".url");
			string desktop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
			if ((locations & ShortcutLocation.Desktop) != 0 && desktop.Length > 0)
				paths[ShortcutLocation.Desktop] = Path.Combine(desktop, title + ".url");
			return paths;
		}

		/// <summary>One updater at a time per root: the lock file is held until Dispose.</summary>
		private void AcquireUpdateLock()
		{
			if (updateLock != null) return;
			Directory.CreateDirectory(RootAppDirectory);
			updateLock = new FileStream(Path.Combine(RootAppDirectory, ".update-lock"), FileMode.OpenOrCreate,
				FileAccess.ReadWrite, FileShare.None, 1, FileOptions.DeleteOnClose);
		}

		public void Dispose()
		{
			updateLock?.Dispose();
			updateLock = null;
		}
	}
}
