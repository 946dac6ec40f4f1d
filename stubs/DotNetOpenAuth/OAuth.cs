// Stand-in for the DotNetOpenAuth library (not served by the package registry here): only the members the parts call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using DotNetOpenAuth.Messaging;
using DotNetOpenAuth.OAuth.ChannelElements;
using DotNetOpenAuth.OAuth.Messages;

namespace DotNetOpenAuth.OAuth
{
    public enum ProtocolVersion
    {
        V10,
        V10a,
    }

    /// <summary>The endpoints and signing of one OAuth 1.0 service provider.</summary>
    public class ServiceProviderDescription
    {
        public MessageReceivingEndpoint RequestTokenEndpoint { get; set; }
        public MessageReceivingEndpoint UserAuthorizationEndpoint { get; set; }
        public MessageReceivingEndpoint AccessTokenEndpoint { get; set; }
        public HmacSha1SigningBindingElement[] TamperProtectionElements { get; set; }
        public ProtocolVersion ProtocolVersion { get; set; }
    }

    /// <summary>Signs requests for a consumer and runs the token exchanges, keeping tokens in the token manager.</summary>
    public abstract class ConsumerBase
    {
        protected ConsumerBase(ServiceProviderDescription serviceDescription, IConsumerTokenManager tokenManager)
        {
            ServiceProvider = serviceDescription;
            TokenManager = tokenManager;
        }

        public ServiceProviderDescription ServiceProvider { get; private set; }
        public IConsumerTokenManager TokenManager { get; private set; }

        private HmacSha1SigningBindingElement Signer
        {
            get
            {
                var elements = ServiceProvider.TamperProtectionElements;
                return elements != null && elements.Length > 0 ? elements[0] : new HmacSha1SigningBindingElement();
            }
        }

        /// <summary>A request to the endpoint, signed with the access token, its OAuth data in the Authorization header.</summary>
        public HttpWebRequest PrepareAuthorizedRequest(MessageReceivingEndpoint endpoint, string accessToken)
        {
            return PrepareRequest(endpoint.Location, endpoint.HttpMethod, accessToken, null);
        }

        /// <summary>Sends the signed request; an error status comes back as the response too.</summary>
        public IncomingWebResponse PrepareAuthorizedRequestAndSend(MessageReceivingEndpoint endpoint, string accessToken)
        {
            return Send(PrepareAuthorizedRequest(endpoint, accessToken));
        }

        /// <summary>Gets a request token, keeps it in the token manager, and returns the user authorization URL.</summary>
        protected Uri RequestUserAuthorization(IDictionary<string, string> requestParameters, IDictionary<string, string> redirectParameters, out string requestToken)
        {
            var location = AddQuery(ServiceProvider.RequestTokenEndpoint.Location, requestParameters);
            var extra = new Dictionary<string, string>();
            if (ServiceProvider.ProtocolVersion == ProtocolVersion.V10a)
            {
                extra["oauth_callback"] = "oob";
            }
            var reply = Exchange(PrepareRequest(location, ServiceProvider.RequestTokenEndpoint.HttpMethod, null, extra));
            requestToken = reply["oauth_token"];
            TokenManager.StoreNewRequestToken(requestToken, reply["oauth_token_secret"]);

            var authorize = new Dictionary<string, string>(redirectParameters ?? new Dictionary<string, string>());
            authorize["oauth_token"] = requestToken;
            return AddQuery(ServiceProvider.UserAuthorizationEndpoint.Location, authorize);
        }

        /// <summary>Trades an authorized request token for an access token, which the token manager keeps.</summary>
        protected AuthorizedTokenResponse ProcessUserAuthorization(string requestToken, string verifier)
        {
            var extra = new Dictionary<string, string>();
            if (verifier != null)
            {
                extra["oauth_verifier"] = verifier;
            }
            var endpoint = ServiceProvider.AccessTokenEndpoint;
            var reply = Exchange(PrepareRequest(endpoint.Location, endpoint.HttpMethod, requestToken, extra));
            var response = new AuthorizedTokenResponse(reply["oauth_token"], reply["oauth_token_secret"]);
            foreach (var pair in reply.Where(p => p.Key != "oauth_token" && p.Key != "oauth_token_secret"))
            {
                response.ExtraData[pair.Key] = pair.Value;
            }
            TokenManager.ExpireRequestTokenAndStoreNewAccessToken(TokenManager.ConsumerKey, requestToken, response.AccessToken, response.TokenSecret);
            return response;
        }

        private HttpWebRequest PrepareRequest(Uri location, string method, string token, IDictionary<string, string> extra)
        {
            var oauth = new SortedDictionary<string, string>(StringComparer.Ordinal)
            {
                { "oauth_consumer_key", TokenManager.ConsumerKey },
                { "oauth_nonce", Guid.NewGuid().ToString("N") },
                { "oauth_signature_method", Signer.SignatureMethod },
                { "oauth_timestamp", ((long)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds).ToString() },
                { "oauth_version", "1.0" },
            };
            if (!string.IsNullOrEmpty(token))
            {
                oauth["oauth_token"] = token;
            }
            foreach (var pair in extra ?? new Dictionary<string, string>())
            {
                oauth[pair.Key] = pair.Value;
            }
            string tokenSecret = string.IsNullOrEmpty(token) ? string.Empty : TokenManager.GetTokenSecret(token);
            oauth["oauth_signature"] = Signer.Sign(method, location, oauth, TokenManager.ConsumerSecret, tokenSecret);

            var request = (HttpWebRequest)WebRequest.Create(location);
            request.Method = method;
            request.Headers.Add(HttpRequestHeader.Authorization,
                "OAuth " + string.Join(",", oauth.Select(p => HmacSha1SigningBindingElement.Encode(p.Key) + "=\"" + HmacSha1SigningBindingElement.Encode(p.Value) + "\"")));
            return request;
        }

        private static IncomingWebResponse Send(HttpWebRequest request)
        {
            try
            {
                return new IncomingWebResponse((HttpWebResponse)request.GetResponse());
            }
            catch (WebException ex) when (ex.Response is HttpWebResponse)
            {
                return new IncomingWebResponse((HttpWebResponse)ex.Response);
            }
        }

        private static Dictionary<string, string> Exchange(HttpWebRequest request)
        {
            if (request.Method == "POST" || request.Method == "PUT")
            {
                request.ContentLength = 0;
            }
            // An error status makes GetResponse throw a WebException, which reaches the caller
            // unchanged here; the real DotNetOpenAuth wraps such failures in a ProtocolException
            // instead.
            using (var response = request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
            {
                var values = HttpUtility.ParseQueryString(reader.ReadToEnd());
                return values.AllKeys.Where(k => k != null).ToDictionary(k => k, k => values[k]);
            }
        }

        private static Uri AddQuery(Uri location, IDictionary<string, string> parameters)
        {
            if (parameters == null || parameters.Count == 0)
            {
                return location;
            }
            var builder = new UriBuilder(location);
            string query = string.Join("&", parameters.Select(p => HmacSha1SigningBindingElement.Encode(p.Key) + "=" + HmacSha1SigningBindingElement.Encode(p.Value)));
            builder.Query = string.IsNullOrEmpty(builder.Query) ? query : builder.Query.Substring(1) + "&" + query;
            return builder.Uri;
        }
    }

    /// <summary>Consumer for desktop programs: the program shows the authorization page itself.</summary>
    public class DesktopConsumer : ConsumerBase
    {
        public DesktopConsumer(ServiceProviderDescription serviceDescription, IConsumerTokenManager tokenManager)
            : base(serviceDescription, tokenManager)
        {
        }

        public new Uri RequestUserAuthorization(IDictionary<string, string> requestParameters, IDictionary<string, string> redirectParameters, out string requestToken)
        {
            return base.RequestUserAuthorization(requestParameters, redirectParameters, out requestToken);
        }

        public new AuthorizedTokenResponse ProcessUserAuthorization(string requestToken, string verifier)
        {
            return base.ProcessUserAuthorization(requestToken, verifier);
        }
    }

    /// <summary>Consumer for web sites: the provider sends the browser back to the site's callback.</summary>
    public class WebConsumer : ConsumerBase
    {
        public WebConsumer(ServiceProviderDescription serviceDescription, IConsumerTokenManager tokenManager)
            : base(serviceDescription, tokenManager)
        {
        }

        /// <summary>Reads oauth_token and oauth_verifier from the current request; null when it carries no token.</summary>
        public AuthorizedTokenResponse ProcessUserAuthorization()
        {
            var query = HttpContext.Current.Request.QueryString;
            string requestToken = query["oauth_token"];
            if (string.IsNullOrEmpty(requestToken))
            {
                return null;
            }
            return ProcessUserAuthorization(requestToken, query["oauth_verifier"]);
        }
    }
}

namespace DotNetOpenAuth.OAuth.ChannelElements
{
    /// <summary>Where a consumer keeps its key, its secret and the tokens with their secrets.</summary>
    public interface IConsumerTokenManager
    {
        string ConsumerKey { get; }
        string ConsumerSecret { get; }
        string GetTokenSecret(string token);
        void StoreNewRequestToken(string requestToken, string requestTokenSecret);
        void ExpireRequestTokenAndStoreNewAccessToken(string consumerKey, string requestToken, string accessToken, string accessTokenSecret);
    }

    public interface IOpenIdOAuthTokenManager
    {
    }

    /// <summary>OAuth 1.0 HMAC-SHA1 signing.</summary>
    public class HmacSha1SigningBindingElement
    {
        public string SignatureMethod
        {
            get { return "HMAC-SHA1"; }
        }

        /// <summary>Signs the base string of method, URL, its query and the OAuth parameters.</summary>
        public string Sign(string method, Uri location, IDictionary<string, string> oauthParameters, string consumerSecret, string tokenSecret)
        {
            // Only the OAuth parameters and the URL's query enter the base string. This stub
            // leaves out form-encoded body parameters, which OAuth 1.0 and the real library also
            // sign.
            var all = oauthParameters.Where(p => p.Key != "oauth_signature").ToList();
            var query = HttpUtility.ParseQueryString(location.Query);
            foreach (string key in query.AllKeys.Where(k => k != null))
            {
                all.AddRange(query.GetValues(key).Select(v => new KeyValuePair<string, string>(key, v)));
            }
            string normalized = string.Join("&", all
                .Select(p => Encode(p.Key) + "=" + Encode(p.Value))
                .OrderBy(s => s, StringComparer.Ordinal));
            string url = location.Scheme.ToLowerInvariant() + "://" + location.Host.ToLowerInvariant()
                + (location.IsDefaultPort ? "" : ":" + location.Port) + location.AbsolutePath;
            string baseString = method.ToUpperInvariant() + "&" + Encode(url) + "&" + Encode(normalized);
            using (var hmac = new HMACSHA1(Encoding.ASCII.GetBytes(Encode(consumerSecret) + "&" + Encode(tokenSecret))))
            {
                return Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(baseString)));
            }
        }

        /// <summary>RFC 3986 percent-encoding of the UTF-8 bytes.</summary>
        public static string Encode(string value)
        {
            var sb = new StringBuilder();
            foreach (byte b in Encoding.UTF8.GetBytes(value ?? string.Empty))
            {
                char c = (char)b;
                if ((c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c >= '0' && c <= '9') || c == '-' || c == '.' || c == '_' || c == '~')
                    sb.Append(c);
                else
                    sb.Append('%').Append(b.ToString("X2"));
            }
            return sb.ToString();
        }
    }
}

namespace DotNetOpenAuth.OAuth.Messages
{
    /// <summary>The access token reply, with every other value it carried in ExtraData.</summary>
    public class AuthorizedTokenResponse
    {
        public AuthorizedTokenResponse(string accessToken, string tokenSecret)
        {
            AccessToken = accessToken;
            TokenSecret = tokenSecret;
            ExtraData = new Dictionary<string, string>();
        }

        public string AccessToken { get; private set; }
        public string TokenSecret { get; private set; }
        public IDictionary<string, string> ExtraData { get; private set; }
    }
}
