// Stand-in for the Lantetix terminal's automation object, which FenraLin and the add-in make by
// ProgId: "Ontrade.LantetixApplication" (the terminal) and "Obnelia.LantetixApplication" (the same
// object under the partner's name). There is no terminal here: the object answers from the
// terminal's settings file, ~/.local/share/Lantetix Terminal/terminal.ini (the user's local
// application data), where a user or a test sets what the terminal reports, one "key=value" a line:
//     user=demo                        the user signed in to the terminal (none: signed out)
//     features=JaltarelPlus,...        the licensed features; none when the line or file is missing
//     terminalToken=tok-...            the user's terminal token, handed to the services it signs in to
//     api=http://127.0.0.1:8765        the web API that GetToken signs in to
//     https://site.example/=http://127.0.0.1:8766/app/xlconnection.jsp
//                                      where GetFullURL sends the user for a site (else to the site itself)
// Only the members FenraLin (ClsAuthenticate, Mod_WebQuery.PartnerConnection) and the add-in call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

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

		/// <summary>Whether the user's licence holds the feature ("JaltarelPlus", "Jaltarel", "LantetixApplication.GetToken").</summary>
		public bool FeatureEnabled(string feature)
		{
			return Setting("features").Split(',').Any(f => string.Equals(f.Trim(), feature, StringComparison.OrdinalIgnoreCase));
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

		/// <summary>
		/// An access token of the web API for the signed-in user, through its direct access with the
		/// terminal token. 0 when one is given, 1 when signed out, unlicensed or refused.
		/// </summary>
		public int GetToken(string tokenId, string scope, string audience, out string token)
		{
			token = "";
			if (User.Length == 0 || !FeatureEnabled("LantetixApplication.GetToken") || Setting("api").Length == 0)
				return 1;
			string url = Setting("api").TrimEnd('/') + "/api/v1/directaccess?tkn=" + Uri.EscapeDataString(Setting("terminalToken"))
				+ "&usr=" + Uri.EscapeDataString(User) + "&nonce=" + Guid.NewGuid().ToString("N") + "&client=" + Uri.EscapeDataString(tokenId ?? "");
			try
			{
				using (WebClient client = new WebClient())
				{
					Match m = Regex.Match(client.UploadString(url, ""), "\"access_token\"\\s*:\\s*\"([^\"]+)\"");
					if (!m.Success)
						return 1;
					token = m.Groups[1].Value;
					return 0;
				}
			}
			catch (WebException)
			{
				return 1;
			}
		}
	}
}
