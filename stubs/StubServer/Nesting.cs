// Part of the stand-in services: the cloud nesting service, served at /nest/ (the landingPage setting)
// and at /nest-elb/ (the elbAddress setting, the fallback). Jobs are kept in memory per user; every
// state query moves a job one step on (1 queued, 2 nesting, 3 finished; 4 cancelled), and a finished
// job's download returns its result file. Answers are the CloudNestResponse JSON
// { ResponseMessage, AdditionalData }; errors are status codes with a ResponseMessage.
// The landing page (POST from the cloud services dialog, GET for a reload) lists the user's jobs with
// links back to itself whose query (exitcode=1|2|3, jobId) tells the dialog what was chosen.
// Test hooks: PUT /nest-test/health/{prefix}/{code} makes that prefix's health check answer {code}
// (200 makes it healthy again); PUT /nest-test/drop/true makes job calls (under /api/) close their
// connection without an answer, /nest-test/drop/false ends that.
using System.Collections.Concurrent;
using Microsoft.Extensions.Primitives;

static class Nesting
{
    const int Queued = 1, Running = 2, Finished = 3, Cancelled = 4;
    class Job { public string Id, Name; public byte[] File; public int State = Queued; }

    static readonly ConcurrentDictionary<string, Dictionary<string, Job>> users = new();
    static readonly ConcurrentDictionary<string, int> health = new();
    static int lastId;
    static volatile bool drop;

    public static void Map(WebApplication app, string data)
    {
        app.MapPut("/nest-test/health/{prefix}/{code:int}", (string prefix, int code) => { health[prefix] = code; return Results.Ok(); });
        app.MapPut("/nest-test/drop/{on:bool}", (bool on) => { drop = on; return Results.Ok(); });
        foreach (var prefix in new[] { "nest", "nest-elb" })
        {
            var g = app.MapGroup("/" + prefix);
            g.AddEndpointFilter(async (context, next) =>
            {
                if (!drop || !context.HttpContext.Request.Path.Value!.Contains("/api/")) return await next(context);
                context.HttpContext.Abort();
                return Results.Empty;
            });
            g.MapMethods("/", new[] { "GET", "POST" }, async (HttpRequest request) => await LandingPage(prefix, request));
            g.MapGet("/health/health-check.aspx", () =>
                health.TryGetValue(prefix, out int code) && code != 200 ? Results.StatusCode(code) : Results.Text("OK"));
            g.MapPost("/api/v1/user/{guid}/jobs", async (string guid, HttpRequest request) =>
            {
                if (!Authorised(request)) return Reply(401, "No access token was sent.");
                if (!request.HasFormContentType) return Reply(400, "The request holds no nest file.");
                var file = (await request.ReadFormAsync()).Files["file"];
                if (file == null) return Reply(400, "The request holds no nest file.");
                string ext = Path.GetExtension(file.FileName).ToLowerInvariant();
                if (ext != ".nsj" && ext != ".esj") return Reply(400, "Only .nsj and .esj files can be nested.");
                var ms = new MemoryStream();
                await file.CopyToAsync(ms);
                var job = new Job { Id = Interlocked.Increment(ref lastId).ToString(), Name = file.FileName, File = ms.ToArray() };
                var jobs = users.GetOrAdd(guid, _ => new Dictionary<string, Job>());
                lock (jobs) jobs[job.Id] = job;
                return Reply(200, "The nest job " + job.Name + " was submitted.", job.Id);
            });
            g.MapGet("/api/v1/user/{guid}/job/{id}/state", (string guid, string id, HttpRequest request) => WithJob(guid, id, request, job =>
            {
                if (job.State < Finished) job.State++;
                return Reply(200, StateNames[job.State], job.State.ToString());
            }));
            g.MapGet("/api/v1/user/{guid}/job/{id}/download", (string guid, string id, HttpRequest request) => WithJob(guid, id, request, job =>
                job.State == Finished ? Results.Bytes(job.File, "application/octet-stream", Path.GetFileNameWithoutExtension(job.Name) + ".nsj")
                                      : Reply(400, "The nest job has not finished.")));
            g.MapPut("/api/v1/user/{guid}/job/{id}/cancel", (string guid, string id, HttpRequest request) => WithJob(guid, id, request, job =>
            {
                if (job.State >= Finished) return Results.StatusCode(304);
                job.State = Cancelled;
                return Reply(200, "The nest job was cancelled.");
            }));
            g.MapPut("/api/v1/user/{guid}/job/{id}/delete", (string guid, string id, HttpRequest request) => WithJob(guid, id, request, job =>
            {
                var jobs = users[guid];
                lock (jobs) jobs.Remove(job.Id);
                return Reply(200, "The nest job was marked for deletion.");
            }));
        }
    }

    static readonly string[] StateNames = { "", "Queued", "Nesting", "Finished", "Cancelled" };

    static async Task<IResult> LandingPage(string prefix, HttpRequest request)
    {
        if (request.Query.ContainsKey("exitcode")) return Results.Content("<html><body><p>Done.</p></body></html>", "text/html");
        IEnumerable<KeyValuePair<string, StringValues>> values = request.HasFormContentType ? await request.ReadFormAsync() : request.Query;
        var form = values.ToDictionary(v => v.Key, v => v.Value.ToString());
        string Value(string key) => form.TryGetValue(key, out var v) ? v : "";
        if (Value("ads-fab-token") == "") return Results.Content("<html><body><p>No access token was sent.</p></body></html>", "text/html", null, 401);
        string link = "/" + prefix + "/?exitcode=";
        var html = new System.Text.StringBuilder("<html><body><h1>Cloud nesting</h1><p>Job " +
            System.Net.WebUtility.HtmlEncode(Value("jobName")) + " (" + System.Net.WebUtility.HtmlEncode(Value("jobId")) + ")</p><ul>");
        if (users.TryGetValue(Value("userGUID"), out var jobs))
            lock (jobs)
                foreach (var job in jobs.Values)
                {
                    string id = Uri.EscapeDataString(job.Id);
                    html.Append("<li>" + System.Net.WebUtility.HtmlEncode(job.Name) + " (" + job.Id + ", " + StateNames[job.State] + ") " +
                        "<a href=\"" + link + "1&amp;jobId=" + id + "\">Download</a> <a href=\"" + link + "3&amp;jobId=" + id + "\">Cancel</a></li>");
                }
        return Results.Content(html.Append("</ul><a href=\"" + link + "2\">Close</a></body></html>").ToString(), "text/html");
    }

    // The header carries the URL-encoded access token.
    static bool Authorised(HttpRequest request) =>
        !string.IsNullOrEmpty(Uri.UnescapeDataString(request.Headers["ads-fab-token"].ToString()));

    static IResult WithJob(string guid, string id, HttpRequest request, Func<Job, IResult> action)
    {
        if (!Authorised(request)) return Reply(401, "No access token was sent.");
        if (!users.TryGetValue(guid, out var jobs)) return Reply(404, "No nest job " + id + " was found.");
        lock (jobs) return jobs.TryGetValue(id, out var job) ? action(job) : Reply(404, "No nest job " + id + " was found.");
    }

    static IResult Reply(int status, string message, string additional = null) =>
        Results.Json(new { ResponseMessage = message, AdditionalData = additional }, new System.Text.Json.JsonSerializerOptions(), statusCode: status);
}
