/*
 * Backs the person page. It loads one person's details into PersonInformation and offers two
 * commands that open the person's movies, as actor or as crew member. NavigationService awaits
 * LoadPersonInformation before pushing the page.
 */
using MyMovies.Model;
using MyMovies.Services.ApiConnector;
using MyMovies.Services.NavigationService;
using MyMovies.Services.Parser;
using System;
using System.Threading.Tasks;
using Xamarin.Forms;

namespace MyMovies.ViewModels
{
    public class PersonViewModel : BindableObject
    {
        private Person personInformation;
        readonly INavigationService navigationService;
        readonly IApiConnector apiConnector;
        readonly IParser parser;
        /// <summary>
        /// Id of the person; it is also passed on as personId to the movies pages.
        /// </summary>
        int movieMemberId;
        Command moviesAsActor;
        Command moviesAsCrew;

        public PersonViewModel(int movieMemberId)
        {
            this.movieMemberId = movieMemberId;
            moviesAsActor = new Command(ExecuteShowMoviesAsActor);
            moviesAsCrew = new Command(ExecuteShowMoviesAsCrew);
            apiConnector = DependencyService.Get<IApiConnector>();
            parser = DependencyService.Get<IParser>();
            navigationService = DependencyService.Get<INavigationService>();
        }

        public Command MoviesAsActor { get { return moviesAsActor; } }

        public Command MoviesAsCrew { get { return moviesAsCrew; } }

        public async Task LoadPersonInformation()
        {
            string personJson = await apiConnector.GetMovieMemberInformation(movieMemberId);
            // The field is assigned first so the image prefix is applied before the property
            // setter notifies the view.
            this.personInformation = await parser.getPersonInformationFromJson(personJson);
            this.personInformation.ImageUrl = AppSettings.baseImageUrl + this.personInformation.ImageUrl;
            // The field already holds this value; the setter is called only to raise
            // PropertyChanged.
            PersonInformation = this.personInformation;
        }

        /// <summary>
        /// The command parameter is ignored; false asks for the crew list.
        /// </summary>
        private void ExecuteShowMoviesAsCrew(object obj)
        {
            navigationService.navigateToPersonMoviesInformation(movieMemberId, false);
        }

        private void ExecuteShowMoviesAsActor(object obj)
        {
            // true asks for the acting list.
            navigationService.navigateToPersonMoviesInformation(movieMemberId, true);
        }

        public Person PersonInformation { 
            get { return personInformation; } 
            set { 
                personInformation = value;
                OnPropertyChanged("PersonInformation");
            }
        }
    }
}
