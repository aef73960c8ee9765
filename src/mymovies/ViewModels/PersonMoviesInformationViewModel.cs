/*
 * Backs a person's filmography page. It fetches the person's movie credits, keeps the acting or
 * the crew list depending on showMoviesAsActor, and fills PersonMovies for binding. Selecting an
 * entry opens the movie page, passed as a MovieInformation because PersonMoviesInformation derives
 * from it. NavigationService awaits LoadPersonMovies before pushing this page, so the list is
 * filled when the page appears.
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
    public class PersonMoviesInformationViewModel : BindableObject
    {
        private PersonMoviesInformation personMovieSelected;
        private int personId;
        private bool showMoviesAsActor;
        private readonly IApiConnector apiConnector;
        private readonly IParser parser;
        private readonly INavigationService navigationService;

        public ObservableCollection<PersonMoviesInformation> PersonMovies { get; set; }

        public PersonMoviesInformationViewModel(int personId, bool showMoviesAsActor)
        {
            this.personId = personId;
            this.showMoviesAsActor = showMoviesAsActor;
            apiConnector = DependencyService.Get<IApiConnector>();
            parser = DependencyService.Get<IParser>();
            navigationService = DependencyService.Get<INavigationService>();
            PersonMovies = new ObservableCollection<PersonMoviesInformation>();
        }

        /// <summary>
        /// Each assignment opens the movie page, even for a repeat selection.
        /// </summary>
        public PersonMoviesInformation PersonMovieSelected
        {
            get { return personMovieSelected; }
            set
            {
                personMovieSelected = value;
                OnPropertyChanged("PersonMovieSelected");
                navigationService.navigateToMovieInformation(personMovieSelected);
            }
        }

        /// <summary>
        /// When true this reads "cast", and when false "crew", both from the same movie credits
        /// reply.
        /// </summary>
        public async Task LoadPersonMovies()
        {
            if (showMoviesAsActor)
            {
                await LoadMoviesAsActor(personId);
            }
            else
            {
                await LoadMoviesAsCrewMember(personId);
            }
        }

        private async Task LoadMoviesAsActor(int personId)
        {
            string moviesAsActor = await apiConnector.GetPersonMovies(personId);
            List<PersonMoviesInformation> personMoviesInformation = await parser.getPersonMoviesAsActor(moviesAsActor);
            await SavePersonMovies(personMoviesInformation);
        }

        private async Task LoadMoviesAsCrewMember(int personId)
        {
            string moviesAsCrew = await apiConnector.GetPersonMovies(personId);
            List<PersonMoviesInformation> moviesInformation = await parser.getPersonMoviesAsCrewMember(moviesAsCrew);
            await SavePersonMovies(moviesInformation);
        }

        /// <summary>
        /// Clear runs on the calling thread, and the additions run on the main thread because
        /// PersonMovies is bound to the UI.
        /// </summary>
        private async Task SavePersonMovies(List<PersonMoviesInformation> personMovies)
        {
            PersonMovies.Clear();
            await Device.InvokeOnMainThreadAsync(() =>
            {
                personMovies.ForEach(personMovie =>
                {
                    // Example: a poster path "/p.jpg" becomes baseImageUrl + "/p.jpg"; a null path
                    // leaves only the base URL.
                    personMovie.ImageUrl = AppSettings.baseImageUrl + personMovie.ImageUrl;
                    PersonMovies.Add(personMovie);
                });
            });
        }
    }

}
