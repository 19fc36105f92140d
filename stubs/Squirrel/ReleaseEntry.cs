// Stand-in for Squirrel.Windows' ReleaseEntry and UpdateInfo: a line of a RELEASES file ("SHA1 file size",
// the file named "<package>-<version>[-full|-delta].nupkg") and the outcome of an update check.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Squirrel
{
	public class ReleaseEntry
	{
		private static readonly Regex FileNamePattern =
			new Regex(@"^(?<name>.+?)-(?<version>\d+(\.\d+){1,3})(?<kind>-full|-delta)?\.nupkg$", RegexOptions.IgnoreCase);

		public string SHA1 { get; }
		public string Filename { get; }
		public long Filesize { get; }
		public string PackageName { get; }
		public Version Version { get; }
		public bool IsDelta { get; }

		public ReleaseEntry(string sha1, string filename, long filesize)
		{
			Match m = FileNamePattern.Match(filename ?? "");
			if (!m.Success)
				throw new FormatException("Not a release package name: " + filename);
			SHA1 = sha1 ?? "";
			Filename = filename;
			Filesize = filesize;
			PackageName = m.Groups["name"].Value;
			Version = Version.Parse(m.Groups["version"].Value);
			IsDelta = m.Groups["kind"].Value.Equals("-delta", StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>The line of a RELEASES file: "SHA1 filename size".</summary>
		public string EntryAsString
		{
			get { return SHA1 + " " + Filename + " " + Filesize.ToString(CultureInfo.InvariantCulture); }
		}

		/// <summary>The entries of a RELEASES file, none if the file is absent; blank lines and '#' comments are skipped.</summary>
		internal static List<ReleaseEntry> ReadReleaseFile(string path)
		{
			var entries = new List<ReleaseEntry>();
			if (!File.Exists(path))
				return entries;
			foreach (string raw in File.ReadAllText(path).Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
			{
				string line = raw.Trim();
				if (line.Length == 0 || line.StartsWith("#")) continue;
				string[] parts = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
				if (parts.Length != 3)
					throw new FormatException("Invalid RELEASES line: " + line);
				entries.Add(new ReleaseEntry(parts[0], parts[1], long.Parse(parts[2], CultureInfo.InvariantCulture)));
			}
			return entries;
		}

		internal static void WriteReleaseFile(IEnumerable<ReleaseEntry> entries, string path)
		{
			File.WriteAllLines(path, entries.OrderBy(e => e.Version).Select(e => e.EntryAsString).ToArray());
		}
	}

	/// <summary>What CheckForUpdate found: the release installed now, the newest one offered and those newer than it.</summary>
	public class UpdateInfo
	{
		public ReleaseEntry CurrentlyInstalledVersion { get; }
		public ReleaseEntry FutureReleaseEntry { get; }
		public List<ReleaseEntry> ReleasesToApply { get; }

		internal UpdateInfo(ReleaseEntry current, IEnumerable<ReleaseEntry> available)
		{
			List<ReleaseEntry> full = available.Where(r => !r.IsDelta).OrderBy(r => r.Version).ToList();
			CurrentlyInstalledVersion = current;
			FutureReleaseEntry = full.LastOrDefault() ?? current;
			ReleasesToApply = full.Where(r => current == null || r.Version > current.Version).ToList();
		}
	}
}
