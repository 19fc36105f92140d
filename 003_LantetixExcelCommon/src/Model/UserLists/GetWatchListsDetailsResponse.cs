using System;
using System.Collections.Generic;

namespace Lantetix.Excel.Common.Model.UserLists
{
	/// <summary>The reply of /api/v1/get-user-lists-details: the user's lists with their size and last change.</summary>
	public class GetWatchListsDetailsResponse
	{
		public List<WatchListDetailsDto> Data { get; set; }
	}

	public class WatchListDetailsDto
	{
		public string Name { get; set; }
		/// <summary>The number of companies in the list.</summary>
		public int Size { get; set; }
		/// <summary>When the list was last changed.</summary>
		public DateTime Date { get; set; }
	}

	/// <summary>The body of /api/v1/get-user-list-by-name.</summary>
	public class GetWatchListDetailsRequest
	{
		public string ListName { get; set; }

		public GetWatchListDetailsRequest(string listName)
		{
			ListName = listName;
		}
	}
}
