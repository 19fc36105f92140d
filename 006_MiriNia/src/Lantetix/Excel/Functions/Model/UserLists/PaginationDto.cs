namespace Lantetix.Excel.Functions.Model.UserLists
{
    using Newtonsoft.Json;

    /// <summary>
    /// Paging counts returned with the watch list reply.
    /// </summary>
    public class PaginationDto
    {
        [JsonProperty("size")]
        public int Size { get; set; }

        [JsonProperty("page_size")]
        public int PageSize { get; set; }
    }
}
