/*
 * Code-behind for a XAML resource dictionary of styles, loaded by its constructor.
 */
using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace MyMovies.Styles
{
    public partial class DefaultStyle : ResourceDictionary
    {
        public DefaultStyle()
        {
            InitializeComponent();
        }
    }
}
