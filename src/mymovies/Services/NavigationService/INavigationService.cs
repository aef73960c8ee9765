/*
 * Declares one method per page the app can open; view models call these on a selection or a
 * command instead of building pages themselves.
 */
using MyMovies.Core;
using MyMovies.Model;
using MyMovies.ViewModels;
using MyMovies.Views;
using Xamarin.Forms;

namespace MyMovies.Services.NavigationService
{
    public interface INavigationService
    {
        void navigateToMoviesList(MovieInformationEnum movieInformationEnum);
        void navigateToMovieInformation(MovieInformation movieInformation);
        void navigateToMovieMembers(int movieId, bool showCast);
        void navigateToMovieMemberInformation(int personId);
        void navigateToPersonMoviesInformation(int personId, bool personMoviesAsActor);
    }
}
