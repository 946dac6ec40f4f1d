/*
 * Integration tests that run RestServiceCaller against the folder service at RootURL and
 * RegistryTokenMangerHelper against the current user's registry. Each REST call builds a caller
 * carrying the shared sign-in token, and the result comes back as the reply text plus an out
 * status code. Error statuses are returned through that code, while a failure with no HTTP reply
 * throws WebException. The registry tests write, read and clear values under a test key.
 */
using System;
using System.Net;
using ConsumerHelpers.Config;
using Microsoft.Win32;
using NorleZa.JALRANIXHelpers;
using NorleZa.WSHelpers;
using Xunit;

namespace NorleZa.Tests
{
    public class RestServiceCallerTests
    {
        private static readonly string Root = CloudConfig.AppSetting("RootURL") + "/users/@me/services/@default/folders/";

        private static RestServiceCaller Signed(string name = null)
        {
            var caller = new RestServiceCaller();
            // Cloud's static constructor signs in once and sets Cloud.Token. The token is escaped
            // before it goes between quotes in the header.
            caller.Headers.Add("Authorization", "OAuth oauth_consumer_key=\"x\", oauth_token=\"" + Uri.EscapeDataString(Cloud.Token) + "\"");
            // The folder name for Post, PostNoData and Put travels in this header.
            if (name != null)
                caller.Headers.Add("x-ads-name", name);
            return caller;
        }

        private static string Id(string reply)
        {
            // This reads the id attribute of the first Folder under Folders. A reply of any other
            // shape makes Element return null, which throws here.
            return System.Xml.Linq.XElement.Parse(reply).Element("Folders").Element("Folder").Attribute("id").Value;
        }

        [Fact]
        public void VerbsReachTheService()
        {
            // The GUID suffix keeps names unique from run to run.
            string name = "r" + Guid.NewGuid().ToString("N");
            string id = Id(Signed(name).Post(Root + "@root", "a=1", "xml", out HttpStatusCode code));
            Assert.Equal(HttpStatusCode.Created, code);
            string child = Id(Signed(name + "-2").PostNoData(Root + id, "xml", out code));
            Assert.Equal(HttpStatusCode.Created, code);
            Assert.Contains(name + "-3", Signed(name + "-3").Put(Root + id, null, "xml", out code));
            Assert.Equal(HttpStatusCode.OK, code);
            Assert.Contains(name + "-2", Signed().Get(Root + id, "json", out code));
            Assert.Equal(HttpStatusCode.OK, code);
            // The reply to Delete contains the id of the deleted folder.
            Assert.Contains(child, Signed().Delete(Root + child, "xml", out code));
            Assert.Equal(HttpStatusCode.OK, code);
        }

        [Fact]
        public void ErrorStatusesReturnInsteadOfThrowing()
        {
            // Without an Authorization header the service answers 401, which comes back through
            // code and is not thrown.
            new RestServiceCaller().Get(Root + "@root", "xml", out HttpStatusCode code);
            Assert.Equal(HttpStatusCode.Unauthorized, code);
            new RestServiceCaller().Post(Root + "@root", "a=1", "xml", out code);
            Assert.Equal(HttpStatusCode.Unauthorized, code);
            Signed().Delete(Root + "no-such-folder", "xml", out code);
            Assert.Equal(HttpStatusCode.NotFound, code);
            Signed("x").Put(Root + "no-such-folder", "a=1", "xml", out code);
            Assert.Equal(HttpStatusCode.NotFound, code);
            Signed("x").PostNoData(Root + "no-such-folder", "xml", out code);
            Assert.Equal(HttpStatusCode.NotFound, code);
        }

        [Fact]
        public void FailuresWithoutAResponseAreThrown()
        {
            // Nothing answers on this port, so there is no status to return and the exception
            // propagates.
            Assert.Throws<WebException>(() => new RestServiceCaller().Get("http://127.0.0.1:1/", "xml", out HttpStatusCode code));
            Assert.Throws<WebException>(() => new RestServiceCaller().Post("http://127.0.0.1:1/", "a=1", "xml", out HttpStatusCode code));
        }
    }

    public class RegistryTokenMangerHelperTests
    {
        private const string Key = @"Software\NorleZa.Tests";

        [Fact]
        public void ValuesAreWrittenReadAndCleared()
        {
            // The subkey lets the test check that clearing removes the key's values but not its
            // subkeys.
            Registry.CurrentUser.CreateSubKey(Key + @"\Sub").SetValue("Kept", "yes");
            RegistryTokenMangerHelper.UpdateRegKey(Key, "AccessToken", "abc");
            Assert.Equal("abc", RegistryTokenMangerHelper.GetRegKeyValue(Key, "AccessToken"));
            Assert.True(RegistryTokenMangerHelper.ClearRegKeys(Key));
            // A value that no longer exists reads as an empty string.
            Assert.Equal("", RegistryTokenMangerHelper.GetRegKeyValue(Key, "AccessToken"));
            Assert.Equal("yes", RegistryTokenMangerHelper.GetRegKeyValue(Key + @"\Sub", "Kept"));
        }

        [Fact]
        public void AMissingKeyReadsEmptyAndIsMadeOnWrite()
        {
            string key = Key + @"\" + Guid.NewGuid().ToString("N");
            Assert.Equal("", RegistryTokenMangerHelper.GetRegKeyValue(key, "AccessToken"));
            // ClearRegKeys reports false when the key is absent.
            Assert.False(RegistryTokenMangerHelper.ClearRegKeys(key));
            RegistryTokenMangerHelper.UpdateRegKey(key, "AccessToken", "abc");
            Assert.Equal("abc", RegistryTokenMangerHelper.GetRegKeyValue(key, "AccessToken"));
        }
    }
}
