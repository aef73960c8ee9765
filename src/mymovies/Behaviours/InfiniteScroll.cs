/*
 * A ListView behavior that listens for each row's appearing event and runs the bound command, with
 * a null parameter, only when that row is the last item of the list's ItemsSource and CanExecute
 * allows it. It keeps its own BindingContext in step with the list's so the command binding can
 * resolve, and detaching removes both handlers.
 */
using System.Collections;
using System.Windows.Input;
using Xamarin.Forms;

namespace MyMovies.Behaviours
{
    /// <summary>
    /// Runs LoadMoreCommand when the list's last item appears. The command binds against the
    /// list's BindingContext, which a behavior does not inherit, so it is copied here.
    /// </summary>
    public class InfiniteScroll : Behavior<ListView>
    {
        public static readonly BindableProperty LoadMoreCommandProperty =
            BindableProperty.Create(nameof(LoadMoreCommand), typeof(ICommand), typeof(InfiniteScroll));

        public ICommand LoadMoreCommand
        {
            get => (ICommand)GetValue(LoadMoreCommandProperty);
            set => SetValue(LoadMoreCommandProperty, value);
        }

        protected override void OnAttachedTo(ListView listView)
        {
            base.OnAttachedTo(listView);
            // The list may already have a context when the behavior is attached, so it is copied
            // now; the handler below covers later changes.
            BindingContext = listView.BindingContext;
            listView.BindingContextChanged += OnBindingContextChanged;
            listView.ItemAppearing += OnItemAppearing;
        }

        protected override void OnDetachingFrom(ListView listView)
        {
            // Both handlers are removed so that a detached behavior no longer runs the command.
            listView.BindingContextChanged -= OnBindingContextChanged;
            listView.ItemAppearing -= OnItemAppearing;
            base.OnDetachingFrom(listView);
        }

        void OnBindingContextChanged(object sender, System.EventArgs e)
        {
            BindingContext = ((ListView)sender).BindingContext;
        }

        void OnItemAppearing(object sender, ItemVisibilityEventArgs e)
        {
            // An ItemsSource that is not an IList gives null here, and then nothing is loaded.
            IList items = ((ListView)sender).ItemsSource as IList;
            // The last item is found by reference equality. With 20 items, the command runs only
            // when the item at index 19 appears.
            if (items != null && items.Count > 0 && e.Item == items[items.Count - 1] && LoadMoreCommand != null && LoadMoreCommand.CanExecute(null))
            {
                LoadMoreCommand.Execute(null);
            }
        }
    }
}
