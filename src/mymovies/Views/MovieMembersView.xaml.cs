/*
 * Builds a view model from a movie id and cast flag, binds the page to it, and loads the members
 * whenever the page appears.
 */
using System;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;
using MyMovies.ViewModels;

namespace MyMovies.Views
{
    [XamlCompilation(XamlCompilationOptions.Compile)]
    public partial class MovieMembersView : ContentPage
    {
        MovieMembersViewModel movieMembersViewModel;
        public MovieMembersView(int movieId, bool showCast)
        {
            InitializeComponent();
            movieMembersViewModel = new MovieMembersViewModel(movieId, showCast);
            BindingContext = movieMembersViewModel;
        }
        protected async override void OnAppearing()
        {
            base.OnAppearing();
            // Runs on every appearance, not only the first, so returning to this page loads the
            // members again.
            await movieMembersViewModel.LoadMovieMembers();
        }
    }
}
