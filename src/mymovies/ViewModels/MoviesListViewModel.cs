/*
 * Backs the movie list page. It fetches pages of one category, appends them to Movies and opens
 * the movie page when an item is selected. GetMoviesAsync and LoadMoreMovies share the category
 * and page fields. Navigation calls GetMoviesAsync with page 1, and each LoadMore command asks for
 * the next page of the same category.
 */
using MyMovies.Core;
using MyMovies.Model;
using MyMovies.Services.ApiConnector;
using MyMovies.Services.NavigationService;
using MyMovies.Services.Parser;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using Xamarin.Forms;

namespace MyMovies.ViewModels
{
    public class MoviesListViewModel : BindableObject
    {
        private readonly IApiConnector apiConnector;
        private readonly IParser parser;
        private readonly INavigationService navigationService;
        /// <summary>
        /// Category of the list on screen; GetMoviesAsync sets it and LoadMoreMovies reuses it.
        /// </summary>
        private MovieInformationEnum movieInformationEnum;
        /// <summary>
        /// Last page requested; it starts at 1 and moves back one if loading the next page fails.
        /// </summary>
        private int page = 1;
        private Command loadMore;
        private MovieInformation movieInformationSelected;

        public ObservableCollection<MovieInformation> Movies { get; set; }

        public MoviesListViewModel()
        {
            apiConnector = DependencyService.Get<IApiConnector>();
            parser = DependencyService.Get<IParser>();
            navigationService = DependencyService.Get<INavigationService>();
            // Exposed as LoadMore, this runs LoadMoreMovies each time the command executes.
            loadMore = new Command(LoadMoreMovies);
            Movies = new ObservableCollection<MovieInformation>();
        }

        public Command LoadMore
        {
            get { return loadMore; }
        }

        /// <summary>
        /// Each assignment opens the movie page, even for a repeat selection.
        /// </summary>
        public MovieInformation MovieInformationSelected
        {
            get { return movieInformationSelected; }
            set
            {
                movieInformationSelected = value;
                OnPropertyChanged("MovieInformationSelected");
                navigationService.navigateToMovieInformation(movieInformationSelected);
            }
        }


        /// <summary>
        /// Page 1 clears the list so a new category starts fresh, and higher pages append. The
        /// category and page are stored so LoadMore keeps requesting the next page of the same list.
        /// </summary>
        public async Task GetMoviesAsync(MovieInformationEnum typeOfMovieInformation, int page = 1)
        {
            movieInformationEnum = typeOfMovieInformation;
            this.page = page;
            if(page == 1)
            {
                Movies.Clear();
            }
            string movies = await GetMoviesJsonAsync(typeOfMovieInformation, page);
            List<MovieInformation> parsedMovies = await parser.getMoviesInformationFromJson(movies);
            // The additions run on the main thread because Movies is bound to the UI.
            await Device.InvokeOnMainThreadAsync(() =>
            {
                parsedMovies.ForEach(movie =>
                {
                    movie.ImageUrl = AppSettings.baseImageUrl + movie.ImageUrl;
                    Movies.Add(movie);
                });
            });
        }

        /// <summary>
        /// This is async void because Command takes an Action. The command cannot await it, so a
        /// failed load is caught here and steps the page back, and the next LoadMore asks for it again.
        /// </summary>
        private async void LoadMoreMovies()
        {
            // Trace: with page at 1 this requests 2; if that throws, page goes back to 1, so the
            // next call tries 2 again.
            page = page + 1; 
            try
            {
                await GetMoviesAsync(movieInformationEnum, page);
            }
            catch
            {
                page = page - 1;
            }
        }

        /// <summary>
        /// Maps each category to its endpoint and passes the page through.
        /// </summary>
        private async Task<string> GetMoviesJsonAsync(MovieInformationEnum typeOfMovieInformation, int page)
        {
            switch (typeOfMovieInformation)
            {
                case MovieInformationEnum.UpcomingMovies:
                    return await apiConnector.GetUpcomingMoviesAsync(page);
                case MovieInformationEnum.PopularMovies:
                    return await apiConnector.GetPopularMovies(page);
                case MovieInformationEnum.TopRatedMovies:
                    return await apiConnector.GetTopRatedMovies(page);
                default:
                    // Any other value falls back to upcoming movies at page 1, whatever page was
                    // asked for.
                    return await apiConnector.GetUpcomingMoviesAsync(1);
            }
        }
    }
}
