// Stand-in for the storage service (folders, files, metadata, categories, usage and quota, file
// sharing), kept in memory, under RootURL = /storage. Replies are the XML that
// ConsumerHelpers.Storage.RestClientHelper reads, or JSON for GET with format=json.
// A request carries an OAuth Authorization header naming an access token the sign-in service
// issued (Identity.IsAccessToken / UserOf), or the two-legged provisioning consumer key with no
// token; "@me" is the token's user. Signatures are not checked.
using System.Text.Json;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;
#pragma warning disable CS1998

static class Storage
{
    // identityOAuthConsumerKey-Provisioner of config/FabCloud.config.
    const string ProvisionerKey = "fab-provisioner-key";
    const long Quota = 5L * 1024 * 1024 * 1024;

    class Item
    {
        public string Id = Guid.NewGuid().ToString(), Type, Name, ParentId, Space, Owner, Mime, Hash, Acl = "private";
        public DateTime Created = DateTime.UtcNow, Modified = DateTime.UtcNow;
        public byte[] Data = new byte[0];
        public Dictionary<string, string> Meta = new();
        public List<string> Categories = new();
        public string Ext => Path.GetExtension(Name ?? "").TrimStart('.');
    }

    static readonly object Lock = new();
    static readonly Dictionary<string, Item> Items = new();
    static readonly Dictionary<string, string> Roots = new();

    public static void Map(WebApplication app, string data)
    {
        const string svc = "/storage/users/{user}/services/{service}";
        app.MapMethods(svc + "/folders/{folder}", new[] { "GET", "HEAD", "POST", "PUT", "DELETE" }, Run(Folder));
        app.MapMethods(svc + "/folders/{folder}/files", new[] { "POST" }, Run(PostFiles));
        app.MapMethods(svc + "/folders/{folder}/files/{file}", new[] { "GET", "HEAD", "PUT", "DELETE" }, Run(File));
        app.MapMethods(svc + "/folders/{folder}/files/{file}/sharetoken", new[] { "GET" }, Run(ShareToken));
        app.MapMethods(svc + "/categories/{category}", new[] { "GET", "HEAD", "POST", "PUT", "DELETE" }, Run(Category));
        app.MapMethods(svc + "/usage", new[] { "GET" }, Run(Usage));
        app.MapMethods("/storage/shared/files/{hash}", new[] { "GET", "HEAD" }, Shared);
    }

    /// <summary>Checks the caller, resolves the user and service to a space, then runs the handler.</summary>
    static RequestDelegate Run(Func<HttpContext, string, string, Task> handler) => async ctx =>
    {
        var (user, twoLegged) = Caller(ctx);
        string path = (string)ctx.Request.RouteValues["user"];
        if (user == null || (path == "@me" && twoLegged)) { ctx.Response.StatusCode = 401; return; }
        if (path != "@me" && !twoLegged && path != user) { ctx.Response.StatusCode = 403; return; }
        if (path != "@me") user = path;
        await handler(ctx, user, user + "|" + ctx.Request.RouteValues["service"]);
    };

    /// <summary>The token's user, or (null, true) for the provisioning key; (null, false) otherwise.</summary>
    static (string, bool) Caller(HttpContext ctx)
    {
        string header = ctx.Request.Headers.Authorization.ToString();
        if (!header.StartsWith("OAuth ")) return (null, false);
        var p = Regex.Matches(header, "(\\w+)=\"([^\"]*)\"").ToDictionary(m => m.Groups[1].Value, m => Uri.UnescapeDataString(m.Groups[2].Value));
        // The consumer key sent beside a token is not compared with the consumer the token was
        // issued to, as Identity.Check does. So a live access token is accepted here with any
        // consumer key.
        if (p.TryGetValue("oauth_token", out var token) && token != "")
            return Identity.IsAccessToken(token) ? (Identity.UserOf(token), false) : (null, false);
        return p.GetValueOrDefault("oauth_consumer_key") == ProvisionerKey ? ("", true) : (null, false);
    }

    static string Root(string space, string type)
    {
        string key = space + "|" + type;
        if (!Roots.TryGetValue(key, out var id))
        {
            var root = new Item { Type = type, Name = "@root", Space = space, Owner = space.Split('|')[0] };
            Items[root.Id] = root;
            Roots[key] = id = root.Id;
        }
        return id;
    }

    /// <summary>The folder or category of the space named by id ("@root" for its root), or null.</summary>
    static Item Find(string space, string type, string id)
    {
        if (id == "@root") id = Root(space, type);
        return Items.TryGetValue(id, out var item) && item.Space == space && item.Type == type ? item : null;
    }

    /// <summary>Folders and files of a folder, or subcategories of a category.</summary>
    static IEnumerable<Item> Children(Item parent) => Items.Values.Where(i => i.ParentId == parent.Id);

    static async Task Folder(HttpContext ctx, string user, string space)
    {
        string method = ctx.Request.Method, name = ctx.Request.Headers["x-ads-name"];
        lock (Lock)
        {
            var folder = Find(space, "folder", (string)ctx.Request.RouteValues["folder"]);
            if (folder == null) { ctx.Response.StatusCode = 404; return; }
            if (method == "GET" || method == "HEAD") { List(ctx, folder, Children(folder)); return; }
            if (method == "POST")
            {
                if (string.IsNullOrEmpty(name)) { ctx.Response.StatusCode = 400; return; }
                var created = new Item { Type = "folder", Name = name, ParentId = folder.Id, Space = space, Owner = user };
                SetMeta(ctx, created);
                Items[created.Id] = created;
                Reply(ctx, 201, new[] { created }, "created");
                return;
            }
            if (method == "PUT")
            {
                if (!string.IsNullOrEmpty(name)) folder.Name = name;
                SetMeta(ctx, folder);
                folder.Modified = DateTime.UtcNow;
                Reply(ctx, 200, new[] { folder }, "updated");
                return;
            }
            // DELETE: the root stays; a folder with contents goes only with x-ads-deletemode purge.
            bool purge = ctx.Request.Headers["x-ads-deletemode"] == "purge";
            if (folder.ParentId == null || (!purge && Children(folder).Any())) { ctx.Response.StatusCode = 409; return; }
            Remove(folder);
            Reply(ctx, 200, new[] { folder }, "deleted");
        }
    }

    static void Remove(Item item)
    {
        foreach (var child in Children(item).ToList()) Remove(child);
        foreach (var file in Items.Values) file.Categories.Remove(item.Id);
        Items.Remove(item.Id);
    }

    /// <summary>A listing: the container's headers, then its items filtered, sorted and paged.</summary>
    static void List(HttpContext ctx, Item container, IEnumerable<Item> items)
    {
        var q = ctx.Request.Query;
        var conditions = new List<(string, string)>();
        foreach (var part in Regex.Split(q["filter"].ToString(), "\\s+and\\s+", RegexOptions.IgnoreCase).Where(s => s.Trim() != ""))
        {
            var m = Regex.Match(part.Trim(), "^([\\w-]+)\\s*=\\s*'([^']*)'$");
            if (!m.Success) { ctx.Response.StatusCode = 400; return; }
            conditions.Add((m.Groups[1].Value, m.Groups[2].Value));
        }
        if (!int.TryParse(q["startIndex"].FirstOrDefault() ?? "0", out int start) || !int.TryParse(q["count"].FirstOrDefault() ?? int.MaxValue.ToString(), out int count) || start < 0 || count < 0)
        {
            ctx.Response.StatusCode = 400;
            return;
        }
        string sortBy = q["sortBy"].FirstOrDefault() ?? "x-ads-modifiedtime";
        var list = items.Where(i => conditions.All(c => Value(i, c.Item1) == c.Item2)).ToList();
        list.Sort((a, b) => Compare(Value(a, sortBy), Value(b, sortBy)));
        if ((q["sortOrder"].FirstOrDefault() ?? "desc").ToLowerInvariant() == "desc") list.Reverse();
        Headers(ctx, container);
        Reply(ctx, 200, list.Skip(start).Take(count), "available");
    }

    static string Value(Item i, string key) => key.ToLowerInvariant() switch
    {
        "x-ads-id" => i.Id,
        "x-ads-name" or "name" => i.Name,
        "x-ads-parentid" => i.ParentId,
        "x-ads-item-type" => i.Type,
        "x-ads-mimetype" => i.Mime,
        "x-ads-file-extension" => i.Ext,
        "x-ads-filesize" => i.Data.Length.ToString(),
        "x-ads-modifiedtime" or "last-modify" => i.Modified.ToString("o"),
        "x-ads-acl-allow" => i.Acl,
        _ => i.Meta.GetValueOrDefault(key.ToLowerInvariant()),
    };

    static int Compare(string a, string b) =>
        long.TryParse(a, out long x) && long.TryParse(b, out long y) ? x.CompareTo(y) : StringComparer.OrdinalIgnoreCase.Compare(a, b);

    static async Task PostFiles(HttpContext ctx, string user, string space)
    {
        var uploads = new List<(string name, string mime, byte[] data)>();
        string source = ctx.Request.Headers["x-ads-source-file"], name = ctx.Request.Headers["x-ads-name"];
        if (ctx.Request.ContentType?.StartsWith("multipart/form-data") == true)
        {
            foreach (var f in (await ctx.Request.ReadFormAsync()).Files)
                uploads.Add((Path.GetFileName(f.FileName), f.ContentType, await Bytes(f.OpenReadStream())));
        }
        else if (string.IsNullOrEmpty(source))
        {
            if (string.IsNullOrEmpty(name)) { ctx.Response.StatusCode = 400; return; }
            uploads.Add((name, ctx.Request.ContentType, await Bytes(ctx.Request.Body)));
        }
        lock (Lock)
        {
            var folder = Find(space, "folder", (string)ctx.Request.RouteValues["folder"]);
            if (folder == null) { ctx.Response.StatusCode = 404; return; }
            string status = "uploaded";
            if (!string.IsNullOrEmpty(source))
            {
                // Copy: x-ads-source-file in x-ads-source-folder, named x-ads-name or as the source.
                var from = FindFile(space, ctx.Request.Headers["x-ads-source-folder"], source);
                if (from == null) { ctx.Response.StatusCode = 404; return; }
                uploads.Add((string.IsNullOrEmpty(name) ? from.Name : name, from.Mime, from.Data));
                status = "copied";
            }
            if (uploads.Count == 0) { ctx.Response.StatusCode = 400; return; }
            if (Used(user) + uploads.Sum(u => u.data.Length) > Quota) { ctx.Response.StatusCode = 507; return; }
            var created = uploads.Select(u => new Item { Type = "file", Name = u.name, Mime = u.mime ?? "application/octet-stream", Data = u.data, ParentId = folder.Id, Space = space, Owner = user }).ToList();
            foreach (var item in created)
            {
                SetMeta(ctx, item);
                Items[item.Id] = item;
            }
            Reply(ctx, 201, created, status);
        }
    }

    /// <summary>A file of the space by id; unless the folder is "@any", it must be in that folder.</summary>
    static Item FindFile(string space, string folderId, string id)
    {
        if (!Items.TryGetValue(id ?? "", out var file) || file.Space != space || file.Type != "file") return null;
        if (folderId == "@any") return file;
        var folder = Find(space, "folder", string.IsNullOrEmpty(folderId) ? "@root" : folderId);
        return folder != null && file.ParentId == folder.Id ? file : null;
    }

    static async Task File(HttpContext ctx, string user, string space)
    {
        string method = ctx.Request.Method, id = (string)ctx.Request.RouteValues["file"];
        byte[] data = method == "PUT" ? await Bytes(ctx.Request.Body) : null;
        lock (Lock)
        {
            var file = FindFile(space, (string)ctx.Request.RouteValues["folder"], id);
            if (method == "PUT")
            {
                // Update, or create under the given id; an empty body keeps the content (rename,
                // metadata, sharing).
                string status = file == null ? "uploaded" : "updated";
                if (file == null)
                {
                    var folder = Find(space, "folder", (string)ctx.Request.RouteValues["folder"]);
                    if (folder == null || Items.ContainsKey(id)) { ctx.Response.StatusCode = 404; return; }
                    file = new Item { Id = id, Type = "file", Name = id, ParentId = folder.Id, Space = space, Owner = user, Mime = "application/octet-stream" };
                }
                if (data.Length > 0 && Used(user) - file.Data.Length + data.Length > Quota) { ctx.Response.StatusCode = 507; return; }
                string name = ctx.Request.Headers["x-ads-name"];
                if (!string.IsNullOrEmpty(name)) file.Name = name;
                if (data.Length > 0) file.Data = data;
                SetMeta(ctx, file);
                file.Modified = DateTime.UtcNow;
                Items[file.Id] = file;
                Reply(ctx, 200, new[] { file }, status);
                return;
            }
            if (file == null) { ctx.Response.StatusCode = 404; return; }
            if (method == "DELETE")
            {
                Items.Remove(file.Id);
                Reply(ctx, 200, new[] { file }, "deleted");
                return;
            }
            Send(ctx, file);
        }
    }

    static void Send(HttpContext ctx, Item file)
    {
        Headers(ctx, file);
        ctx.Response.ContentType = file.Mime;
        ctx.Response.ContentLength = file.Data.Length;
        if (ctx.Request.Method == "GET") ctx.Response.Body.WriteAsync(file.Data).AsTask().Wait();
    }

    static async Task ShareToken(HttpContext ctx, string user, string space)
    {
        lock (Lock)
        {
            var file = FindFile(space, (string)ctx.Request.RouteValues["folder"], (string)ctx.Request.RouteValues["file"]);
            if (file == null) { ctx.Response.StatusCode = 404; return; }
            file.Hash ??= Guid.NewGuid().ToString("N");
            Write(ctx, 200, new XElement("FileShareToken", new XAttribute("fileId", file.Id), new XAttribute("token", file.Hash)),
                new Dictionary<string, object> { ["fileId"] = file.Id, ["token"] = file.Hash });
        }
    }

    /// <summary>A shared file by its share token: without login when it allows "public get", else
    /// only with a valid OAuth header (401 otherwise).</summary>
    static async Task Shared(HttpContext ctx)
    {
        lock (Lock)
        {
            var file = Items.Values.FirstOrDefault(i => i.Type == "file" && i.Hash == (string)ctx.Request.RouteValues["hash"]);
            if (file == null) { ctx.Response.StatusCode = 404; return; }
            var (user, twoLegged) = Caller(ctx);
            if (file.Acl != "public get" && user == null && !twoLegged) { ctx.Response.StatusCode = 401; return; }
            Send(ctx, file);
        }
    }

    static async Task Category(HttpContext ctx, string user, string space)
    {
        string method = ctx.Request.Method, name = ctx.Request.Headers["x-ads-name"], parent = ctx.Request.Headers["x-ads-parent-categoryid"];
        lock (Lock)
        {
            var cat = Find(space, "category", (string)ctx.Request.RouteValues["category"]);
            if (cat == null) { ctx.Response.StatusCode = 404; return; }
            if (method == "GET" || method == "HEAD")
            {
                ctx.Response.Headers["x-ads-count"] = Tagged(cat).Count().ToString();
                List(ctx, cat, Children(cat).Concat(Tagged(cat)));
                return;
            }
            if (method == "POST")
            {
                if (string.IsNullOrEmpty(name)) { ctx.Response.StatusCode = 400; return; }
                var created = new Item { Type = "category", Name = name, ParentId = cat.Id, Space = space, Owner = user };
                Items[created.Id] = created;
                Reply(ctx, 201, new[] { created }, "created");
                return;
            }
            if (cat.ParentId == null) { ctx.Response.StatusCode = 409; return; }
            if (method == "PUT")
            {
                var to = string.IsNullOrEmpty(parent) ? null : Find(space, "category", parent);
                if (to == null && !string.IsNullOrEmpty(parent)) { ctx.Response.StatusCode = 404; return; }
                if (!string.IsNullOrEmpty(name)) cat.Name = name;
                if (to != null) cat.ParentId = to.Id;
                cat.Modified = DateTime.UtcNow;
                Reply(ctx, 200, new[] { cat }, "updated");
                return;
            }
            Remove(cat);
            Reply(ctx, 200, new[] { cat }, "deleted");
        }
    }

    static IEnumerable<Item> Tagged(Item cat) => Items.Values.Where(i => i.Type == "file" && i.Categories.Contains(cat.Id));

    static async Task Usage(HttpContext ctx, string user, string space)
    {
        lock (Lock)
        {
            long used = Used(user);
            Write(ctx, 200, new XElement("Usage", new XAttribute("userId", user),
                    new XElement("Service", new XAttribute("serviceId", "my"), new XElement("Quota", Quota), new XElement("CurrentUsage", used))),
                new Dictionary<string, object> { ["userId"] = user, ["Service"] = new[] { new Dictionary<string, object> { ["serviceId"] = "my", ["Quota"] = Quota, ["CurrentUsage"] = used } } });
        }
    }

    static long Used(string user) => Items.Values.Where(i => i.Type == "file" && i.Owner == user).Sum(i => (long)i.Data.Length);

    /// <summary>Keeps the x-ads-meta-* headers, x-ads-acl-allow and x-ads-categories (comma-separated ids).</summary>
    static void SetMeta(HttpContext ctx, Item item)
    {
        foreach (var h in ctx.Request.Headers.Where(h => h.Key.StartsWith("x-ads-meta", StringComparison.OrdinalIgnoreCase)))
            item.Meta[h.Key.ToLowerInvariant()] = h.Value.ToString();
        string acl = ctx.Request.Headers["x-ads-acl-allow"], cats = ctx.Request.Headers["x-ads-categories"];
        if (!string.IsNullOrEmpty(acl)) item.Acl = acl;
        if (cats != null) item.Categories = cats.Split(',', StringSplitOptions.RemoveEmptyEntries | StringSplitOptions.TrimEntries).ToList();
    }

    static void Headers(HttpContext ctx, Item i)
    {
        var h = ctx.Response.Headers;
        h["x-ads-id"] = i.Id;
        h["x-ads-name"] = i.Name;
        h[i.Type == "category" ? "x-ads-parent-categoryid" : "x-ads-parentid"] = i.ParentId ?? "";
        h["x-ads-ownerid"] = i.Owner;
        h["x-ads-item-type"] = i.Type;
        h["x-ads-modifiedtime"] = i.Modified.ToString("o");
        foreach (var m in i.Meta) h[m.Key] = m.Value;
        if (i.Type != "file") return;
        h["x-ads-filesize"] = i.Data.Length.ToString();
        h["x-ads-mimetype"] = i.Mime;
        h["x-ads-file-extension"] = i.Ext;
        h["x-ads-acl-allow"] = i.Acl;
        if (i.Hash != null) h["x-ads-hash"] = i.Hash;
        if (i.Categories.Count > 0) h["x-ads-categories"] = string.Join(",", i.Categories);
    }

    /// <summary>A Response with the folders (and categories) under Folders and the files under Files;
    /// an empty group is left out.</summary>
    static void Reply(HttpContext ctx, int code, IEnumerable<Item> items, string status)
    {
        var xml = new XElement("Response");
        var json = new Dictionary<string, object>();
        foreach (var group in items.GroupBy(i => i.Type == "file" ? "File" : "Folder").OrderBy(g => g.Key == "File"))
        {
            xml.Add(new XElement(group.Key + "s", group.Select(i => new XElement(group.Key, Fields(i, status).Select(f => new XAttribute(f.Key, f.Value)),
                i.Meta.Count == 0 ? null : new XElement("Attributes", i.Meta.Select(m => new XElement("Attribute", new XAttribute("name", m.Key), new XAttribute("value", m.Value))))))));
            json[group.Key + "s"] = group.Select(i => new Dictionary<string, object>(Fields(i, status).Select(f => KeyValuePair.Create(f.Key, (object)f.Value)))
                { ["Attributes"] = i.Meta.Select(m => new { name = m.Key, value = m.Value }) }).ToList();
        }
        Write(ctx, code, xml, json);
    }

    static IEnumerable<KeyValuePair<string, string>> Fields(Item i, string status)
    {
        yield return new("id", i.Id);
        yield return new("name", i.Name);
        yield return new("parentId", i.ParentId ?? "");
        yield return new("created", XmlConvert.ToString(i.Created, XmlDateTimeSerializationMode.Utc));
        yield return new("modified", XmlConvert.ToString(i.Modified, XmlDateTimeSerializationMode.Utc));
        if (i.Type == "file")
        {
            yield return new("fileSize", i.Data.Length.ToString());
            yield return new("fileExtension", i.Ext);
            yield return new("mimeType", i.Mime);
        }
        yield return new("status", status);
    }

    /// <summary>Writes the XML, or the JSON when a GET asks format=json (write replies are always
    /// XML); nothing for HEAD.</summary>
    static void Write(HttpContext ctx, int code, XElement xml, object json)
    {
        ctx.Response.StatusCode = code;
        if (ctx.Request.Method == "HEAD") return;
        bool asJson = ctx.Request.Method == "GET" && ctx.Request.Query["format"] == "json";
        ctx.Response.ContentType = asJson ? "application/json" : "application/xml";
        string text = asJson ? JsonSerializer.Serialize(json) : xml.ToString(SaveOptions.DisableFormatting);
        ctx.Response.WriteAsync(text).Wait();
    }

    static async Task<byte[]> Bytes(Stream stream)
    {
        var memory = new MemoryStream();
        await stream.CopyToAsync(memory);
        return memory.ToArray();
    }
}
