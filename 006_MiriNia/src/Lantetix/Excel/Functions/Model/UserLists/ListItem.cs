namespace Lantetix.Excel.Functions.Model.UserLists
{
    using Newtonsoft.Json;

    /// <summary>
    /// One entry of a watch list; CompanyCode is the value written into cells.
    /// </summary>
    public class ListItem
    {
        [JsonProperty("isin")]
        public string Isin { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("sort")]
        public int Sort { get; set; }

        [JsonProperty("issuer_id")]
        public string IssuerId { get; set; }

        [JsonProperty("company_code")]
        public string CompanyCode { get; set; }
    }
}
