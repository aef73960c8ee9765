/*
 * Holds one cast or crew entry from a movie's credits reply.
 */
using Newtonsoft.Json;

namespace MyMovies.Model
{
    public class MovieMember
    {
        [JsonProperty("id")]
        public int Id { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("character")]
        public string Performance { get; set; }

        /// <summary>
        /// Private write-only target for "job", so crew entries fill Performance the same way
        /// "character" does for cast.
        /// </summary>
        [JsonProperty("job")]
        string performance2 { set { Performance = value; } }

        [JsonProperty("profile_path")]
        public string ImageUrl { get; set; }
    }
}
