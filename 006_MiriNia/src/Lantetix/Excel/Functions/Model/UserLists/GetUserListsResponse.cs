namespace Lantetix.Excel.Functions.Model.UserLists
{
    using System.Collections.Generic;

    using Newtonsoft.Json;

    /// <summary>
    /// Top-level reply listing the user's watch lists, with metadata and pagination alongside.
    /// </summary>
    public class GetUserListsResponse
    {
        [JsonProperty("_meta")]
        public MetaDto Meta { get; set; }

        [JsonProperty("_data")]
        public List<DataItemDto> Data { get; set; }

        [JsonProperty("_pagination")]
        public PaginationDto Pagination { get; set; }
    }
}
