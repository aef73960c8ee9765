/*
 * Turns raw JSON text from IApiConnector into model objects; each method reads one part of a
 * reply, such as the results list or the cast or crew array.
 */
using MyMovies.Model;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace MyMovies.Services.Parser
{
    public interface IParser
    {
        Task<List<MovieInformation>> getMoviesInformationFromJson(string moviesJson);
        Task<List<MovieMember>> getMovieCastFromJson(string movieMemberJson);
        Task<List<MovieMember>> getMovieCrewFromJson(string movieMemberJson);
        Task<Person> getPersonInformationFromJson(string movieMemberJson);
        Task<List<PersonMoviesInformation>> getPersonMoviesAsActor(string personMoviesInformationJson);
        Task<List<PersonMoviesInformation>> getPersonMoviesAsCrewMember(string personMoviesInformationJson);
    }
}
