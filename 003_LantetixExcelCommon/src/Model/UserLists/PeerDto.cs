using System.Collections.Generic;
using Lantetix.Excel.Common.Business;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace Lantetix.Excel.Common.Model.UserLists
{
	/// <summary>One company of a peer group or of a user list, as 007 AdapterService reads it.</summary>
	public class PeerDto
	{
		public string CompanyCode { get; set; }
		public string CompanyName { get; set; }
		public string CountryCodeThreeLetter { get; set; }
		public string Isin { get; set; }
		public string Ticker { get; set; }
	}

	/// <summary>The body of /api/v1/peer: the kind of peer group (sent by name) and the company.</summary>
	public class PeerRequest
	{
		[JsonConverter(typeof(StringEnumConverter))]
		public AppFolder.PeerTypeEnum PeerType { get; set; }
		public string CompanyCode { get; set; }

		public PeerRequest(AppFolder.PeerTypeEnum peerType, string companyCode)
		{
			PeerType = peerType;
			CompanyCode = companyCode;
		}
	}

	/// <summary>The reply of /api/v1/peer and /api/v1/get-user-list-by-name.</summary>
	public class PeerResponse
	{
		public List<PeerDto> Data { get; set; }
	}
}
