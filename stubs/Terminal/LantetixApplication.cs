// Stand-in for the Lantetix terminal's automation object, which FenraLin and the add-in make by
// ProgId: "Ontrade.LantetixApplication" (the terminal) and "Obnelia.LantetixApplication" (the same
// object under the partner's name). There is no terminal here: the object answers from the
// terminal's settings file, ~/.local/share/Lantetix Terminal/terminal.ini (the user's local
// application data), where a user or a test sets what the terminal reports, one "key=value" a line:
//     user=demo                        the user signed in to the terminal (none: signed out)
//     terminalToken=tok-...            the user's terminal token, handed to the services it signs in to
//     https://site.example/=http://127.0.0.1:8766/app/xlconnection.jsp
//                                      where GetFullURL sends the user for a site (else to the site itself)
// The terminal's licences are not had here: it grants no licensed feature, so the callers' licence
// checks refuse. Only the members FenraLin (ClsAuthenticate, Mod_WebQuery.PartnerConnection) and the
// add-in call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace LantetixTerminal
{
	[ProgId("Ontrade.LantetixApplication")]
	public class OntradeApplication : TerminalApplication
	{
	}

	[ProgId("Obnelia.LantetixApplication")]
	public class ObneliaApplication : TerminalApplication
	{
	}

	public abstract class TerminalApplication
	{
		public static readonly string SettingsFile = Path.Combine(
			Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Lantetix Terminal", "terminal.ini");

		private readonly Dictionary<string, string> settings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

		protected TerminalApplication()
		{
			if (!File.Exists(SettingsFile))
				return;
			foreach (string line in File.ReadAllLines(SettingsFile))
			{
				int eq = line.StartsWith("http", StringComparison.OrdinalIgnoreCase) ? line.IndexOf('=', line.IndexOf("//", StringComparison.Ordinal) + 2) : line.IndexOf('=');
				if (eq > 0 && !line.TrimStart().StartsWith("#"))
					settings[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Trim();
			}
		}

		private string User => Setting("user");

		private string Setting(string key)
		{
			return settings.TryGetValue(key, out string value) ? value : "";
		}

		/// <summary>Whether the user's licence holds the feature ("JaltarelPlus", "Jaltarel", "LantetixApplication.GetToken"): never here.</summary>
		public bool FeatureEnabled(string feature)
		{
			return false;
		}

		/// <summary>1 when a user is signed in to the terminal, else 0.</summary>
		public int GetLoggedInState(object reserved)
		{
			return User.Length > 0 ? 1 : 0;
		}

		/// <summary>
		/// The address that signs the terminal's user in to a site: the site's sign-in address (or
		/// the site) with the user, the user's terminal token and a fresh nonce; "" when signed out.
		/// </summary>
		public string GetFullURL(string url)
		{
			if (User.Length == 0)
				return "";
			string target = settings.TryGetValue(url ?? "", out string mapped) ? mapped : url;
			return target + (target.Contains("?") ? "&" : "?") + "usr=" + Uri.EscapeDataString(User)
				+ "&tkn=" + Uri.EscapeDataString(Setting("terminalToken")) + "&nonce=" + Guid.NewGuid().ToString("N");
		}
	}
}
