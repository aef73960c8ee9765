using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using MyMovies;
using MyMovies.Core;
using MyMovies.Model;
using MyMovies.ViewModels;
using Xunit;

// App, its pages and DependencyService are process-wide, as on a phone: the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Each test starts App on the phone stand-in, as the platform starts it, against the movie API stand-in
/// that MYMOVIES_BASE_URL points at, and taps its way through the pages.
/// </summary>
public class AppTests
{
    /// <summary>
    /// This runs before the first instance, and so before the Phone field initializer below creates
    /// App.
    /// </summary>
    static AppTests() => Environment.SetEnvironmentVariable("MYMOVIES_BASE_URL", MovieApi.Start(0));

    /// <summary>
    /// xUnit makes a new instance for each test, so no navigation state carries over between tests.
    /// </summary>
    readonly Phone phone = new Phone();

    /// <summary>
    /// This throws InvalidCastException if the current page is bound to a different view model
    /// type.
    /// </summary>
    T Page<T>() => (T)phone.CurrentPage.BindingContext;

    /// <summary>
    /// These are the rows that have loaded so far, which after one load is a single page of 20.
    /// </summary>
    List<MovieInformation> Movies() => phone.List.ItemsSource.Cast<MovieInformation>().ToList();

    /// <summary>
    /// Rows are numbered from 1. A missing title gives FindIndex -1, so the row is 0, and Phone
    /// reports "No row 0" instead of throwing.
    /// </summary>
    void Pick(string title) => phone.Pick(Movies().FindIndex(movie => movie.Title == title) + 1);

    [Fact]
    public void HomeOpensEachCategoryAndItsLastRowLoadsTheNextPage()
    {
        phone.Tap("Upcoming");
        Assert.Equal(new[] { "Ballerina", "Avatar: Fire and Ash" }, Movies().Take(2).Select(movie => movie.Title));
        phone.Back();
        phone.Tap("Top rated");
        Assert.Equal(new[] { "The Shawshank Redemption", "The Godfather" }, Movies().Take(2).Select(movie => movie.Title));
        phone.Back();
        phone.Tap("Popular");
        Assert.Equal(20, Movies().Count);
        Assert.Equal("Oppenheimer", Movies()[0].Title);
        // This raises appearing for rows 6 to 20. The 20th row is the last item, so it loads page
        // 2: the count reaches 40, and index 20 is page 2's first film.
        phone.ScrollToEnd();
        Assert.Equal(40, Movies().Count);
        Assert.Equal("Django Unchained", Movies()[20].Title);
    }

    [Fact]
    public void AMovieRowOpensItsDetailsWithItsCastAndCrew()
    {
        phone.Tap("Popular");
        Pick("The Matrix");
        Assert.Equal("The Matrix", Page<MovieInformationViewModel>().MovieInformation.Title);
        phone.Tap("View cast");
        Assert.Equal(new[] { "Keanu Reeves: Neo", "Laurence Fishburne: Morpheus", "Carrie-Anne Moss: Trinity" },
            Page<MovieMembersViewModel>().MovieMembers.Select(member => member.Name + ": " + member.Performance));
        phone.Back();
        phone.Tap("View crew");
        Assert.Equal(new[] { "Lana Wachowski: Director", "Lana Wachowski: Writer" },
            Page<MovieMembersViewModel>().MovieMembers.Select(member => member.Name + ": " + member.Performance));
    }

    [Fact]
    public void AMemberRowOpensThePersonAndTheirMoviesAsActorAndAsCrew()
    {
        phone.Tap("Popular");
        Pick("Pulp Fiction");
        phone.Tap("View cast");
        // Row 2 of Pulp Fiction's cast is the person the next line expects.
        phone.Pick(2);
        Assert.Equal("Quentin Tarantino", Page<PersonViewModel>().PersonInformation.Name);
        phone.Tap("Movies as actor");
        Assert.Equal(new[] { "Pulp Fiction: Jimmie", "Django Unchained: LeQuint Dickey Mining Co. Employee" },
            Page<PersonMoviesInformationViewModel>().PersonMovies.Select(movie => movie.Title + ": " + movie.Performance));
        phone.Back();
        phone.Tap("Movies as member of crew");
        Assert.Equal(new[] { "Pulp Fiction: Director", "Pulp Fiction: Writer", "Django Unchained: Director", "Django Unchained: Writer", "Inglourious Basterds: Director" },
            Page<PersonMoviesInformationViewModel>().PersonMovies.Select(movie => movie.Title + ": " + movie.Performance));
        // FindIndex takes the first match, and this title appears once in the crew list.
        Pick("Inglourious Basterds");
        Assert.Equal("Inglourious Basterds", Page<MovieInformationViewModel>().MovieInformation.Title);
    }

    [Fact]
    public void PageOneReplacesTheListAndLoadMoreAppendsTheNextPageOfTheSameCategory()
    {
        var list = new MoviesListViewModel();
        phone.Run(() => list.GetMoviesAsync(MovieInformationEnum.TopRatedMovies));
        phone.Run(() => list.LoadMore.Execute(null));
        // Top rated has 36 rated films, 20 on page 1 and 16 on page 2, so index 20 is page 2's
        // first film.
        Assert.Equal(36, list.Movies.Count);
        Assert.Equal("Star Wars", list.Movies[20].Title);
        phone.Run(() => list.GetMoviesAsync(MovieInformationEnum.PopularMovies));
        // A new category's page one replaces the list rather than appending to it, so the count is
        // 20, not 56.
        Assert.Equal(20, list.Movies.Count);
        Assert.Equal("Oppenheimer", list.Movies[0].Title);
        // LoadMore now asks for page 2 of popular, not page 3 of top rated.
        phone.Run(() => list.LoadMore.Execute(null));
        Assert.Equal(40, list.Movies.Count);
        Assert.Equal("Django Unchained", list.Movies[20].Title);
    }

    [Fact]
    public void ALoadMoreThatFailsKeepsTheListAndTheNextLoadMoreAsksForThatPageAgain()
    {
        var list = new MoviesListViewModel();
        phone.Run(() => list.GetMoviesAsync(MovieInformationEnum.PopularMovies));
        string api = AppSettings.baseUrl;
        // The finally block restores the URL even when Run rethrows the failed request.
        AppSettings.baseUrl = "http://127.0.0.1:1/3/"; // no server there: the request fails
        try { phone.Run(() => list.LoadMore.Execute(null)); }
        finally { AppSettings.baseUrl = api; }
        Assert.Equal(20, list.Movies.Count);
        phone.Run(() => list.LoadMore.Execute(null));
        // The failed page is not skipped: this request gets page 2 again, so index 20 is its first
        // film.
        Assert.Equal("Django Unchained", list.Movies[20].Title);
    }

    /// <summary>Runs load on the phone and asserts that list changed, each time on the UI thread.</summary>
    void AssertFillsOnTheUiThread(INotifyCollectionChanged list, Func<Task> load)
    {
        var threads = new List<Thread>();
        list.CollectionChanged += (sender, e) => threads.Add(Thread.CurrentThread);
        phone.Run(load);
        Assert.NotEmpty(threads);
        // Run treats the calling thread as the UI thread, so every change must arrive there and
        // not on the thread that finished the HTTP request.
        Assert.All(threads, thread => Assert.Same(Thread.CurrentThread, thread));
    }

    [Fact]
    public void MovieCastAndPersonListsFillOnTheUiThread()
    {
        var list = new MoviesListViewModel();
        AssertFillsOnTheUiThread(list.Movies, () => list.GetMoviesAsync(MovieInformationEnum.PopularMovies));
        var cast = new MovieMembersViewModel(603, true);
        AssertFillsOnTheUiThread(cast.MovieMembers, cast.LoadMovieMembers);
        var movies = new PersonMoviesInformationViewModel(138, true);
        AssertFillsOnTheUiThread(movies.PersonMovies, movies.LoadPersonMovies);
    }
}
