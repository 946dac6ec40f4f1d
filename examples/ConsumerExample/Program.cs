/*
 * Command-line sample that points the configuration at a folder, obtains an access token and
 * secret through an XAuth request with the user's name and password, uploads a single file to the
 * root folder, and prints the folder's subfolders and files. It returns 2 for missing arguments, 1
 * when sign-in is refused, and 0 after listing.
 */
using System;
using ConsumerHelpers;
using ConsumerHelpers.Config;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Utils;

namespace ConsumerExample
{
    /// <summary>
    /// Example of the storage client library: signs a user in with XAuth, uploads a local file to
    /// the root folder and lists what the folder holds.
    /// Usage: ConsumerExample CONFIG_FOLDER USER PASSWORD FILE
    /// </summary>
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length < 4)
            {
                Console.WriteLine("usage: ConsumerExample CONFIG_FOLDER USER PASSWORD FILE");
                return 2;
            }
            // This has to be set before the first CloudConfig.AppSetting call, because the
            // settings are read from this folder.
            CloudConfigHelper.configPath = args[0];

            string token, secret;
            // On success the out values hold the access token and secret that the storage consumer
            // signs with.
            if (!XAuthUtil.makeXAuthRequest(CloudConfig.AppSetting("identityOAuthConsumerKey"),
                                            CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                                            args[1], args[2],
                                            CloudConfig.AppSetting("identityOAuthAccessTokenURL"),
                                            out token, out secret))
            {
                Console.WriteLine("sign-in refused");
                return 1;
            }

            var storage = new WebStorageConsumer(token, secret, CloudConfig.AppSetting("serviceId"));
            storage.UserId = ConsumerConstants.ME_USER;
            // With a null metadata argument, the file goes into the root folder under the user
            // given by ME_USER.
            storage.PostFile(token, args[3], ConsumerConstants.ROOT_FOLDER, null);

            var listing = storage.List(token, ConsumerConstants.ROOT_FOLDER);
            // Folders or Files can be null when the folder holds none, so an empty array stands in
            // to keep the loop valid.
            foreach (var folder in listing.Response.Folders ?? new ConsumerHelpers.Storage.Response.XML.StoredItem[0])
                Console.WriteLine("folder " + folder.name + " " + folder.id);
            foreach (var file in listing.Response.Files ?? new ConsumerHelpers.Storage.Response.XML.StoredItem[0])
                Console.WriteLine("file   " + file.name + " " + file.fileSize + " " + file.id);
            return 0;
        }
    }
}
