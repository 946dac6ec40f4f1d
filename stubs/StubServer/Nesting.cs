// Part of the stand-in services: the cloud nesting service, served at /nest/ (the landingPage setting)
// and at /nest-elb/ (the elbAddress setting, the fallback). Jobs are kept in memory per user; every
// state query moves a job one step on (1 queued, 2 nesting, 3 finished; 4 cancelled), and a finished
// job's download returns its result file. Answers are the CloudNestResponse JSON
// { ResponseMessage, AdditionalData }; errors are status codes with a ResponseMessage.
// Test hook: PUT /nest-test/health/{prefix}/{code} makes that prefix's health check answer {code}
// (200 makes it healthy again).
using System.Collections.Concurrent;

static class Nesting
{
    const int Queued = 1, Running = 2, Finished = 3, Cancelled = 4;
    class Job { public string Id, Name; public byte[] File; public int State = Queued; }

    static readonly ConcurrentDictionary<string, Dictionary<string, Job>> users = new();
    static readonly ConcurrentDictionary<string, int> health = new();
    static int lastId;

    public static void Map(WebApplication app, string data)
    {
        app.MapPut("/nest-test/health/{prefix}/{code:int}", (string prefix, int code) => { health[prefix] = code; return Results.Ok(); });
        foreach (var prefix in new[] { "nest", "nest-elb" })
        {
            var g = app.MapGroup("/" + prefix);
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
                return Reply(200, new[] { "", "Queued", "Nesting", "Finished", "Cancelled" }[job.State], job.State.ToString());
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
