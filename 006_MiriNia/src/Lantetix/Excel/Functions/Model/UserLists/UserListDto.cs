namespace Lantetix.Excel.Functions.Model.UserLists
{
    using Newtonsoft.Json;

    /// <summary>
    /// Id is what GetUserList is called with; Name is what the list view shows.
    /// </summary>
    public class UserListDto
    {
        [JsonProperty("id", Required = Required.Always)]
        public string Id { get; set; }

        [JsonProperty("name", Required = Required.Always)]
        public string Name { get; set; }

        [JsonProperty("attributes")]
        public UserListAttribute Attributes { get; set; }
    }
}
