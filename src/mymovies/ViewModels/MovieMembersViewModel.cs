/*
 * Backs the movie members page. It fetches a movie's credits, keeps either the cast or the crew
 * list depending on showCast, and exposes that list in MovieMembers for binding. Choosing a member
 * opens that person's page. movieId and showCast are fixed at construction, and the list stays
 * empty until LoadMovieMembers runs.
 */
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
    public class MovieMembersViewModel : BindableObject
    {
        private MovieMember movieMemberSelected;
        private int movieId;
        private bool showCast;
        private readonly IApiConnector apiConnector;
        private readonly IParser parser;
        private readonly INavigationService navigationService;

        public ObservableCollection<MovieMember> MovieMembers { get; set; }

        public MovieMembersViewModel(int movieId, bool showCast)
        {
            this.movieId = movieId;
            this.showCast = showCast;
            apiConnector = DependencyService.Get<IApiConnector>();
            parser = DependencyService.Get<IParser>();
            navigationService = DependencyService.Get<INavigationService>();
            MovieMembers = new ObservableCollection<MovieMember>();
        }

        /// <summary>
        /// Each assignment opens the person's page, even when the same member is selected again.
        /// </summary>
        public MovieMember MovieMemberSelected
        {
            get { return movieMemberSelected; }
            set
            {
                movieMemberSelected = value;
                OnPropertyChanged("MovieMemberSelected");
                navigationService.navigateToMovieMemberInformation(movieMemberSelected.Id);
            }
        }

        /// <summary>
        /// When showCast is true this reads the "cast" array, and when false the "crew" array; both
        /// fetch the same credits reply.
        /// </summary>
        public async Task LoadMovieMembers()
        {
            if (showCast)
            {
                await LoadMovieCast(movieId);
            }
            else
            {
                await LoadMovieCrew(movieId);
            }
        }

        private async Task LoadMovieCast(int movieId)
        {
            string movieMembers = await apiConnector.GetMovieCastAndCrew(movieId);
            List<MovieMember> movieMembersParsed = await parser.getMovieCastFromJson(movieMembers);
            await SaveMovieMembers(movieMembersParsed);
        }

        private async Task LoadMovieCrew(int movieId)
        {
            string movieMembers = await apiConnector.GetMovieCastAndCrew(movieId);
            List<MovieMember> movieMembersParsed = await parser.getMovieCrewFromJson(movieMembers);
            await SaveMovieMembers(movieMembersParsed);
        }

        /// <summary>
        /// Replaces the list. Clear runs on the calling thread, then the additions run on the main
        /// thread because the bound collection updates the UI.
        /// </summary>
        private async Task SaveMovieMembers(List<MovieMember> movieMembers)
        {
            MovieMembers.Clear();
            await Device.InvokeOnMainThreadAsync(() =>
            {
                movieMembers.ForEach(movieMember =>
                {
                    // Example: a profile path "/a.jpg" becomes baseImageUrl + "/a.jpg"; a null
                    // path leaves just the base URL.
                    movieMember.ImageUrl = AppSettings.baseImageUrl + movieMember.ImageUrl;
                    MovieMembers.Add(movieMember);
                });
            });
        }
    }

}
