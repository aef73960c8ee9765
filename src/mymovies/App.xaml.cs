/*
 * Bootstraps the app by registering the navigation, API connector and parser services with
 * DependencyService, then showing the home page inside a navigation stack.
 */
using MyMovies.Services.ApiConnector;
using MyMovies.Services.NavigationService;
using MyMovies.Services.Parser;
using MyMovies.Views;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace MyMovies
{
    public partial class App : Application
    {
        public App()
        {
            InitializeComponent();
            // Services are registered before the first page is constructed, so the page can
            // already resolve them.
            DependencyService.Register<NavigationService>();
            DependencyService.Register<ApiConnector>();
            DependencyService.Register<Parser>();

            // NavigationPage supplies the stack that later pages are pushed onto.
            MainPage = new NavigationPage(new MainPage()
            {
                Title = "Home"
            });
        }

        protected override void OnStart()
        {
            // Handle when your app starts
        }

        protected override void OnSleep()
        {
            // Handle when your app sleeps
        }

        protected override void OnResume()
        {
            // Handle when your app resumes
        }
    }
}
