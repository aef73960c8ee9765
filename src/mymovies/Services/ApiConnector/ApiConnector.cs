/*
 * Builds request URLs for the movie service from AppSettings and returns each response body as raw
 * JSON text for Parser to read. Each public method only builds a URL and hands it to DoRequest,
 * which sends it through the one shared static HttpClient.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;

namespace MyMovies.Services.ApiConnector
{
    public class ApiConnector: IApiConnector
    {
        // One client for every request, so its connections are reused rather than piling up.
        static readonly HttpClient client = new HttpClient();

        /// <summary>
        /// The page number is sent unchanged, so 1 is the first page of results;
        /// MoviesListViewModel raises it for LoadMore.
        /// </summary>
        public async Task<string> GetUpcomingMoviesAsync(int page = 1)
        {
            string url = AppSettings.baseUrl + "movie/upcoming?api_key=" + AppSettings.apiKey + "&page=" + page;
            return await DoRequest(url);
        }

        public async Task<string> GetTopRatedMovies(int page = 1)
        {
            string url = AppSettings.baseUrl + "movie/top_rated?api_key=" + AppSettings.apiKey + "&page=" + page;
            return await DoRequest(url);
        }

        public async Task<string> GetPopularMovies(int page = 1)
        {
            string url = AppSettings.baseUrl + "movie/popular?api_key=" + AppSettings.apiKey + "&page=" + page;
            return await DoRequest(url);
        }

        /// <summary>
        /// One credits reply carries both cast and crew, and callers choose which part to parse.
        /// </summary>
        public async Task<string> GetMovieCastAndCrew(int movieId)
        {
            string url = AppSettings.baseMoviesUrl + movieId + "/credits?api_key=" + AppSettings.apiKey;
            return await DoRequest(url);
        }

        public async Task<string> GetMovieMemberInformation(int movieMemberId)
        {
            string url = AppSettings.baseUrl + "person/" + movieMemberId + "?api_key=" + AppSettings.apiKey;
            return await DoRequest(url);
        }

        /// <summary>
        /// As with movie credits, one reply holds both the acting and the crew lists for the
        /// person.
        /// </summary>
        public async Task<string> GetPersonMovies(int personId)
        {
            string url = AppSettings.baseUrl + "person/" + personId + "/movie_credits?api_key=" + AppSettings.apiKey;
            return await DoRequest(url);
        }

        /// <summary>
        /// Reads the whole body into a string before the using block disposes the response, so
        /// callers receive only text.
        /// </summary>
        async Task<string> DoRequest(string url)
        {
            using (var response = await client.GetAsync(url))
            {
                return await response.Content.ReadAsStringAsync();
            }
        }
    }
}
