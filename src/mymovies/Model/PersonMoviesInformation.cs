/*
 * A movie from a person's credits, plus the role: the character played, or the job for crew.
 */
using Newtonsoft.Json;

namespace MyMovies.Model
{
    public class PersonMoviesInformation: MovieInformation
    {
        [JsonProperty("character")]
        public string Performance { get; set; }

        [JsonProperty("job")]
        string performance2 { set { Performance = value; } }
    }
}
