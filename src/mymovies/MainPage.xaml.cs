/*
 * Code-behind for the home page; it only loads its XAML layout.
 */
using MyMovies.Views;
using Xamarin.Forms;

namespace MyMovies
{
    public partial class MainPage : ContentPage
    {
        public MainPage()
        {
            InitializeComponent();
        }
    }
}
