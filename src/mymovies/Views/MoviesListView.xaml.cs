/*
 * Code-behind for a XAML-compiled content page; the constructor only builds the layout declared in
 * markup.
 */
using MyMovies.Behaviours;
using MyMovies.Core;
using MyMovies.ViewModels;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace MyMovies.Views
{
    [XamlCompilation(XamlCompilationOptions.Compile)]
    public partial class MoviesListView : ContentPage
    {
        MoviesListViewModel upcomingMoviesViewModel;
        MovieInformationEnum movieInformationEnum;

        public MoviesListView()
        {
            // Builds the controls declared in the XAML, so named elements exist only after this
            // call.
            InitializeComponent();
        }
    }
}
