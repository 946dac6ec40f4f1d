/*
 * Shared helpers for the sign-in and storage tests. The consumer key, secret and access-token URL
 * are read from CloudConfig once, when the class is first used; Settings.Use runs as a module
 * initializer, so CloudConfig already points at the copied config by then. Approve plays the user
 * at the authorize page, and SignIn chains request token, approval and access-token exchange
 * through a DesktopConsumer. Get reads a response body, Status pulls the HTTP status out of a
 * thrown WebException, and ClearRegistry empties the key that holds the desktop sign-in.
 */
using System;
using System.IO;
using System.Net;
using ConsumerHelpers.Config;
using ConsumerHelpers.Identity;
using ConsumerHelpers.TokenManagers;
using DotNetOpenAuth.OAuth;
using DotNetOpenAuth.OAuth.Messages;
using Microsoft.Win32;
using Xunit;

// The sign-in sits in one registry key, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ConsumerHelpers.Tests
{
    /// <summary>Calls on the sign-in stand-in (users of stubs/StubServer/Data/identity/users.json).</summary>
    internal static class Cloud
    {
        internal const string RegPath = "Software\\Autodesk\\Fabrication\\Cloud Services";
        internal const string UserGuid = "5c1b7e0a-2f6d-4e8b-9a31-7d2c4f8e6b10";
        internal static readonly string Key = CloudConfig.AppSetting("identityOAuthConsumerKey");
        internal static readonly string Secret = CloudConfig.AppSetting("identityOAuthConsumerSecret");
        internal static readonly string AccessUrl = CloudConfig.AppSetting("identityOAuthAccessTokenURL");

        /// <summary>Approves at the authorize page as fabuser; the URL the browser ends on.</summary>
        internal static Uri Approve(Uri page, string password = "fabpass")
        {
            // The page URI must already carry a query string, because the extra arguments are
            // appended with '&'. WebRequest follows redirects, so ResponseUri is wherever the
            // approval finally lands, such as the callback URL carrying the approved token.
            using (var response = WebRequest.Create(page + "&user=fabuser&password=" + password + "&allow=1").GetResponse())
                return response.ResponseUri;
        }

        /// <summary>A full sign-in through a desktop consumer.</summary>
        internal static AuthorizedTokenResponse SignIn()
        {
            var tokens = new InMemoryTokenManager { ConsumerKey = Key, ConsumerSecret = Secret };
            var consumer = new DesktopConsumer(new IdentityOAuthConsumer().ServiceDescription, tokens);
            // Approval has to come between requesting the token and exchanging it. The returned
            // page URI is ignored, and the verifier passed to the exchange is null.
            Approve(consumer.RequestUserAuthorization(null, null, out string requestToken));
            return consumer.ProcessUserAuthorization(requestToken, null);
        }

        internal static string Get(Uri url)
        {
            using (var response = WebRequest.Create(url).GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
                return reader.ReadToEnd();
        }

        internal static HttpStatusCode Status(Func<object> call)
        {
            // Fails the test unless the call throws a WebException. The cast assumes the exception
            // carries an HTTP response, as it does for an error status reply.
            var ex = Assert.Throws<WebException>(call);
            return ((HttpWebResponse)ex.Response).StatusCode;
        }

        internal static void ClearRegistry()
        {
            // CreateSubKey opens the key or creates it if it is missing, so clearing also works on
            // a fresh profile. Only the values are removed; the key itself stays.
            using (var key = Registry.CurrentUser.CreateSubKey(RegPath))
                foreach (string name in key.GetValueNames())
                    key.DeleteValue(name);
        }
    }
}
