/*
 * Tests of library parts that need no sign-in server: configuration lookup, the three token
 * manager kinds, OpenID extension registration, and the mapping from file names to icon URLs and
 * MIME types. The token tests build every key from a fresh GUID, so persistent stores such as the
 * registry or a database never return tokens left by earlier runs. The icon test makes a throwaway
 * site folder under the temp directory and wraps it in a small HttpContextBase whose
 * Server.MapPath resolves app-relative paths under that folder. The content-type test first writes
 * a class entry into the registry.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Web;
using ConsumerHelpers.Config;
using ConsumerHelpers.OpenId.Extensions;
using ConsumerHelpers.TokenManagers;
using ConsumerHelpers.Utils;
using DotNetOpenAuth.OpenId.Provider;
using DotNetOpenAuth.OpenId.RelyingParty;
using Microsoft.Win32;
using Xunit;

namespace ConsumerHelpers.Tests
{
    public class LibraryTests
    {
        [Fact]
        public void SettingsComeFromFabCloudConfig()
        {
            Assert.Equal("fab-provisioner-key", CloudConfig.AppSetting("identityOAuthConsumerKey-Provisioner"));
            // An unknown setting yields an empty string, not null or an exception.
            Assert.Equal("", CloudConfig.AppSetting("noSuchSetting"));
        }

        [Theory]
        [InlineData(TokenManagerType.InMemoryTokenManager)]
        [InlineData(TokenManagerType.RegistryTokenManager)]
        [InlineData(TokenManagerType.DatabaseTokenManger)]
        public void TokenManagersSwapRequestAndAccessTokens(TokenManagerType type)
        {
            // A per-run id keeps the registry and database managers from colliding with tokens
            // stored by earlier runs.
            string id = Guid.NewGuid().ToString("N");
            var tokens = TokenManagerFactory.GetTokenManager(type);
            tokens.ConsumerKey = "k" + id;
            tokens.StoreNewRequestToken("r" + id, "rs");
            Assert.Equal("rs", tokens.GetTokenSecret("r" + id));
            // After the swap, GetToken returns the new access token. The old request token is
            // removed, so looking up its secret throws KeyNotFoundException.
            tokens.ExpireRequestTokenAndStoreNewAccessToken(tokens.ConsumerKey, "r" + id, "a" + id, "as");
            Assert.Equal("a" + id, tokens.GetToken());
            Assert.Equal("as", tokens.GetTokenSecret("a" + id));
            Assert.Throws<KeyNotFoundException>(() => tokens.GetTokenSecret("r" + id));
            // A second swap replaces the access token itself, as a token refresh would.
            tokens.ExpireAccessTokenAndStoreNewAccessToken(tokens.ConsumerKey, "a" + id, "b" + id, "bs");
            Assert.Equal("b" + id, tokens.GetToken());
            Assert.Equal("bs", tokens.GetTokenSecret("b" + id));
        }

        [Fact]
        public void DatabaseTokensOutliveTheManager()
        {
            string key = "k" + Guid.NewGuid().ToString("N");
            var first = TokenManagerFactory.GetTokenManager(TokenManagerType.DatabaseTokenManger);
            first.ConsumerKey = key;
            // A brand-new key has no stored token and counts as expired; inserting an authorised
            // token clears the flag.
            Assert.True(first.isExpired);
            first.insertAuthorisedTokenSecret("a" + key, "as");
            Assert.False(first.isExpired);
            // A second manager with the same key sees the token, and setting its expiry flag is
            // seen by the first manager. The state therefore lives in the database rather than in
            // either instance.
            var second = TokenManagerFactory.GetTokenManager(TokenManagerType.DatabaseTokenManger);
            second.ConsumerKey = key;
            Assert.Equal("a" + key, second.GetToken());
            second.isExpired = true;
            Assert.True(first.isExpired);
        }

        [Fact]
        public void RegisterExtensionIsMadeForItsTypeUriOnly()
        {
            var party = new OpenIdRelyingParty();
            var provider = new OpenIdProvider();
            RegisterRequestFactory.Register(party);
            RegisterRequestFactory.Register(provider);
            string uri = new RegisterRequest().TypeUri;
            var data = new Dictionary<string, string>();
            // The last argument tells whether the message is handled on the provider side. Both
            // the relying party and the provider map the registered type URI to RegisterRequest.
            Assert.IsType<RegisterRequest>(party.ExtensionFactories.Create(uri, data, null, false));
            Assert.IsType<RegisterRequest>(provider.ExtensionFactories.Create(uri, data, null, true));
            // Any other type URI gives null, which leaves the message to other factories.
            Assert.Null(new RegisterRequestFactory().Create("http://other.example/ext", data, null, false));
            Assert.Throws<ArgumentNullException>(() => RegisterRequestFactory.Register((OpenIdProvider)null));
        }

        [Fact]
        public void IconUrlsAndContentTypes()
        {
            // Without a context, only the last dot-separated part is used and case is ignored, so
            // 'a.tar.GZ' maps to gz. A name with no extension falls back to misc.
            Assert.Equal("/Content/images/fileIcons/small/gz.png", FileTypeIcons.GetUrlForFileTypeIcon("a.tar.GZ", FileIconType.Small));
            Assert.Equal("/Content/images/fileIcons/large/misc.png", FileTypeIcons.GetUrlForFileTypeIcon("README", FileIconType.Large));

            string site = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(site, "Content/images/fileIcons/medium"));
            File.WriteAllText(Path.Combine(site, "Content/images/fileIcons/medium/pdf.png"), "");
            var context = new Site(site);
            // With a context, the icon must exist on disk through MapPath. pdf.png was created and
            // is returned; fabq has no icon file, so misc is used.
            Assert.Equal("/Content/images/fileIcons/medium/pdf.png", FileTypeIcons.GetUrlForFileTypeIcon(context, "x.PDF", FileIconType.Medium));
            Assert.Equal("/Content/images/fileIcons/medium/misc.png", FileTypeIcons.GetUrlForFileTypeIcon(context, "x.fabq", FileIconType.Medium));

            using (var key = Registry.ClassesRoot.CreateSubKey(".fabt"))
                key.SetValue("Content Type", "application/x-fabt");
            // The type comes from the 'Content Type' value under the extension's ClassesRoot key,
            // matched regardless of case. An extension with no such entry gives
            // application/octet-stream.
            Assert.Equal("application/x-fabt", FileUtils.GetContentType("part.FABT"));
            Assert.Equal("application/octet-stream", FileUtils.GetContentType("part.fabq"));
        }

        /// <summary>A web site whose files lie under root.</summary>
        private class Site : HttpContextBase
        {
            private readonly Paths _server;
            public Site(string root) { _server = new Paths(root); }
            public override HttpServerUtilityBase Server { get { return _server; } }
        }

        private class Paths : HttpServerUtilityBase
        {
            private readonly string _root;
            public Paths(string root) { _root = root; }
            /// <summary>
            /// Trimming the leading '/' stops Path.Combine from treating '/Content/...' as a rooted
            /// path and dropping _root.
            /// </summary>
            public override string MapPath(string path) { return Path.Combine(_root, path.TrimStart('/')); }
        }
    }
}
