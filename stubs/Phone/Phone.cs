// Stands in for the phone platform that runs MyMovies (what Xamarin.Forms' Forms.Init and a platform's
// renderers do): fills Device.PlatformServices and the system resources that Application asks for, creates
// App, raises the page and list-row appearing events that a platform raises, shows the current page as
// text and takes typed input. The thread that drives it is the UI thread: what the app posts or awaits
// there runs before the next input is taken. A screen shows the first 5 rows of a list.
// Start: MYMOVIES_BASE_URL=<the API stand-in's URL> dotnet run --project stubs/Phone
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using MyMovies;
using Xamarin.Forms;
using Xamarin.Forms.Internals;

public class Phone : SynchronizationContext, IPlatformServices, ISystemResourcesProvider
{
    const int RowsOnScreen = 5;
    readonly BlockingCollection<(SendOrPostCallback, object)> posted = new BlockingCollection<(SendOrPostCallback, object)>();
    Thread uiThread;
    readonly Dictionary<ListView, int> rowsShown = new Dictionary<ListView, int>();
    int operations;
    Page shown;

    public static void Main()
    {
        var phone = new Phone();
        Console.WriteLine(phone.Screen());
        Console.WriteLine("(type a button's text to tap it, a row's number to pick it, end, back or quit)");
        for (string input; (input = Console.ReadLine()?.Trim()) != null && input != "quit";)
        {
            if (input == "back") phone.Back();
            else if (input == "end") phone.ScrollToEnd();
            else if (int.TryParse(input, out int row)) phone.Pick(row);
            else phone.Tap(input);
            Console.WriteLine(phone.Screen());
        }
    }

    public Phone()
    {
        Run(() =>
        {
            Device.PlatformServices = this;
            DependencyService.RegisterSingleton<ISystemResourcesProvider>(this);
            App = new App();
        });
    }

    public App App { get; private set; }

    public Page CurrentPage => ((NavigationPage)App.MainPage).CurrentPage;

    public ListView List => Views(((ContentPage)CurrentPage).Content).OfType<ListView>().FirstOrDefault();

    public void Tap(string text) => Run(() =>
    {
        Button button = Views(((ContentPage)CurrentPage).Content).OfType<Button>().FirstOrDefault(b => string.Equals(b.Text, text, StringComparison.OrdinalIgnoreCase));
        if (button == null) Console.WriteLine("No button '" + text + "' here.");
        else button.SendClicked();
    });

    public void Pick(int row) => Run(() =>
    {
        if (List == null || row < 1 || row > Rows(List).Count) Console.WriteLine("No row " + row + " here.");
        else List.NotifyRowTapped(row - 1, Row(List, Rows(List)[row - 1]));
    });

    public void ScrollToEnd() => Run(() => { if (List != null) ShowRows(List, Rows(List).Count); });

    public void Back() => Run(() => App.MainPage.SendBackButtonPressed());

    public void Run(Action work) => Run(() => { work(); return Task.CompletedTask; });

    /// <summary>
    /// Runs work on the UI thread, as the platform runs the app's code, then what the app posts there until
    /// neither the work nor any async work it started is left, raising the appearing events of the page and
    /// rows that come on screen.
    /// </summary>
    public void Run(Func<Task> work)
    {
        uiThread = Thread.CurrentThread;
        SetSynchronizationContext(this);
        Task task = work();
        DateTime limit = DateTime.Now.AddSeconds(30);
        while (true)
        {
            bool busy = operations > 0 || !task.IsCompleted;
            if (posted.TryTake(out var posting, busy ? 100 : 0))
                posting.Item1(posting.Item2);
            else if (busy && DateTime.Now > limit)
                throw new TimeoutException("The app is still busy.");
            else if (busy)
                continue;
            else if (CurrentPage != shown)
            {
                shown?.SendDisappearing();
                shown = CurrentPage;
                if (List != null) rowsShown.Remove(List);
                shown.SendAppearing();
            }
            else if (List != null && Rows(List).Count > (rowsShown.TryGetValue(List, out int n) ? n : 0) && n < RowsOnScreen)
                ShowRows(List, RowsOnScreen);
            else
            {
                task.GetAwaiter().GetResult();
                return;
            }
        }
    }

    /// <summary>The current page as text: its title, labels, [buttons] and numbered list rows.</summary>
    public string Screen()
    {
        var lines = new List<string> { "== " + CurrentPage.Title + " ==" };
        foreach (View view in Views(((ContentPage)CurrentPage).Content))
        {
            if (view is Label label && !string.IsNullOrEmpty(label.Text)) lines.Add(label.Text);
            if (view is Button button) lines.Add("[" + button.Text + "]");
            if (view is ListView list)
                lines.AddRange(Rows(list).Cast<object>().Select((item, i) => i + 1 + ". " + string.Join("  ", Views(Row(list, item).View).OfType<Label>().Select(l => l.Text))));
        }
        return string.Join(Environment.NewLine, lines);
    }

    static IEnumerable<View> Views(View view) =>
        new[] { view }.Concat(view is ListView ? new View[0] : ((IElementController)view).LogicalChildren.OfType<View>().SelectMany(Views));

    static IList Rows(ListView list) => (IList)list.ItemsSource ?? new object[0];

    static ViewCell Row(ListView list, object item)
    {
        var cell = (ViewCell)list.ItemTemplate.CreateContent();
        cell.BindingContext = item;
        return cell;
    }

    void ShowRows(ListView list, int count)
    {
        rowsShown.TryGetValue(list, out int shownRows);
        for (int i = shownRows; i < Math.Min(count, Rows(list).Count); i++)
        {
            rowsShown[list] = i + 1;
            list.SendCellAppearing(Row(list, Rows(list)[i]));
        }
    }

    public override void Post(SendOrPostCallback d, object state) => posted.Add((d, state));

    public override void OperationStarted() => Interlocked.Increment(ref operations);

    public override void OperationCompleted() => Interlocked.Decrement(ref operations);

    public bool IsInvokeRequired => Thread.CurrentThread != uiThread;

    public void BeginInvokeOnMainThread(Action action) => Post(_ => action(), null);

    public Ticker CreateTicker() => new NoAnimations();

    public Assembly[] GetAssemblies() => AppDomain.CurrentDomain.GetAssemblies();

    public double GetNamedSize(NamedSize size, Type targetElementType, bool useOldSizes) =>
        size == NamedSize.Micro ? 10 : size == NamedSize.Small ? 12 : size == NamedSize.Medium ? 17 : size == NamedSize.Large ? 22 : 14;

    public OSAppTheme RequestedTheme => OSAppTheme.Light;

    public string RuntimePlatform => "Console";

    public IResourceDictionary GetSystemResources() => new ResourceDictionary();

    public IIsolatedStorageFile GetUserStoreForApplication() => new Storage();

    public Color GetNamedColor(string name) => throw new NotImplementedException();
    public string GetHash(string input) => throw new NotImplementedException();
    public string GetMD5Hash(string input) => throw new NotImplementedException();
    public Task<Stream> GetStreamAsync(Uri uri, CancellationToken cancellationToken) => throw new NotImplementedException();
    public void OpenUriAction(Uri uri) => throw new NotImplementedException();
    public void StartTimer(TimeSpan interval, Func<bool> callback) => throw new NotImplementedException();
    public void QuitApplication() => throw new NotImplementedException();
    public SizeRequest GetNativeSize(VisualElement view, double widthConstraint, double heightConstraint) => throw new NotImplementedException();

    /// <summary>
    /// The app's own storage, a folder under the temp folder, where UriImageSource makes its image cache's
    /// folder; the text screen loads no images, so no file is ever opened there.
    /// </summary>
    class Storage : IIsolatedStorageFile
    {
        readonly string root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "mymovies-phone")).FullName;

        public Task CreateDirectoryAsync(string path) => Task.FromResult(Directory.CreateDirectory(Path.Combine(root, path)));
        public Task<bool> GetDirectoryExistsAsync(string path) => Task.FromResult(Directory.Exists(Path.Combine(root, path)));
        public Task<bool> GetFileExistsAsync(string path) => throw new NotImplementedException();
        public Task<DateTimeOffset> GetLastWriteTimeAsync(string path) => throw new NotImplementedException();
        public Task<Stream> OpenFileAsync(string path, FileMode mode, FileAccess access) => throw new NotImplementedException();
        public Task<Stream> OpenFileAsync(string path, FileMode mode, FileAccess access, FileShare share) => throw new NotImplementedException();
    }

    /// <summary>A phone with animations turned off: each animation ends at once.</summary>
    class NoAnimations : Ticker
    {
        public override bool SystemEnabled => false;
        protected override void EnableTimer() { }
        protected override void DisableTimer() { }
    }
}
