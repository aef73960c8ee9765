/*
 * Holds a person's details; the properties without attributes match JSON keys through Newtonsoft's
 * case-insensitive name lookup.
 */
using Newtonsoft.Json;

namespace MyMovies.Model
{
    public class Person
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public string Biography { get; set; }
        public string Birthday { get; set; }
        public string Deathday { get; set; }

        /// <summary>
        /// Relative path; PersonViewModel adds the base image URL in front.
        /// </summary>
        [JsonProperty("profile_path")]
        public string ImageUrl { get; set; }
    }
}
