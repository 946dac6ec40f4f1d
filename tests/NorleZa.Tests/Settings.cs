using System;
using System.IO;
using ConsumerHelpers.Config;
using ConsumerHelpers.Utils;
using NorleZa.JALRANIXHelpers;
using NorleZa.RegistryHelpers;
using Xunit;

// The sign-in sits in one registry key, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace NorleZa.Tests
{
    /// <summary>A user signed in once through the sign-in stand-in (a user of stubs/StubServer/Data/identity).</summary>
    internal static class Cloud
    {
        internal const string UserName = "fabuser", Password = "fabpass", UserId = "5c1b7e0a-2f6d-4e8b-9a31-7d2c4f8e6b10";
        internal static readonly string Token, Secret;

        static Cloud()
        {
            Assert.True(XAuthUtil.makeXAuthRequest(CloudConfig.AppSetting("identityOAuthConsumerKey"), CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                UserName, Password, CloudConfig.AppSetting("identityOAuthAccessTokenURL"), out Token, out Secret));
        }

        /// <summary>Stores the pair where the sign-in dialog leaves it.</summary>
        internal static void StoreSignIn(string token, string secret)
        {
            RegistryTokenMangerHelper.UpdateRegKey(RegistryConstants.FABRICATION_CLOUD_KEY, RegistryConstants.ACCESS_TOKEN, token);
            RegistryTokenMangerHelper.UpdateRegKey(RegistryConstants.FABRICATION_CLOUD_KEY, RegistryConstants.SECRET, secret);
        }

        internal static NitrogenHelper Web()
        {
            return new NitrogenHelper(Token, Secret, false);
        }

        /// <summary>A new folder with a unique name under the root.</summary>
        internal static string Folder(NitrogenHelper n)
        {
            Assert.True(n.CreateFolder("t" + Guid.NewGuid().ToString("N"), "", out string id));
            return id;
        }

        internal static string LocalFile(string name, string text)
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string path = Path.Combine(dir, name);
            File.WriteAllText(path, text);
            return path;
        }
    }
}
