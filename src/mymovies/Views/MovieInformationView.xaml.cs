/*
 * Movie details page that plays an intro animation on its Image element as soon as it is created.
 */
using System;
using Xamarin.Forms;
using MyMovies.ViewModels;
using Xamarin.Forms.Xaml;

namespace MyMovies.Views
{
    [XamlCompilation(XamlCompilationOptions.Compile)]
    public partial class MovieInformationView : ContentPage
    {
        public MovieInformationView()
        {
            InitializeComponent();
            // The animation is not awaited, so the constructor returns while it runs.
            AnimateImage();
        }

        /// <summary>
        /// Each step waits for the previous one to finish.
        /// </summary>
        async void AnimateImage()
        {
            // The duration is 1 ms, so the image drops to 25% opacity almost instantly.
            await Image.FadeTo(0.25, 1, Easing.SinOut);
            await Image.ScaleTo(0.5, 150, Easing.BounceOut);
            await Image.ScaleTo(1.0, 1000, Easing.SpringIn);
            await Image.FadeTo(1.0, 1000, Easing.Linear);
        }
    }
}
