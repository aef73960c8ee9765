/*
 * Opens each page by building its view, binding a new view model as BindingContext and pushing the
 * view onto the main page's navigation stack. The pages differ in when their data loads. The movie
 * list is pushed first and filled afterward. Both person pages load before they are pushed, so
 * they appear already filled.
 */
using MyMovies.Core;
using MyMovies.Model;
using MyMovies.ViewModels;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;
using MyMovies.Views;


namespace MyMovies.Services.NavigationService
{
    public class NavigationService : INavigationService
    {
        public void navigateToMovieInformation(MovieInformation movieInformation)
        {
            MovieInformationViewModel movieInformationViewModel = new MovieInformationViewModel(movieInformation);
            MovieInformationView movieInformationView = new MovieInformationView();
            movieInformationView.Title = "Movie information";
            movieInformationView.BindingContext = movieInformationViewModel;
            // PushAsync is not awaited, so this returns as soon as the push starts.
            Application.Current.MainPage.Navigation.PushAsync(movieInformationView);
        }

        /// <summary>
        /// This is async void, so callers carry on before the list has loaded.
        /// </summary>
        public async void navigateToMoviesList(MovieInformationEnum movieInformationEnum)
        {
            MoviesListViewModel moviesListViewModel = new MoviesListViewModel();
            MoviesListView moviesListView = new MoviesListView();
            moviesListView.Title = "Movies";
            moviesListView.BindingContext = moviesListViewModel;
            // Pushing before loading shows an empty list at once, and items appear as
            // GetMoviesAsync adds them.
            await Application.Current.MainPage.Navigation.PushAsync(moviesListView);
            await moviesListViewModel.GetMoviesAsync(movieInformationEnum);
        }

        public void navigateToMovieMembers(int movieId, bool showCast)
        {
            // The view receives the ids directly, and no BindingContext is set here.
            MovieMembersView membersView = new MovieMembersView(movieId, showCast);
            membersView.Title = "Movie members";
            Application.Current.MainPage.Navigation.PushAsync(membersView);
        }

        public async void navigateToMovieMemberInformation(int personId)
        {
            PersonViewModel personViewModel = new PersonViewModel(personId);
            PersonView personView = new PersonView();
            personView.Title = "Information";
            personView.BindingContext = personViewModel;
            // Loading before the push means a failed request leaves the current page in place.
            await personViewModel.LoadPersonInformation();
            await Application.Current.MainPage.Navigation.PushAsync(personView);
        }

        public async void navigateToPersonMoviesInformation(int personId, bool personMoviesAsActor)
        {
            PersonMoviesInformationViewModel personMoviesViewModel = new PersonMoviesInformationViewModel(personId, personMoviesAsActor);
            PersonMoviesInformationView personMoviesView = new PersonMoviesInformationView();
            personMoviesView.Title = "Movies";
            personMoviesView.BindingContext = personMoviesViewModel;
            await personMoviesViewModel.LoadPersonMovies();
            await Application.Current.MainPage.Navigation.PushAsync(personMoviesView);
        }
    }
}
