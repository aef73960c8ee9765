/*
 * Holds one movie from a list or credits reply, with JSON keys mapped to properties by Newtonsoft
 * attributes.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace MyMovies.Model
{
    public class MovieInformation
    {
        [JsonProperty(PropertyName = "id")]
        public int Id { get; set; }

        [JsonProperty(PropertyName = "title")]
        public string Title { get; set; }

        /// <summary>
        /// Genre ids arrive as JSON numbers, and Newtonsoft stores each one as its string form
        /// here.
        /// </summary>
        [JsonProperty(PropertyName = "genre_ids")]
        public IEnumerable<string> Genres { get; set; }

        [JsonProperty(PropertyName = "overview")]
        public string Overview { get; set; }

        [JsonProperty(PropertyName = "vote_average")]
        public float Average { get; set; }

        [JsonProperty(PropertyName = "vote_count")]
        public int VoteCount { get; set; }

        [JsonProperty(PropertyName = "release_date")]
        public string ReleaseDate { get; set; }

        /// <summary>
        /// Starts as the relative poster path; the view models prefix AppSettings.baseImageUrl
        /// before display.
        /// </summary>
        [JsonProperty(PropertyName = "poster_path")]
        public string ImageUrl { get; set; }
    }
}
