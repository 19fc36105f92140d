// Stand-in for the Lantetix portfolio service that FenraLin's ClsLantetixPortfolios calls (see
// Program.cs), at /portfolio, with Basic authentication by a user and password of the data set (the
// terminal's login that FenraLin keeps as lantetixLogin and lantetixPwd):
//   GET                the user's portfolios: {"md_list_all_response": [{list, description}]}
//   GET ?list=name     one portfolio: {"md_get_user_list_response": {list, currency, positions, cash, other}},
//                      each position's instrument with its type (see Content)
//   POST               a new portfolio, the body {"md_save_user_list_request": {list, currency, positions, cash, other}}
//   PUT                the same body, replacing a portfolio of that name
//   DELETE ?list=name  removes a portfolio
// The portfolios of portal-data.json are the start; changes last while the server runs.
using System;
using System.Linq;
using System.Text;
using LantetixWebApi;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace AnalyticsPortal
{
	internal class Portfolios
	{
		private readonly PortalData data;

		public Portfolios(PortalData data)
		{
			this.data = data;
		}

		public Reply Serve(string method, string name, string authorization, string body)
		{
			User user = SignedIn(authorization);
			if (user == null)
				return Json(401, new { error = "Unauthorized" });
			lock (data.Portfolios)
			{
				Portfolio found = data.Portfolios.FirstOrDefault(p => p.Owner == user.Name && DataSet.Same(p.List, name));
				switch (method)
				{
					case "GET" when name == null:
						return Json(200, new { md_list_all_response = data.Portfolios.Where(p => p.Owner == user.Name).Select(p => new { list = p.List, description = p.Description }) });
					case "GET":
						return found == null ? NotFound(name) : Json(200, new { md_get_user_list_response = Content(found) });
					case "DELETE":
						if (found == null)
							return NotFound(name);
						data.Portfolios.Remove(found);
						return Json(200, new { md_delete_user_list_response = new { list = found.List, status = "deleted" } });
					case "POST":
					case "PUT":
						JObject request;
						try
						{
							request = JObject.Parse(body)["md_save_user_list_request"] as JObject;
						}
						catch (JsonReaderException)
						{
							request = null;
						}
						string list = (string)request?["list"];
						if (string.IsNullOrWhiteSpace(list) || string.IsNullOrWhiteSpace((string)request["currency"]))
							return Json(400, new { error = "md_save_user_list_request needs a list and a currency" });
						Portfolio existing = data.Portfolios.FirstOrDefault(p => p.Owner == user.Name && DataSet.Same(p.List, list));
						if (method == "POST" && existing != null)
							return Json(409, new { error = "Portfolio [" + list + "] exists" });
						if (method == "PUT" && existing == null)
							return NotFound(list);
						Portfolio saved = new Portfolio
						{
							Owner = user.Name, List = list, Currency = (string)request["currency"], Positions = request["positions"] as JArray,
							Cash = request["cash"] as JArray, Other = request["other"] as JArray
						};
						saved.Description = (saved.Positions?.Count ?? 0) + " positions in " + saved.Currency + ", saved " + DateTime.Now.ToString("yyyy-MM-dd HH:mm");
						data.Portfolios.Remove(existing);
						data.Portfolios.Add(saved);
						return Json(200, new { md_save_user_list_response = new { list, status = method == "POST" ? "created" : "updated" } });
					default:
						return Json(405, new { error = "Method " + method + " not allowed" });
				}
			}
		}

		private User SignedIn(string authorization)
		{
			if (authorization == null || !authorization.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
				return null;
			string[] pair;
			try
			{
				pair = Encoding.ASCII.GetString(Convert.FromBase64String(authorization.Substring(6).Trim())).Split(new[] { ':' }, 2);
			}
			catch (FormatException)
			{
				return null;
			}
			return pair.Length == 2 ? data.Web.Users.FirstOrDefault(u => DataSet.Same(u.Name, pair[0]) && u.Password == pair[1]) : null;
		}

		/// <summary>
		/// A portfolio as the service gives it. A position stored without an instrument type takes the
		/// catalogue's: an instrument (feed code:ticker) that a company of the data set lists is a share.
		/// </summary>
		private JObject Content(Portfolio p)
		{
			var content = new JObject { ["list"] = p.List, ["currency"] = p.Currency };
			foreach (JObject instrument in p.Positions?.Select(position => position["instrument"]).OfType<JObject>() ?? Enumerable.Empty<JObject>())
			{
				string code = data.Feeds.TryGetValue((int?)instrument["feed"] ?? 0, out string feed) ? feed + ":" + instrument["ticker"] : null;
				if (instrument["instrument_type"] == null && data.Web.Companies.Any(c => c.InstrumentCodes.Contains(code)))
					instrument["instrument_type"] = "share";
			}
			if (p.Positions != null)
				content["positions"] = p.Positions;
			if (p.Cash != null)
				content["cash"] = p.Cash;
			if (p.Other != null)
				content["other"] = p.Other;
			return content;
		}

		private static Reply NotFound(string name)
		{
			return Json(404, new { error = "No portfolio [" + name + "]" });
		}

		private static Reply Json(int status, object value)
		{
			return new Reply(status, "application/json", JsonConvert.SerializeObject(value));
		}
	}
}
