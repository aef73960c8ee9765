/*
 * Wraps a MovieInformation for binding and offers two commands that open that movie's members.
 * Each passes the movie's Id and a flag that is true for cast and false for crew.
 */
using MyMovies.Model;
using MyMovies.Services.NavigationService;
using Xamarin.Forms;

namespace MyMovies.ViewModels
{
    public class MovieInformationViewModel : BindableObject
    {

        private MovieInformation movieInformation;
        private Command showCast;
        private Command showCrew;
        private readonly INavigationService navigationService;

        public MovieInformationViewModel(MovieInformation movieInformation)
        {
            this.movieInformation = movieInformation;
            showCast = new Command(ExecuteShowCast);
            showCrew = new Command(ExecuteShowCrew);
            this.navigationService = DependencyService.Get<INavigationService>();
        }

        public Command ShowCast { get => showCast; }

        public Command ShowCrew { get => showCrew; }

        /// <summary>
        /// Both handlers read movieInformation when they execute, not at construction, so a value
        /// assigned through the MovieInformation property changes the Id they send.
        /// </summary>
        private void ExecuteShowCrew(object obj)
        {
            this.navigationService.navigateToMovieMembers(movieInformation.Id, false);
        }

        private void ExecuteShowCast(object obj)
        {
            this.navigationService.navigateToMovieMembers(movieInformation.Id, true);
        }

        public MovieInformation MovieInformation { get => movieInformation; set => movieInformation = value; }
    }
}
