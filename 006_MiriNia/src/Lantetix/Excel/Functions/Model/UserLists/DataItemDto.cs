namespace Lantetix.Excel.Functions.Model.UserLists
{
    using Newtonsoft.Json;

    /// <summary>
    /// Wraps a single watch list; deserialisation fails if node is absent.
    /// </summary>
    public class DataItemDto
    {
        [JsonProperty("node", Required = Required.Always)]
        public UserListDto Node { get; set; }
    }
}
