namespace Lantetix.Excel.Functions.Model.UserLists
{
    using System.Collections.Generic;
    using Newtonsoft.Json;

    /// <summary>
    /// Contents of a watch list; both list and schema are required during deserialisation.
    /// </summary>
    public class UserListAttribute
    {
        [JsonProperty("list", Required = Required.Always)]
        public List<ListItem> List { get; set; }
    
        [JsonProperty("schema", Required = Required.Always)]
        public string Schema { get; set; }
    }
}
