/*
 * Code-behind for a page that animates its Image element once the page is constructed.
 */
using System;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace MyMovies.Views
{
    [XamlCompilation(XamlCompilationOptions.Compile)]
    public partial class PersonView : ContentPage
    {

        public PersonView()
        {
            InitializeComponent();
            AnimateImage();
        }

        /// <summary>
        /// Each await waits for the prior step: near-instant fade to 0.25, shrink to half, regrow,
        /// then fade in. The constructor does not wait.
        /// </summary>
        private async void AnimateImage()
        {
            await Image.FadeTo(0.25, 1, Easing.SinOut);
            await Image.ScaleTo(0.5, 150, Easing.BounceOut);
            await Image.ScaleTo(1, 1000, Easing.SpringIn);
            await Image.FadeTo(1, 1000, Easing.Linear);
        }

    }
}
