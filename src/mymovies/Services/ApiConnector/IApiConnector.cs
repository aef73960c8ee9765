/*
 * Lists the calls that fetch raw JSON text from the movie service; view models resolve it through
 * DependencyService and pass the text to IParser.
 */
using System.Threading.Tasks;

namespace MyMovies.Services.ApiConnector
{
    interface IApiConnector
    {
        Task<string> GetUpcomingMoviesAsync(int page = 1);
        Task<string> GetTopRatedMovies(int page = 1);
        Task<string> GetPopularMovies(int page = 1);
        Task<string> GetMovieCastAndCrew(int movieId);
        Task<string> GetMovieMemberInformation(int movieMemberId);
        Task<string> GetPersonMovies(int personId);
    }
}
