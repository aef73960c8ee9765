/*
 * Each method parses the reply into a JObject on the calling thread, takes out one named array and
 * deserializes that array into a list on the thread pool through Task.Run. Person details are the
 * exception and deserialize the whole reply. If a named key is absent, the indexer returns null
 * and ToString throws a NullReferenceException.
 */
using MyMovies.Model;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace MyMovies.Services.Parser
{
    public class Parser : IParser
    {
        public async Task<List<MovieInformation>> getMoviesInformationFromJson(string moviesJson)
        {
            JObject MovieData = JObject.Parse(moviesJson);
            // "results" holds one page of movies from the list endpoints.
            return await Task.Run(() => JsonConvert.DeserializeObject<List<MovieInformation>>(MovieData["results"].ToString()));
        }

        public async Task<List<MovieMember>> getMovieCastFromJson(string movieMemberJson)
        {
            JObject MovieData = JObject.Parse(movieMemberJson);
            return await Task.Run(() => JsonConvert.DeserializeObject<List<MovieMember>>(MovieData["cast"].ToString()));
        }

        public async Task<List<MovieMember>> getMovieCrewFromJson(string movieMemberJson)
        {
            JObject MovieData = JObject.Parse(movieMemberJson);
            // Reads the same credits reply as getMovieCastFromJson; only the key differs.
            return await Task.Run(() => JsonConvert.DeserializeObject<List<MovieMember>>(MovieData["crew"].ToString()));
        }

        public async Task<Person> getPersonInformationFromJson(string movieMemberJson)
        {
            return await Task.Run(() => JsonConvert.DeserializeObject<Person>(movieMemberJson));
        }

        public async Task<List<PersonMoviesInformation>> getPersonMoviesAsActor(string personMoviesInformationJson)
        {
            JObject MovieData = JObject.Parse(personMoviesInformationJson);
            // Cast entries carry "character" and crew entries carry "job", and both end up in
            // Performance.
            return await Task.Run(() => JsonConvert.DeserializeObject<List<PersonMoviesInformation>>(MovieData["cast"].ToString()));
        }

        public async Task<List<PersonMoviesInformation>> getPersonMoviesAsCrewMember(string personMoviesInformationJson)
        {
            JObject MovieData = JObject.Parse(personMoviesInformationJson);
            return await Task.Run(() => JsonConvert.DeserializeObject<List<PersonMoviesInformation>>(MovieData["crew"].ToString()));
        }
    }
}
