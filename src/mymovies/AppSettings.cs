/*
 * Static API key and URLs for the movie database API.
 */
namespace MyMovies
{
    public static class AppSettings
    {
        public static string apiKey = "YOUR_TMDB_API_KEY";
        public static string baseUrl = System.Environment.GetEnvironmentVariable("MYMOVIES_BASE_URL") ?? "https://api.themoviedb.org/3/";
        public static string baseImageUrl = "https://image.tmdb.org/t/p/w500/";
        /// <summary>
        /// Computed once when the type initializes, so later changes to baseUrl do not update it.
        /// </summary>
        public static string baseMoviesUrl = baseUrl + "movie/";
    }
}
