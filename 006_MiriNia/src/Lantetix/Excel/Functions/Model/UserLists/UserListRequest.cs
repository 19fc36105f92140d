namespace Lantetix.Excel.Functions.Model.UserLists
{
    using Newtonsoft.Json;

    /// <summary>
    /// Serialised as watchListId even though the property is private, because of the JsonProperty
    /// attribute.
    /// </summary>
    public class UserListRequest
    {
        [JsonProperty("watchListId")]
        private string WatchListId { get; set; }

        public UserListRequest(string listId)
        {
            WatchListId = listId;
        }
    }
}
