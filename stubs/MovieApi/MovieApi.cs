// Stands in for the movie-database web API (api.themoviedb.org v3) that MyMovies' ApiConnector calls:
// a small HTTP server on 127.0.0.1 answering its six calls from movies.json. movie/upcoming (released
// after the file's "today", soonest first), movie/popular (by popularity), movie/top_rated (rated films by
// vote average) come 20 a page; movie/{id}/credits, person/{id} and person/{id}/movie_credits join the
// films' cast and crew lists ([person id, character or job]) with the people. Unknown ids and paths answer
// 404 with the API's error body. Start: dotnet run --project stubs/MovieApi [-- PORT]; it prints its base URL.
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json.Nodes;

public static class MovieApi
{
    static JsonObject data;

    public static void Main(string[] args)
    {
        Console.WriteLine("Movie API stand-in at " + Start(args.Length > 0 ? int.Parse(args[0]) : 0) + " (Ctrl+C stops it)");
        Thread.Sleep(Timeout.Infinite);
    }

    /// <summary>
    /// Serves on 127.0.0.1:port (0 takes a free port) from a background thread and returns the base URL,
    /// the value for MYMOVIES_BASE_URL.
    /// </summary>
    public static string Start(int port)
    {
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
        }
        data = JsonNode.Parse(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "movies.json"))).AsObject();
        string url = "http://127.0.0.1:" + port + "/3/";
        var listener = new HttpListener();
        listener.Prefixes.Add(url);
        listener.Start();
        new Thread(() => { while (true) Serve(listener.GetContext()); }) { IsBackground = true }.Start();
        return url;
    }

    static void Serve(HttpListenerContext context)
    {
        string[] path = context.Request.Url.AbsolutePath.Substring(3).Trim('/').Split('/');
        JsonNode body = Answer(path, int.TryParse(context.Request.QueryString["page"], out int page) ? page : 1);
        context.Response.StatusCode = body == null ? 404 : 200;
        body ??= new JsonObject { ["success"] = false, ["status_code"] = 34, ["status_message"] = "The resource you requested could not be found." };
        context.Response.ContentType = "application/json;charset=utf-8";
        context.Response.OutputStream.Write(Encoding.UTF8.GetBytes(body.ToJsonString()));
        context.Response.Close();
    }

    static JsonNode Answer(string[] path, int page)
    {
        int id = path.Length > 1 && int.TryParse(path[1], out int n) ? n : 0;
        JsonObject movie = Movies.FirstOrDefault(m => (int)m["id"] == id);
        JsonObject person = People.FirstOrDefault(p => (int)p["id"] == id);
        switch (string.Join("/", path.Select((part, i) => i == 1 && id > 0 ? "{id}" : part)))
        {
            case "movie/upcoming":
                return Page(Movies.Where(m => string.CompareOrdinal((string)m["release_date"], (string)data["today"]) > 0).OrderBy(m => (string)m["release_date"]), page);
            case "movie/popular":
                return Page(Movies.OrderByDescending(m => (double)m["popularity"]), page);
            case "movie/top_rated":
                return Page(Movies.Where(m => (int)m["vote_count"] > 0).OrderByDescending(m => (double)m["vote_average"]).ThenByDescending(m => (int)m["vote_count"]), page);
            case "movie/{id}/credits":
                return movie == null ? null : new JsonObject { ["id"] = id, ["cast"] = Members(movie, "cast", "character"), ["crew"] = Members(movie, "crew", "job") };
            case "person/{id}":
                return person?.DeepClone();
            case "person/{id}/movie_credits":
                return person == null ? null : new JsonObject { ["id"] = id, ["cast"] = Roles(id, "cast", "character"), ["crew"] = Roles(id, "crew", "job") };
            default:
                return null;
        }
    }

    static IEnumerable<JsonObject> Movies => data["movies"].AsArray().Select(m => m.AsObject());

    static IEnumerable<JsonObject> People => data["people"].AsArray().Select(p => p.AsObject());

    static IEnumerable<JsonNode> Credits(JsonObject movie, string list) => movie[list]?.AsArray() ?? new JsonArray();

    static JsonObject Page(IEnumerable<JsonObject> movies, int page)
    {
        var all = movies.ToList();
        return new JsonObject
        {
            ["page"] = page,
            ["results"] = new JsonArray(all.Skip((page - 1) * 20).Take(20).Select(Summary).ToArray()),
            ["total_pages"] = (all.Count + 19) / 20,
            ["total_results"] = all.Count
        };
    }

    /// <summary>A film as the lists show it: its own fields without the credits.</summary>
    static JsonNode Summary(JsonObject movie)
    {
        var summary = movie.DeepClone().AsObject();
        summary.Remove("cast");
        summary.Remove("crew");
        return summary;
    }

    static JsonArray Members(JsonObject movie, string list, string role) => new JsonArray(Credits(movie, list).Select(credit =>
    {
        JsonObject person = People.First(p => (int)p["id"] == (int)credit[0]);
        return (JsonNode)new JsonObject { ["id"] = (int)credit[0], ["name"] = (string)person["name"], [role] = (string)credit[1], ["profile_path"] = (string)person["profile_path"] };
    }).ToArray());

    static JsonArray Roles(int personId, string list, string role) => new JsonArray(Movies.SelectMany(movie =>
        Credits(movie, list).Where(credit => (int)credit[0] == personId).Select(credit =>
        {
            JsonNode entry = Summary(movie);
            entry[role] = (string)credit[1];
            return entry;
        })).ToArray());
}
