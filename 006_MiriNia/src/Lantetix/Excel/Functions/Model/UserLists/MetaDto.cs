namespace Lantetix.Excel.Functions.Model.UserLists
{
    using Newtonsoft.Json;

    /// <summary>
    /// Response metadata about caching and timing; nothing shown here reads it.
    /// </summary>
    public class MetaDto
    {
        [JsonProperty("size")]
        public int Size { get; set; }

        [JsonProperty("cached")]
        public bool Cached { get; set; }

        [JsonProperty("expire")]
        public int Expire { get; set; }

        [JsonProperty("page_size")]
        public int PageSize { get; set; }

        [JsonProperty("cache_source")]
        public string CacheSource { get; set; }

        [JsonProperty("cache_type")]
        public string CacheType { get; set; }

        [JsonProperty("request_timestamp")]
        public double RequestTimestamp { get; set; }

        [JsonProperty("elapsed_time")]
        public int ElapsedTime { get; set; }
    }
}
