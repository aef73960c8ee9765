/*
 * Exposes four commands for binding from a view. Three of them ask the navigation service to open
 * a movie list for upcoming, popular or top-rated movies. That service is resolved through the
 * Xamarin.Forms DependencyService when the view model is constructed.
 */
using MyMovies.Core;
using MyMovies.Services.NavigationService;
using Xamarin.Forms;

namespace MyMovies.ViewModels
{
    public class MainPageViewModel
    {

        private readonly INavigationService navigationService;

        public MainPageViewModel()
        {
            // Resolved once here and shared by every Execute handler below, so the service must be
            // registered before this constructor runs.
            this.navigationService = DependencyService.Get<INavigationService>();
            upcomingCommand = new Command(ExecuteUpcoming, CanExecute);
            popularCommand = new Command(ExecutePopular, CanExecute);
            topCommand = new Command(ExecuteTopRated, CanExecute);
            searcherCommand = new Command(ExecuteSearcher, CanExecute);
        }

        private Command upcomingCommand;
        public Command UpcomingCommand { get => upcomingCommand; }

        private Command popularCommand;
        public Command PopularCommand { get => popularCommand; }

        private Command topCommand;
        public Command TopCommand { get => topCommand; }

        private Command searcherCommand;
        public Command SearcherCommand { get => searcherCommand; }

        /// <summary>
        /// All four commands share this check, and because it returns true, bound controls stay
        /// enabled.
        /// </summary>
        private bool CanExecute(object arg)
        {
            return true;
        }

        private void ExecuteUpcoming(object obj)
        {
            // The three navigating handlers differ only in the MovieInformationEnum value they
            // pass to navigateToMoviesList, and each ignores its command parameter.
            this.navigationService.navigateToMoviesList(MovieInformationEnum.UpcomingMovies);
        }

        private void ExecuteTopRated(object obj)
        {
            this.navigationService.navigateToMoviesList(MovieInformationEnum.TopRatedMovies);
        }

        private void ExecutePopular(object obj)
        {
            this.navigationService.navigateToMoviesList(MovieInformationEnum.PopularMovies);
        }

        private void ExecuteSearcher(object obj)
        {
            
        }
    }
}
