// Stand-in for Squirrel.Windows' SquirrelAwareApp and EasyModeMixin: the install/update/uninstall hooks
// read from the command line ("--squirrel-install <version>" ...), and the one-call helpers over
// UpdateManager.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;

namespace Squirrel
{
	public static class SquirrelAwareApp
	{
		/// <summary>
		/// Runs the hook the arguments name. The install, update, obsolete and uninstall hooks get the
		/// version that follows and end the process afterwards; "--squirrel-firstrun" calls onFirstRun
		/// and lets the program go on.
		/// </summary>
		public static void HandleEvents(Action<Version> onInitialInstall = null, Action<Version> onAppUpdate = null,
			Action<Version> onAppObsoleted = null, Action<Version> onAppUninstall = null, Action onFirstRun = null)
		{
			string[] args = Environment.GetCommandLineArgs().Skip(1).ToArray();
			if (args.Length == 0) return;
			string hook = args[0].ToLowerInvariant();
			if (hook == "--squirrel-firstrun")
			{
				onFirstRun?.Invoke();
				return;
			}
			Action<Version> handler;
			switch (hook)
			{
				case "--squirrel-install": handler = onInitialInstall; break;
				case "--squirrel-updated": handler = onAppUpdate; break;
				case "--squirrel-obsolete": handler = onAppObsoleted; break;
				case "--squirrel-uninstall": handler = onAppUninstall; break;
				default: return;
			}
			Version version;
			if (args.Length < 2 || !Version.TryParse(args[1], out version))
				throw new ArgumentException(args[0] + " needs a version");
			handler?.Invoke(version);
			Environment.Exit(0);
		}
	}

	public static class EasyModeMixin
	{
		private static string ThisExeName
		{
			get { return Path.GetFileName((Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).Location); }
		}

		/// <summary>Start-menu and desktop shortcuts to the running program; during an update only existing ones are rewritten.</summary>
		public static void CreateShortcutForThisExe(this UpdateManager mgr)
		{
			bool updateOnly = Environment.GetCommandLineArgs().Any(a => a.Equals("--squirrel-updated", StringComparison.OrdinalIgnoreCase));
			mgr.CreateShortcutsForExecutable(ThisExeName, ShortcutLocation.StartMenu | ShortcutLocation.Desktop, updateOnly);
		}

		public static void RemoveShortcutForThisExe(this UpdateManager mgr)
		{
			mgr.RemoveShortcutsForExecutable(ThisExeName, ShortcutLocation.StartMenu | ShortcutLocation.Desktop);
		}

		/// <summary>Checks, downloads and applies what is newer; returns the release now installed (Nothing if none is known).</summary>
		public static async Task<ReleaseEntry> UpdateApp(this UpdateManager mgr)
		{
			UpdateInfo updates = await mgr.CheckForUpdate();
			if (updates.ReleasesToApply.Any())
			{
				await mgr.DownloadReleases(new[] { updates.ReleasesToApply.OrderBy(r => r.Version).Last() });
				await mgr.ApplyReleases(updates);
			}
			return updates.ReleasesToApply.Any() ? updates.FutureReleaseEntry : updates.CurrentlyInstalledVersion;
		}
	}
}
