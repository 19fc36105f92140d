/*
 * Plain data classes for an autocomplete search. A request carries the search text, an active-only
 * flag and an optional result limit. A response wraps one data block that echoes the search and
 * holds the list of matching results.
 */
namespace Lantetix.Excel.Common.Model
{
	using System.Collections.Generic;

	public class AutocompleteData
	{
		public int entity { get; set; } 
		public string search { get; set; }
		public int count { get; set; }
		public List<AutocompleteResult> results { get; set; }
	}
	
	public class AutocompleteRequest
	{
		public string search { get; set; }
		/// <summary>
		/// Defaults to false, so a request that never sets it does not ask for active-only matches.
		/// </summary>
		public bool activeOnly { get; set; } = false;
		/// <summary>
		/// Nullable so the limit can be left unset, separate from any explicit number.
		/// </summary>
		public int? limit { get; set; }
	}
	
	public class AutocompleteResponse
	{
		public AutocompleteData data { get; set; }
        
	}

	public class AutocompleteResult
	{
		public string ticker { get; set; }
		public string sector { get; set; }
		/// <summary>
		/// Unlike the single-valued fields, isin, lantetix_code and alias_name are lists, so one
		/// result can carry several of each.
		/// </summary>
		public List<string> isin { get; set; }
		public string name { get; set; }
		public string id { get; set; }
		public string lantetix_sector_code { get; set; }
		public List<string> lantetix_code { get; set; }
		public List<string> alias_name { get; set; }
		public string country_code { get; set; }
	}
}
