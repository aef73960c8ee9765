/*
 * Code-behind for a XAML-compiled content page whose constructor only builds the layout declared
 * in its markup.
 */
using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace MyMovies.Views
{
    [XamlCompilation(XamlCompilationOptions.Compile)]
    public partial class PersonMoviesInformationView : ContentPage
    {
        public PersonMoviesInformationView()
        {
            InitializeComponent();
        }
    }
}
