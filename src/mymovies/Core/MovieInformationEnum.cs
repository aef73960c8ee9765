/*
 * Names the three movie lists that MoviesListViewModel can fetch and page through.
 */
namespace MyMovies.Core
{
    public enum MovieInformationEnum
    {
        UpcomingMovies,
        PopularMovies,
        TopRatedMovies
    }
}
