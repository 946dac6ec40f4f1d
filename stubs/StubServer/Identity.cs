// Stand-in for the sign-in service: OAuth 1.0 (HMAC-SHA1 checked against the consumer and token
// secrets) with request tokens, a user authorize page, access tokens with session handles that
// refresh and revoke, XAuth, and the user entitlement endpoints. Every signed request must name
// oauth_version 1.0 (all callers in the parts send it). Users, consumers and entitlements
// come from Data/identity/users.json; tokens are kept in memory.
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using System.Text.RegularExpressions;
using System.Xml.Linq;

static class Identity
{
    const int AccessSeconds = 3600, SessionSeconds = 30 * 24 * 3600;

    record Entitlement(string Service, string Name, string Type, string UserType, string Contract, string SubscriptionType,
        string ServiceName, string[] Plcs, string[] Serials, Dictionary<string, string> Metadata);
    record User(string Name, string Password, string Guid, Entitlement[] Entitlements);
    record Consumer(string Key, string Secret);
    record Book(Consumer[] Consumers, User[] Users);

    class Token
    {
        public string Secret, Consumer, Callback, Verifier, Session;
        public User User;
        public bool Access, Revoked;
        public DateTime Expires;
    }

    class Session
    {
        public User User;
        public string Consumer, Token;
        public DateTime Expires;
    }

    static Book book;
    static readonly object Lock = new();
    static readonly Dictionary<string, Token> Tokens = new();
    static readonly Dictionary<string, Session> Sessions = new();

    public static void Map(WebApplication app, string data)
    {
        book = JsonSerializer.Deserialize<Book>(File.ReadAllText(Path.Combine(data, "identity", "users.json")),
            new JsonSerializerOptions { PropertyNameCaseInsensitive = true });
        string[] getPost = { "GET", "POST" };
        app.MapMethods("/OAuth/RequestToken", getPost, RequestToken);
        app.MapMethods("/OAuth/Authorize", getPost, Authorize);
        app.MapGet("/OAuth/Allow", (string oauth_verifier) =>
            Results.Content("<html><body><p>Access allowed. Verifier: " + WebUtility.HtmlEncode(oauth_verifier) + "</p></body></html>", "text/html"));
        app.MapMethods("/OAuth/AccessToken", getPost, AccessToken);
        app.MapMethods("/OAuth/InvalidateToken", getPost, Invalidate);
        app.MapGet("/identity/users/{guid}/entitlements/service/{name}", ServiceAuth);
        app.MapGet("/identity/users/{guid}", UserEntitlements);
    }

    /// <summary>Whether the token is a live (issued, not revoked, not expired) access token.</summary>
    public static bool IsAccessToken(string token)
    {
        lock (Lock)
            return token != null && Tokens.TryGetValue(token, out var t) && t.Access && !t.Revoked && t.Expires > DateTime.UtcNow;
    }

    /// <summary>The guid of the user the token was issued to, or null.</summary>
    public static string UserOf(string token)
    {
        lock (Lock)
            return token != null && Tokens.TryGetValue(token, out var t) && t.User != null ? t.User.Guid : null;
    }

    static async Task<IResult> RequestToken(HttpRequest req)
    {
        var (all, p) = await Read(req);
        lock (Lock)
        {
            string problem = Check(req, all, p, out var t) ?? (t != null ? "token_rejected" : null);
            if (problem != null) return Problem(problem);
            string token = NewId(), secret = NewId(), callback = p.GetValueOrDefault("oauth_callback");
            // RFC 5849 requires oauth_callback on this request ("oob" when there is none) and a
            // reply that always carries oauth_callback_confirmed=true. This stub also accepts a
            // request without a callback and then leaves oauth_callback_confirmed out.
            Tokens[token] = new Token { Secret = secret, Consumer = p["oauth_consumer_key"], Callback = callback, Expires = DateTime.UtcNow.AddMinutes(15) };
            return callback == null ? Form(("oauth_token", token), ("oauth_token_secret", secret))
                : Form(("oauth_token", token), ("oauth_token_secret", secret), ("oauth_callback_confirmed", "true"));
        }
    }

    /// <summary>The sign-in page; with allow=1 and a known user it approves the request token and
    /// sends the browser to the consumer's callback, or to /OAuth/Allow.</summary>
    static async Task<IResult> Authorize(HttpRequest req)
    {
        var (_, p) = await Read(req);
        string token = p.GetValueOrDefault("oauth_token");
        lock (Lock)
        {
            if (token == null || !Tokens.TryGetValue(token, out var t) || t.Access || t.Expires < DateTime.UtcNow)
                return Results.Text("oauth_problem=token_rejected", statusCode: 400);
            if (p.GetValueOrDefault("allow") != "1") return Page(token, "", 200);
            var user = book.Users.FirstOrDefault(u => u.Name == p.GetValueOrDefault("user") && u.Password == p.GetValueOrDefault("password"));
            if (user == null) return Page(token, "Wrong user name or password.", 401);
            t.User = user;
            t.Verifier = NewId().Substring(0, 10);
            string back = string.IsNullOrEmpty(t.Callback) || t.Callback == "oob" ? "/OAuth/Allow" : t.Callback;
            return Results.Redirect(back + (back.Contains('?') ? "&" : "?") + "oauth_token=" + Enc(token) + "&oauth_verifier=" + t.Verifier);
        }
    }

    static IResult Page(string token, string message, int status) => Results.Content(
        "<html><body><h3>Sign in</h3><p>" + WebUtility.HtmlEncode(message) + "</p><form method=\"post\" action=\"/OAuth/Authorize\">" +
        "<input type=\"hidden\" name=\"oauth_token\" value=\"" + WebUtility.HtmlEncode(token) + "\"/>" +
        "<p>User name <input name=\"user\"/></p><p>Password <input name=\"password\" type=\"password\"/></p>" +
        "<button name=\"allow\" value=\"1\">Allow</button></form></body></html>", "text/html", null, status);

    /// <summary>Trades an approved request token, XAuth credentials (x_auth_mode=client_auth) or a
    /// session handle (refresh) for a new access token.</summary>
    static async Task<IResult> AccessToken(HttpRequest req)
    {
        var (all, p) = await Read(req);
        lock (Lock)
        {
            string problem = Check(req, all, p, out var t);
            if (problem != null) return Problem(problem);
            string consumer = p["oauth_consumer_key"];
            if (p.GetValueOrDefault("x_auth_mode") == "client_auth")
            {
                var user = book.Users.FirstOrDefault(u => u.Name == p.GetValueOrDefault("x_auth_username") && u.Password == p.GetValueOrDefault("x_auth_password"));
                return user == null ? Problem("permission_denied") : Issue(consumer, user, null);
            }
            if (p.TryGetValue("oauth_session_handle", out var handle))
            {
                if (t == null || !t.Access || t.Revoked || t.Session != handle || !Sessions.TryGetValue(handle, out var s) || s.Expires < DateTime.UtcNow)
                    return Problem("permission_denied");
                Tokens[s.Token].Revoked = true;
                return Issue(consumer, s.User, handle);
            }
            if (t == null || t.Access || t.User == null || t.Expires < DateTime.UtcNow) return Problem("permission_unknown");
            // RFC 5849 requires oauth_verifier on every request-token exchange. Here it is checked
            // only when the request token has a callback or the request names a verifier, so a
            // token approved without a callback is traded without one.
            if ((t.Callback != null || p.ContainsKey("oauth_verifier")) && p.GetValueOrDefault("oauth_verifier") != t.Verifier)
                return Problem("verifier_invalid");
            Tokens.Remove(p["oauth_token"]);
            return Issue(consumer, t.User, null);
        }
    }

    static IResult Issue(string consumer, User user, string handle)
    {
        handle ??= NewId();
        string token = NewId(), secret = NewId();
        Tokens[token] = new Token { Secret = secret, Consumer = consumer, User = user, Access = true, Session = handle, Expires = DateTime.UtcNow.AddSeconds(AccessSeconds) };
        if (!Sessions.TryGetValue(handle, out var s))
            Sessions[handle] = s = new Session { User = user, Consumer = consumer, Expires = DateTime.UtcNow.AddSeconds(SessionSeconds) };
        s.Token = token;
        return Form(("oauth_token", token), ("oauth_token_secret", secret), ("oauth_session_handle", handle),
            ("oauth_expires_in", AccessSeconds.ToString()), ("oauth_authorization_expires_in", ((long)(s.Expires - DateTime.UtcNow).TotalSeconds).ToString()),
            ("x_oauth_user_name", user.Name), ("x_oauth_user_guid", user.Guid));
    }

    /// <summary>Revokes the session named by oauth_session_handle and every token issued in it; the
    /// request must be signed with a token of that session.</summary>
    static async Task<IResult> Invalidate(HttpRequest req)
    {
        var (all, p) = await Read(req);
        lock (Lock)
        {
            string problem = Check(req, all, p, out var t);
            if (problem != null) return Problem(problem);
            string handle = p.GetValueOrDefault("oauth_session_handle");
            if (handle == null || t == null || t.Session != handle || !Sessions.Remove(handle)) return Problem("permission_denied");
            foreach (var x in Tokens.Values.Where(x => x.Session == handle)) x.Revoked = true;
            return Results.Text("");
        }
    }

    /// <summary>CloudAuth: whether the user holds the service for that product line and serial number.</summary>
    static async Task<IResult> ServiceAuth(HttpRequest req, string guid, string name)
    {
        var (user, error) = await Owner(req, guid);
        if (error != null) return error;
        string serial = req.Query["serial"], plc = req.Query["plc"];
        bool ok = user.Entitlements.Any(e => e.Service == name && (e.Plcs.Length == 0 || e.Plcs.Contains(plc)) && (e.Serials.Length == 0 || e.Serials.Contains(serial)));
        return Results.Text(JsonSerializer.Serialize(new { Services = new[] { new { Name = name, Authorized = ok } } }), "application/json");
    }

    /// <summary>The user's entitlement list (Result.EntitlementList) and contracts (ServiceContracts),
    /// as JSON, or as XML of the same shape for format=xml.</summary>
    static async Task<IResult> UserEntitlements(HttpRequest req, string guid)
    {
        var (user, error) = await Owner(req, guid);
        if (error != null) return error;
        var body = JsonSerializer.SerializeToElement(new
        {
            Result = new { EntitlementList = user.Entitlements.Select(e => new { e.Service, e.Name, e.Type, e.UserType }) },
            ServiceContracts = user.Entitlements.GroupBy(e => e.Contract).Select(g => new
            {
                ContractNumber = g.Key,
                g.First().SubscriptionType,
                ServiceEntitlements = g.Select(e => new
                {
                    e.Name, e.ServiceName, DisplayName = e.Name,
                    ServiceMetaDataList = e.Metadata.Select(m => new { Name = m.Key, m.Value }),
                }),
            }),
        });
        return req.Query["format"] == "xml" ? Results.Text(Xml("User", body).ToString(), "application/xml") : Results.Text(body.GetRawText(), "application/json");
    }

    static XElement Xml(string name, JsonElement e) => e.ValueKind switch
    {
        JsonValueKind.Object => new XElement(name, e.EnumerateObject().Select(p => Xml(p.Name, p.Value))),
        JsonValueKind.Array => new XElement(name, e.EnumerateArray().Select(i => Xml(name.EndsWith("List") ? name[..^4] : name.TrimEnd('s'), i))),
        _ => new XElement(name, e.ToString()),
    };

    /// <summary>The user named in the path, when the request is signed with a live access token of
    /// that user; else the error reply.</summary>
    static async Task<(User, IResult)> Owner(HttpRequest req, string guid)
    {
        var (all, p) = await Read(req);
        lock (Lock)
        {
            string problem = Check(req, all, p, out var t) ?? (t == null || !IsAccessToken(p["oauth_token"]) ? "token_rejected" : null);
            if (problem != null) return (null, Problem(problem));
            return t.User.Guid == guid ? (t.User, null) : (null, Results.StatusCode(403));
        }
    }

    /// <summary>Every parameter of the request: the OAuth Authorization header, the query and a form body.</summary>
    static async Task<(List<KeyValuePair<string, string>>, Dictionary<string, string>)> Read(HttpRequest req)
    {
        var all = new List<KeyValuePair<string, string>>();
        string header = req.Headers.Authorization.ToString();
        if (header.StartsWith("OAuth "))
            foreach (Match m in Regex.Matches(header, "(\\w+)=\"([^\"]*)\""))
                if (m.Groups[1].Value != "realm") all.Add(new(m.Groups[1].Value, Uri.UnescapeDataString(m.Groups[2].Value)));
        foreach (var q in req.Query) foreach (var v in q.Value) all.Add(new(q.Key, v));
        if (req.HasFormContentType) foreach (var f in await req.ReadFormAsync()) foreach (var v in f.Value) all.Add(new(f.Key, v));
        // When a parameter name repeats, the first value is used, while RFC 5849 answers a
        // repeated protocol parameter with 400.
        return (all, all.GroupBy(kv => kv.Key).ToDictionary(g => g.Key, g => g.First().Value));
    }

    /// <summary>Checks the consumer key, the token (when one is named) and the HMAC-SHA1 signature
    /// over method, URL and all parameters; null when good, else the oauth_problem.</summary>
    static string Check(HttpRequest req, List<KeyValuePair<string, string>> all, Dictionary<string, string> p, out Token token)
    {
        // Timestamp and nonce are never checked, so a signed request sent again still passes. RFC
        // 5849 lets the server reject a stale timestamp or a used nonce.
        token = null;
        var consumer = book.Consumers.FirstOrDefault(c => c.Key == p.GetValueOrDefault("oauth_consumer_key"));
        if (consumer == null) return "consumer_key_unknown";
        // OAuth 1.0 also defines PLAINTEXT and RSA-SHA1; both get signature_method_rejected here.
        if (p.GetValueOrDefault("oauth_signature_method") != "HMAC-SHA1") return "signature_method_rejected";
        if (p.GetValueOrDefault("oauth_version") != "1.0") return "version_rejected";
        string tokenSecret = "";
        if (!string.IsNullOrEmpty(p.GetValueOrDefault("oauth_token")))
        {
            if (!Tokens.TryGetValue(p["oauth_token"], out token) || token.Consumer != consumer.Key) return "token_rejected";
            tokenSecret = token.Secret;
        }
        // Whole name=value strings are sorted, while RFC 5849 sorts by name and then by value. For
        // names a and a-b, this gives a-b=… before a=…, because '-' sorts below '='.
        string normalized = string.Join("&", all.Where(kv => kv.Key != "oauth_signature")
            .Select(kv => Enc(kv.Key) + "=" + Enc(kv.Value)).OrderBy(s => s, StringComparer.Ordinal));
        // The Host header is used as sent, port included. RFC 5849 leaves a default port (80 for
        // http, 443 for https) out of the base string, so an explicit :80 in Host changes the
        // signature.
        string url = req.Scheme + "://" + req.Host.Value.ToLowerInvariant() + req.PathBase + req.Path;
        string baseString = req.Method.ToUpperInvariant() + "&" + Enc(url) + "&" + Enc(normalized);
        using var hmac = new HMACSHA1(Encoding.ASCII.GetBytes(Enc(consumer.Secret) + "&" + Enc(tokenSecret)));
        return Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(baseString))) == p.GetValueOrDefault("oauth_signature") ? null : "signature_invalid";
    }

    static string Enc(string s) => Uri.EscapeDataString(s ?? "");
    static string NewId() => Guid.NewGuid().ToString("N");
    /// <summary>
    /// Every problem gets 401. RFC 5849 sends 400 for an unsupported signature method or parameter
    /// and keeps 401 for bad credentials, tokens and signatures.
    /// </summary>
    static IResult Problem(string problem) => Results.Text("oauth_problem=" + problem, "application/x-www-form-urlencoded", null, 401);
    static IResult Form(params (string Key, string Value)[] pairs) =>
        Results.Text(string.Join("&", pairs.Select(p => p.Key + "=" + Enc(p.Value))), "application/x-www-form-urlencoded");
}
