/*
 * Signs HTTP requests by hand under OAuth 1.0 with HMAC-SHA1. GenerateSignature gathers the oauth_
 * parameters, the URL query and the form body, builds the normalised URL and the sorted parameter
 * string, and hashes the signature base string. GetOAuthHeader generates one timestamp and nonce,
 * uses them for the signature, and then rebuilds the same oauth_ parameters so the header carries
 * exactly the values that were signed. UrlUtils.UrlEncode does all of the percent-encoding.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Web;

namespace ConsumerHelpers.Utils
{
    /// <summary>
    /// OAuth 1.0 signing for requests built by hand: the signature base string, HMAC-SHA1 and the
    /// Authorization header.
    /// </summary>
    public class OAuthUtil
    {
        public enum SignatureTypes
        {
            HMACSHA1
        }

        public static string GenerateTimeStamp()
        {
            // Whole seconds since the Unix epoch, truncated; 1.9 s after the epoch gives "1".
            return ((long)(DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds).ToString();
        }

        public static string GenerateNonce()
        {
            // 32 lowercase hex digits with no hyphens.
            return Guid.NewGuid().ToString("N");
        }

        /// <summary>
        /// Signs the url's query, the form-encoded postData and the oauth_ parameters. A null or
        /// empty token is left out. normalizedRequestParameters holds every signed parameter,
        /// encoded and sorted, ready for a query string.
        /// </summary>
        public static string GenerateSignature(Uri url, string consumerKey, string consumerSecret, string token, string tokenSecret, string httpMethod, string timeStamp, string nonce, SignatureTypes signatureType, string version, string postData, out string normalizedUrl, out string normalizedRequestParameters)
        {
            var parameters = OAuthParameters(consumerKey, token, timeStamp, nonce, version);
            // ParseQueryString drops the leading '?' and decodes the values; they are encoded
            // again below.
            AddForm(parameters, url.Query);
            AddForm(parameters, postData);

            normalizedUrl = url.Scheme.ToLowerInvariant() + "://" + url.Host.ToLowerInvariant()
                + (url.IsDefaultPort ? "" : ":" + url.Port) + url.AbsolutePath;
            // Each pair is encoded first, then the "key=value" strings are sorted ordinally as
            // whole strings.
            normalizedRequestParameters = string.Join("&", parameters
                .Select(p => UrlUtils.UrlEncode(p.Key) + "=" + UrlUtils.UrlEncode(p.Value))
                .OrderBy(s => s, StringComparer.Ordinal));

            // The URL and the parameter string are encoded a second time, so their '&' and '='
            // become %26 and %3D inside the base string.
            string signatureBase = httpMethod.ToUpperInvariant() + "&" + UrlUtils.UrlEncode(normalizedUrl) + "&" + UrlUtils.UrlEncode(normalizedRequestParameters);
            // A null tokenSecret encodes to empty, so a call without a token uses the key
            // "secret&".
            string key = UrlUtils.UrlEncode(consumerSecret) + "&" + UrlUtils.UrlEncode(tokenSecret);
            using (var hmac = new HMACSHA1(Encoding.ASCII.GetBytes(key)))
            {
                // The base string is pure ASCII after percent-encoding.
                return Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(signatureBase)));
            }
        }

        public static string GetOAuthHeader(Uri url, string consumerKey, string consumerSecret, string token, string tokenSecret, string httpMethod)
        {
            return GetOAuthHeader(url, consumerKey, consumerSecret, token, tokenSecret, httpMethod, null);
        }

        /// <summary>
        /// The Authorization header value: the oauth_ parameters and the signature, which also
        /// covers the url's query and the form-encoded postData.
        /// </summary>
        public static string GetOAuthHeader(Uri url, string consumerKey, string consumerSecret, string token, string tokenSecret, string httpMethod, string postData)
        {
            string timeStamp = GenerateTimeStamp();
            string nonce = GenerateNonce();
            string normalizedUrl, normalizedRequestParameters;
            string signature = GenerateSignature(url, consumerKey, consumerSecret, token, tokenSecret, httpMethod, timeStamp, nonce,
                SignatureTypes.HMACSHA1, "1.0", postData, out normalizedUrl, out normalizedRequestParameters);

            // The same timestamp and nonce are reused, because the header must carry the values
            // that were signed.
            var parameters = OAuthParameters(consumerKey, token, timeStamp, nonce, "1.0");
            parameters.Add(new KeyValuePair<string, string>("oauth_signature", signature));
            // The query and form parameters are signed but not placed in the header; they travel
            // in the request itself. The signature is encoded because Base64 can contain '+', '/'
            // and '='.
            return "OAuth " + string.Join(",", parameters.Select(p => p.Key + "=\"" + UrlUtils.UrlEncode(p.Value) + "\""));
        }

        private static List<KeyValuePair<string, string>> OAuthParameters(string consumerKey, string token, string timeStamp, string nonce, string version)
        {
            var parameters = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("oauth_consumer_key", consumerKey),
                new KeyValuePair<string, string>("oauth_nonce", nonce),
                new KeyValuePair<string, string>("oauth_signature_method", "HMAC-SHA1"),
                new KeyValuePair<string, string>("oauth_timestamp", timeStamp),
            };
            // Null or empty token and version are omitted from both the signature and the header.
            if (!string.IsNullOrEmpty(token))
                parameters.Add(new KeyValuePair<string, string>("oauth_token", token));
            if (!string.IsNullOrEmpty(version))
                parameters.Add(new KeyValuePair<string, string>("oauth_version", version));
            return parameters;
        }

        private static void AddForm(List<KeyValuePair<string, string>> parameters, string form)
        {
            var values = HttpUtility.ParseQueryString(form ?? string.Empty);
            // Entries without '=', such as "?flag", have a null key and are skipped.
            foreach (string name in values.AllKeys.Where(k => k != null))
            {
                // A repeated name contributes one pair per value.
                parameters.AddRange(values.GetValues(name).Select(v => new KeyValuePair<string, string>(name, v)));
            }
        }
    }

    public class UrlUtils
    {
        /// <summary>
        /// RFC 3986 percent-encoding of the UTF-8 bytes, upper-case hex, as OAuth signs.
        /// </summary>
        public static string UrlEncode(string value)
        {
            var sb = new StringBuilder();
            // Null encodes as an empty string.
            foreach (byte b in Encoding.UTF8.GetBytes(value ?? string.Empty))
            {
                char c = (char)b;
                // Bytes of 0x80 and above never match these ranges, so UTF-8 sequences are always
                // escaped: "é" becomes "%C3%A9", a space "%20", and "~" stays as it is.
                if ((c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c >= '0' && c <= '9') || c == '-' || c == '.' || c == '_' || c == '~')
                    sb.Append(c);
                else
                    sb.Append('%').Append(b.ToString("X2"));
            }
            return sb.ToString();
        }
    }
}
