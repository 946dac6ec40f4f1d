/*
 * End-to-end OAuth 1.0 tests against the identity service named in the config. They cover the
 * desktop flow that stores the access token in the registry, the registry expiry rule, the web
 * callback flow, refusal of wrong passwords and verifiers, xAuth password exchange, session
 * refresh and revocation, and form-body parsing. Cloud.Approve acts as the user at the authorize
 * page. Callback installs an HttpContext holding the callback query, which is where the web
 * consumers read oauth_token and oauth_verifier when given null. Tests that touch the registry key
 * clear it first.
 */
using System;
using System.IO;
using System.Net;
using System.Web;
using ConsumerHelpers.Config;
using ConsumerHelpers.Models;
using ConsumerHelpers.Storage;
using ConsumerHelpers.TokenManagers;
using ConsumerHelpers.Utils;
using DotNetOpenAuth.OAuth;
using Microsoft.Win32;
using Xunit;

namespace ConsumerHelpers.Tests
{
    public class SignInTests
    {
        [Fact]
        public void DesktopSignInKeepsTheAccessTokenInTheRegistry()
        {
            Cloud.ClearRegistry();
            var consumer = new DesktopStorageConsumer(Cloud.Key, Cloud.Secret);
            // With the registry cleared there is no stored token, so a new consumer starts out
            // expired.
            Assert.True(consumer.isTokenExpired);
            Uri page = consumer.RequestUserAuthorization(null, out string requestToken);
            Assert.Contains("Allow", Cloud.Approve(page).AbsoluteUri);
            var reply = consumer.ProcessUserAuthorization(requestToken, null);
            Assert.Equal(reply.AccessToken, consumer.getToken());
            Assert.Equal(reply.TokenSecret, consumer.getTokenSecret(reply.AccessToken));
            // OAuthSession reads the user's GUID from the access-token reply.
            Assert.Equal(Cloud.UserGuid, new OAuthSession(reply).UserGuid);
        }

        /// <summary>
        /// Cases: with no stored token the consumer counts as expired. A token issued 60 seconds
        /// ago with a 3600-second lifetime is still valid. One issued 7200 seconds ago is past
        /// issue time plus 3600 and is expired.
        /// </summary>
        [Theory]
        [InlineData(null, true)]
        [InlineData(-60, false)]
        [InlineData(-7200, true)]
        public void StoredTokenExpiresAnHourAfterItsIssueTime(int? issuedSecondsAgo, bool expired)
        {
            Cloud.ClearRegistry();
            if (issuedSecondsAgo != null)
            {
                using (var key = Registry.CurrentUser.CreateSubKey(Cloud.RegPath))
                {
                    key.SetValue("AccessToken", "t");
                    key.SetValue("TokenExpires", "3600");
                    // The issue time is stored as a culture-formatted UTC time string.
                    key.SetValue("TokenIssued", DateTime.UtcNow.AddSeconds(issuedSecondsAgo.Value).ToString());
                }
            }
            Assert.Equal(expired, new DesktopStorageConsumer(Cloud.Key, Cloud.Secret).isTokenExpired);
        }

        [Fact]
        public void WebCallbackTradesTheApprovedTokenForAnAccessToken()
        {
            var tokens = TokenManagerFactory.GetTokenManager(TokenManagerType.InMemoryTokenManager);
            var web = new SharedWebConsumer(tokens);
            // The request token comes from a DesktopConsumer sharing the same token manager, so
            // the web consumer later finds its secret. The token itself is discarded because the
            // approved callback query carries it.
            Uri back = Cloud.Approve(new DesktopConsumer(web.ServiceDescription, tokens).RequestUserAuthorization(null, null, out _));
            // Installs the approved callback's query as the current request, which
            // ProcessUserAuthorization(null) then reads.
            Callback(back.Query.TrimStart('?'));
            var reply = web.ProcessUserAuthorization(null);
            Assert.Equal(reply.AccessToken, tokens.GetToken());
            Assert.False(tokens.isExpired);
        }

        [Fact]
        public void UnapprovedTokenOrWrongVerifierIsRefused()
        {
            var tokens = new InMemoryTokenManager();
            var web = new WebStorageConsumer(tokens);
            var desktop = new DesktopConsumer(web.ServiceDescription, tokens);
            Uri page = desktop.RequestUserAuthorization(null, null, out string requestToken);
            // A wrong password gets 401 from the authorize page and leaves the token unapproved,
            // so exchanging it also gets 401.
            Assert.Equal(HttpStatusCode.Unauthorized, Cloud.Status(() => Cloud.Approve(page, "wrong")));
            Assert.Equal(HttpStatusCode.Unauthorized, Cloud.Status(() => desktop.ProcessUserAuthorization(requestToken, null)));

            Cloud.Approve(page);
            // Even after a real approval, a forged verifier fails the exchange and leaves the
            // manager expired.
            Callback("oauth_token=" + requestToken + "&oauth_verifier=wrong");
            Assert.Equal(HttpStatusCode.Unauthorized, Cloud.Status(() => web.ProcessUserAuthorization(null)));
            Assert.True(tokens.isExpired);
        }

        [Fact]
        public void XAuthGivesATokenPair()
        {
            Assert.True(XAuthUtil.makeXAuthRequest(Cloud.Key, Cloud.Secret, "fabuser", "fabpass", Cloud.AccessUrl, out string token, out string secret));
            // Both the issued token and its secret are 32 characters long.
            Assert.Equal(32, token.Length);
            Assert.Equal(32, secret.Length);
        }

        [Theory]
        [InlineData("fab-consumer-secret", "wrong")]
        [InlineData("not-the-secret", "fabpass")]
        public void XAuthFailsOnWrongPasswordOrSignature(string consumerSecret, string password)
        {
            Assert.False(XAuthUtil.makeXAuthRequest(Cloud.Key, consumerSecret, "fabuser", password, Cloud.AccessUrl, out string token, out _));
            // On failure the out token is set to an empty string rather than left null.
            Assert.Equal("", token);
        }

        [Fact]
        public void SessionRefreshesThenRevokes()
        {
            var session = Cloud.SignIn();
            // The session handle from the first access reply is what lets RefreshTokenRequest get
            // a new token pair. The built URL is fetched with a plain GET.
            string handle = session.ExtraData["oauth_session_handle"];
            var fresh = OAuthRequestHelper.GetCollectionFromBody(Cloud.Get(
                OAuthRequestHelper.RefreshTokenRequest(Cloud.Key, Cloud.Secret, handle, session.AccessToken, session.TokenSecret, Cloud.AccessUrl)));
            Assert.NotEqual(session.AccessToken, fresh["oauth_token"]);
            // Refreshing keeps the same session handle, which OAuthSession exposes as the refresh
            // token.
            Assert.Equal(handle, new OAuthSession(fresh).RefreshToken.Token);

            string invalidate = CloudConfig.AppSetting("identityOAuthInvalidateTokenURL");
            // Revocation must be signed with the current token secret. A wrong secret returns
            // false and leaves the session alive, as the next revocation succeeds.
            Assert.False(OAuthRequestHelper.RevokeTokenRequest(Cloud.Key, Cloud.Secret, handle, fresh["oauth_token"], "wrong-secret", invalidate));
            Assert.True(OAuthRequestHelper.RevokeTokenRequest(Cloud.Key, Cloud.Secret, handle, fresh["oauth_token"], fresh["oauth_token_secret"], invalidate));
            Uri again = OAuthRequestHelper.RefreshTokenRequest(Cloud.Key, Cloud.Secret, handle, fresh["oauth_token"], fresh["oauth_token_secret"], Cloud.AccessUrl);
            // Once revoked, the handle no longer refreshes, and the same kind of signed request
            // now gets 401.
            Assert.Equal(HttpStatusCode.Unauthorized, Cloud.Status(() => Cloud.Get(again)));
        }

        [Fact]
        public void BodyParsingKeepsOnlyPairsAndDecodesValues()
        {
            // 'flag' has no '=' and 'c=1=2' has two, so both are dropped. The repeated key a comes
            // back as '1,2'. %20 decodes to a space and %2B to '+'.
            var values = OAuthRequestHelper.GetCollectionFromBody("a=1&b=x%20y%2Bz&flag&c=1=2&a=2");
            Assert.Equal("1,2", values["a"]);
            Assert.Equal("x y+z", values["b"]);
            Assert.Null(values["flag"]);
            Assert.Null(values["c"]);
        }

        private static void Callback(string query)
        {
            // An empty file name and TextWriter.Null give a request made only of the URL and
            // query, with all response output discarded.
            HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/callback", query), new HttpResponse(TextWriter.Null));
        }
    }
}
