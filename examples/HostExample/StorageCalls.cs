/*
 * Runs the storage calls named on the command line, each as one NitrogenHelper call whose result
 * is printed. Most calls get their helper from Storage(), which passes the folder found by
 * StorageConfigDir to AuthHelper.Initialise, then builds a NitrogenHelper and calls init and
 * UpdateToken in that order, so every call starts from a fresh helper. SignIn takes its own path:
 * it gets the authorization page from DesktopStorageConsumer, approves it with a GET and writes
 * values from the reply under RegistryConstants.FABRICATION_CLOUD_KEY. GetRootFolder alone uses a
 * bare NitrogenHelper, and RunStorageCall returns false on any other name so Main can try the
 * cloud calls.
 */
using System;
using System.IO;
using ConsumerHelpers.Storage.Response.XML;
using System.Net;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Config;
using FabCloudAccess.Helpers;
using NorleZa.JALRANIXHelpers;
using NorleZa.RegistryHelpers;

namespace HostExample
{
    internal static partial class Program
    {
        /// <summary>
        /// The folder holding FabCloud.config: FABCLOUD_CONFIG, else the first config folder found
        /// upwards from the program.
        /// </summary>
        private static string StorageConfigDir()
        {
            string dir = Environment.GetEnvironmentVariable("FABCLOUD_CONFIG");
            // The loop runs only while dir is null, so a set FABCLOUD_CONFIG skips the search.
            // Otherwise it climbs from the program's folder towards the root and stops at the
            // first config folder holding FabCloud.config. For example, from /opt/app/bin it tests
            // /opt/app/bin/config and then /opt/app/config.
            for (var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory); dir == null && d != null; d = d.Parent)
                if (File.Exists(Path.Combine(d.FullName, "config", "FabCloud.config")))
                    dir = Path.Combine(d.FullName, "config");
            // Null when the variable is unset and no folder up to the root holds the file; callers
            // pass it on unchanged.
            return dir;
        }

        /// <summary>
        /// The host's part: the settings path through AuthHelper.Initialise, then NitrogenHelper,
        /// init and the signed-in user's token.
        /// </summary>
        private static NitrogenHelper Storage()
        {
            // Each call repeats all four steps. Initialise runs before the helper is built, init
            // runs before UpdateToken, and UpdateToken is the last step before the helper is
            // returned.
            new AuthHelper().Initialise(StorageConfigDir());
            var helper = new NitrogenHelper();
            helper.init();
            helper.UpdateToken();
            return helper;
        }

        private static bool RunStorageCall(string name, string[] a)
        {
            // Shared out target for the cases that get back an object id.
            string id;
            switch (name)
            {
                case "SignIn":
                {
                    // Signs in as the sign-in dialog does, with the page's approval sent as a plain
                    // GET (Mono's browser can't show the page); then stores what the dialog stores.
                    new AuthHelper().Initialise(StorageConfigDir());
                    var consumer = new DesktopStorageConsumer(CloudConfig.AppSetting("identityOAuthConsumerKey"), CloudConfig.AppSetting("identityOAuthConsumerSecret"));
                    Uri page = consumer.RequestUserAuthorization(null, out string requestToken);
                    try
                    {
                        // The page URL is extended with '&', which takes it to already carry a
                        // query. a[0] and a[1] are the user name and password; with fewer than two
                        // arguments this throws IndexOutOfRangeException, which the catch below
                        // does not handle.
                        new WebClient().DownloadString(page + "&user=" + Uri.EscapeDataString(a[0]) + "&password=" + Uri.EscapeDataString(a[1]) + "&allow=1");
                        // Passes no verifier, so only the request token from the step above names
                        // the approved request.
                        var response = consumer.ProcessUserAuthorization(requestToken, null);
                        string key = RegistryConstants.FABRICATION_CLOUD_KEY;
                        RegistryTokenMangerHelper.UpdateRegKey(key, "UserName", response.ExtraData["x_oauth_user_name"]);
                        RegistryTokenMangerHelper.UpdateRegKey(key, "UserGUID", response.ExtraData["x_oauth_user_guid"]);
                        RegistryTokenMangerHelper.UpdateRegKey(key, "SessionHandle", response.ExtraData["oauth_session_handle"]);
                        RegistryTokenMangerHelper.UpdateRegKey(key, "TokenExpires", response.ExtraData["oauth_expires_in"]);
                        // Written in the current culture's date format, so the stored text depends
                        // on the machine's settings.
                        RegistryTokenMangerHelper.UpdateRegKey(key, "TokenIssued", DateTime.UtcNow.ToString());
                        Console.WriteLine("signed in: " + a[0]);
                    }
                    catch (WebException ex)
                    {
                        Console.WriteLine("sign-in failed: " + ex.Message);
                    }
                    // Returns true even after a failed sign-in, so Main still exits with 0.
                    return true;
                }
                case "GetRootFolder":
                    // Uses a new helper without Storage(), so no Initialise, init or UpdateToken
                    // runs first; a[0] must parse as an int or int.Parse throws.
                    Console.WriteLine(new NitrogenHelper().GetRootFolder(int.Parse(a[0])));
                    return true;
                case "GetStorageObjects":
                {
                    var n = Storage();
                    // With no argument the empty string is passed; the file and folder counts and
                    // the handle come back through out parameters.
                    n.GetStorageObjects(a.Length > 0 ? a[0] : "", out int files, out int folders, out int handle);
                    // Folders and files are read by index, from 0 to count-1, through the same
                    // handle, so the handle stays in use until RemoveStorageObject below.
                    for (int i = 0; i < folders; i++)
                    {
                        n.GetFolderInfo(i, handle, out string folderName, out id);
                        Console.WriteLine("folder " + id + " " + folderName);
                    }
                    for (int i = 0; i < files; i++)
                    {
                        n.GetFileInfo(i, handle, out string fileName, out id, out string ext, out long created, out long modified, out long size);
                        // modified is read as a Windows file time and printed in the "u" universal
                        // sortable pattern.
                        Console.WriteLine("file " + id + " " + fileName + " " + size + " " + DateTime.FromFileTimeUtc(modified).ToString("u"));
                    }
                    // Runs only after both loops; an exception inside a loop skips it.
                    n.RemoveStorageObject(handle);
                    return true;
                }
                case "ListFolders":
                case "ListFiles":
                {
                    var n = Storage();
                    var response = n.GetStorageResponse(a.Length > 0 ? a[0] : "");
                    // A null list is replaced by an empty array, so nothing is printed instead of
                    // a NullReferenceException being thrown.
                    foreach (StoredItem item in (name == "ListFolders" ? n.ListFolders(response) : n.ListFiles(response)) ?? new StoredItem[0])
                        Console.WriteLine(item.id + " " + item.name);
                    return true;
                }
                case "GetFileDetail":
                {
                    bool found = Storage().GetFileDetail(a[0], a[1], out string fileName, out long size, out long created, out long modified);
                    Console.WriteLine(found ? fileName + " " + size + " " + DateTime.FromFileTimeUtc(modified).ToString("u") : "not found");
                    return true;
                }
                case "ObjectExists":
                    // Prints only the bool; the two times and the size are discarded.
                    Console.WriteLine(Storage().ObjectExists(a[0], a[1], out long c, out long m, out long s));
                    return true;
                case "UploadFile":
                    // The optional second argument goes in as the last parameter, or "" when it is
                    // absent.
                    Console.WriteLine(Storage().UploadFile(a[0], out id, a.Length > 1 ? a[1] : "") ? "uploaded " + id : "upload failed");
                    return true;
                case "UploadMultipleFiles":
                {
                    // a[0] is passed first and every later argument is a path. With only a[0] the
                    // path array is empty; with no arguments the length is -1 and the array
                    // creation throws OverflowException.
                    string[] paths = new string[a.Length - 1];
                    Array.Copy(a, 1, paths, 0, paths.Length);
                    Console.WriteLine(Storage().UploadMultipleFiles(a[0], paths, out int handle) ? "uploaded, handle " + handle : "upload failed");
                    return true;
                }
                case "DownloadFile":
                {
                    byte[] data = Storage().DownloadFile(a[0], a[1]);
                    // The bytes go to the path in a[2]; a null result makes File.WriteAllBytes
                    // throw ArgumentNullException.
                    File.WriteAllBytes(a[2], data);
                    Console.WriteLine(data.Length + " bytes to " + a[2]);
                    return true;
                }
                case "CreateFolder":
                    Console.WriteLine(Storage().CreateFolder(a[0], a.Length > 1 ? a[1] : "", out id) ? "created " + id : "not created");
                    return true;
                case "CheckFolderExistsAndCreate":
                    Storage().CheckFolderExistsAndCreate(a[0], a[1], out id);
                    // Prints id whether or not a folder was created.
                    Console.WriteLine(id);
                    return true;
                case "DeleteFolder":
                    Storage().DeleteFolder(a[0]);
                    return true;
                case "RenameFolder":
                    Storage().RenameFolder(a[0], a[1]);
                    return true;
                case "DeleteFile":
                    Console.WriteLine(Storage().DeleteFile(a[0], a[1]));
                    return true;
                case "RenameFile":
                    Storage().RenameFile(a[0], a[1], a[2]);
                    return true;
                case "UpdateFile":
                    Console.WriteLine(Storage().UpdateFile(a[0], a[1], a[2]));
                    return true;
                case "CopyFile":
                    Console.WriteLine(Storage().CopyFile(a[0], a[1], a[2], a[3], out id) ? "copied " + id : "not copied");
                    return true;
                case "MarkFileAsPublic":
                    Storage().MarkFileAsPublic(a[0], a[1]);
                    return true;
                case "MarkFileAsPrivate":
                    Storage().MarkFileAsPrivate(a[0], a[1]);
                    return true;
            }
            // Unknown names fall through to false, which lets Main try RunCloudCall.
            return false;
        }
    }
}
