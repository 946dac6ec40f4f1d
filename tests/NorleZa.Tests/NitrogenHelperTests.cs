/*
 * Tests NitrogenHelper's storage calls against the storage services in the test settings. The
 * areas covered are stored sign-in tokens, two-legged calls made for a given user, the choice
 * between storage services, numbered root folders, integer handles over stored listings, and file
 * and folder create, upload, update, rename, copy, delete and sharing. Most tests take a helper
 * from Cloud.Web and a new folder from Cloud.Folder, so each works in its own folder.
 * Cloud.LocalFile writes local files with the given text, and the downloads are compared against
 * that text.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;
using System.Web.Hosting;
using ConsumerHelpers.Config;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Storage.Response.XML;
using NorleZa.JALRANIXHelpers;
using NorleZa.WSHelpers;
using Xunit;

namespace NorleZa.Tests
{
    public class NitrogenHelperTests
    {
        [Fact]
        public void HostHelperUsesTheStoredSignIn()
        {
            Cloud.StoreSignIn(Cloud.Token, Cloud.Secret);
            var n = new NitrogenHelper();
            // init reads the stored sign-in that was just written, and UpdateToken reloads it into
            // the helper.
            Assert.True(n.init());
            n.UpdateToken();
            string folder = Cloud.Folder(n);
            n.VoidToken();
            // After VoidToken the helper has no token, so the next storage call fails with a
            // NullReferenceException rather than a service error.
            Assert.Throws<NullReferenceException>(() => n.GetStorageResponse(""));
            Cloud.StoreSignIn(Cloud.Token, Cloud.Secret);
            n.UpdateToken();
            // Storing the sign-in again and calling UpdateToken restores access; the folder made
            // earlier is listed at the root ("").
            Assert.Contains(n.ListFolders(n.GetStorageResponse("")), f => f.id == folder);
        }

        [Fact]
        public void TwoLeggedHelperUploadsDownloadsAndDeletesForAUser()
        {
            // The third argument makes a two-legged helper, which uses the fabrication service id.
            var n = new NitrogenHelper(null, null, true);
            Assert.Equal("fabrication", n.MyServiceId);
            string path = Cloud.LocalFile("two.txt", "two legged");
            // Two-legged calls name the user explicitly on every call.
            Assert.True(n.UploadFile2Legged("@root", Cloud.UserId, new[] { path }, out string id));
            Assert.Equal("two legged", Encoding.UTF8.GetString(n.DownloadFile2Legged("@root", id, Cloud.UserId)));
            Assert.True(n.DeleteFile2Legged("@root", id, Cloud.UserId));
            // Downloading a deleted file surfaces the server's refusal as a WebException.
            Assert.Throws<WebException>(() => n.DownloadFile2Legged("@root", id, Cloud.UserId));
        }

        [Fact]
        public void StorageChoiceSelectsTheService()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            // The folder exists only in the fabrication storage service, so it is not listed after
            // switching. ListFolders can return null, hence the fallback to an empty array.
            n.UseA360Storage();
            Assert.Equal("a360", n.MyServiceId);
            Assert.DoesNotContain(n.ListFolders(n.GetStorageResponse("")) ?? new StoredItem[0], f => f.id == folder);
            n.UseFabricationStorage();
            Assert.Contains(n.ListFolders(n.GetStorageResponse("")), f => f.id == folder);
        }

        [Fact]
        public void RootFoldersAreNamedByNumber()
        {
            var n = new NitrogenHelper();
            Assert.Equal(FabStorageConstants.CLOUD_PROJECTS_DIRECTORY, n.GetRootFolder(0));
            Assert.Equal(FabStorageConstants.CLOUD_NESTING_QUEUE_DIRECTORY, n.GetRootFolder(1));
            Assert.Equal(FabStorageConstants.CLOUD_NESTING_COMPLETE_DIRECTORY, n.GetRootFolder(2));
            // Only numbers 0 to 2 name a root folder; 3 gives an empty string.
            Assert.Equal("", n.GetRootFolder(3));
        }

        [Fact]
        public void HandleCallsReadAStoredListing()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            Assert.True(n.CreateFolder("Sub", folder, out string sub));
            string path = Cloud.LocalFile("a.txt", "hello");
            Assert.True(n.UploadFile(path, out string file, folder));

            // The listing is stored under the returned handle. Files and folders are counted and
            // indexed separately, each starting at 0.
            n.GetStorageObjects(folder, out int files, out int folders, out int handle);
            Assert.Equal(1, files);
            Assert.Equal(1, folders);
            Assert.True(n.GetFolderInfo(0, handle, out string folderName, out string folderId));
            Assert.Equal("Sub", folderName);
            Assert.Equal(sub, folderId);
            Assert.True(n.GetFileInfo(0, handle, out string name, out string id, out string ext, out long created, out long modified, out long size));
            Assert.Equal(new[] { "a.txt", file, "txt" }, new[] { name, id, ext });
            Assert.Equal(5, size);
            // The uploaded file keeps the local file's last write time, given as a UTC file time.
            Assert.Equal(new FileInfo(path).LastWriteTime.ToFileTimeUtc(), modified);
            // Index 1 is past the single file, so the lookup returns false.
            Assert.False(n.GetFileInfo(1, handle, out name, out id, out ext, out created, out modified, out size));
            // Name lookups through a handle ignore case: "SUB" and "A.TXT" find "Sub" and "a.txt".
            Assert.True(n.FolderExists("SUB", handle, out folderId));
            Assert.Equal(sub, folderId);
            Assert.True(n.FileExists("A.TXT", handle, out id));
            Assert.Equal(file, id);
            Assert.False(n.FileExists("b.txt", handle, out id));
            Assert.Equal(folder, n.GetFolderParentId(sub, handle));
            // The listed folder itself is not one of the listing's entries, so its parent id comes
            // back empty.
            Assert.Equal("", n.GetFolderParentId(folder, handle));
            Assert.True(n.RemoveStorageObject(handle));
            // After removal the handle is no longer a key in the container, so lookups throw
            // KeyNotFoundException instead of returning false.
            Assert.Throws<KeyNotFoundException>(() => n.FileExists("a.txt", handle, out id));
        }

        [Fact]
        public void HandleCallsOnAListingWithOnlyFoldersOrOnlyFiles()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            Assert.True(n.CreateFolder("Sub", folder, out string sub));
            Assert.True(n.UploadFile(Cloud.LocalFile("a.txt", "a"), out string file, sub));
            n.GetStorageObjects(folder, out int files, out int folders, out int handle);
            // The listing holds one folder and no files, so file index 0 is rejected; the next
            // listing has the opposite shape.
            Assert.False(n.GetFileInfo(0, handle, out string name, out string id, out string ext, out long created, out long modified, out long size));
            n.GetStorageObjects(sub, out files, out folders, out handle);
            Assert.False(n.GetFolderInfo(0, handle, out name, out id));
        }

        [Fact]
        public void HandlesAreNotReusedUntilTheContainerEmpties()
        {
            var n = Cloud.Web();
            var handles = new List<int>();
            for (int i = 0; i < 3; i++)
            {
                n.GetStorageObjects("", out int files, out int folders, out int handle);
                handles.Add(handle);
            }
            // Removing handle 1 does not free its number: the next listing gets 3, giving 0, 1, 2,
            // 3.
            Assert.True(n.RemoveStorageObject(1));
            n.AddStorageObject(n.GetStorageResponse(""), out int next);
            handles.Add(next);
            // Clearing the container restarts numbering, so the next handle is 0 again.
            n.ClearStorageObjects();
            n.GetStorageObjects("", out int f2, out int d2, out int afterClear);
            handles.Add(afterClear);
            Assert.Equal(new[] { 0, 1, 2, 3, 0 }, handles);
        }

        [Fact]
        public void DetailAndExistenceFollowTheIdFilter()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            string pathA = Cloud.LocalFile("a.txt", "aaa"), pathB = Cloud.LocalFile("b.txt", "bbbbbb");
            Assert.True(n.UploadFile(pathA, out string a, folder));
            Assert.True(n.UploadFile(pathB, out string b, folder));

            Assert.True(n.GetFileDetail(folder, b, out string name, out long size, out long created, out long modified));
            Assert.Equal("b.txt", name);
            Assert.Equal(6, size);
            // The created time matches the local file's creation time, as a UTC file time.
            Assert.Equal(new FileInfo(pathB).CreationTime.ToFileTimeUtc(), created);
            Assert.False(n.GetFileDetail(folder, "no-such-id", out name, out size, out created, out modified));

            Assert.True(n.ObjectExists(folder, a, out created, out modified, out size));
            Assert.Equal(3, size);
            // With a null parent, the call checks the folder id itself and reports it with zero
            // size and zero created time.
            Assert.True(n.ObjectExists(null, folder, out created, out modified, out size));
            Assert.Equal(0, size + created);
            Assert.False(n.ObjectExists(folder, "no-such-id", out created, out modified, out size));
        }

        [Fact]
        public void UploadsFromAWebRequestAndSeveralLocalFiles()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            // The upload reads the posted file from the request built by Posted.
            Assert.True(n.UploadFile("posted.txt", Posted("posted.txt"), out string id, folder));
            Assert.Equal("posted content", Encoding.UTF8.GetString(n.DownloadFile(folder, id)));

            // UploadMultipleFiles returns a handle to the folder's listing after the upload, so
            // FileExists can find the new ids.
            Assert.True(n.UploadMultipleFiles(folder, new[] { Cloud.LocalFile("m1.txt", "1"), Cloud.LocalFile("m2.txt", "2") }, out int handle));
            Assert.True(n.FileExists("m2.txt", handle, out string m2));
            // This DownloadFile overload takes the token explicitly.
            Assert.Equal("2", Encoding.UTF8.GetString(n.DownloadFile(folder, m2, Cloud.Token)));
        }

        [Fact]
        public void WebUploadOfSeveralFilesStoresThemButReportsFalse()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            // Both posted files are stored, yet the call returns false with an empty id because
            // there was more than one.
            Assert.False(n.UploadFile("x", Posted("p1.txt", "p2.txt"), out string id, folder));
            Assert.Equal("", id);
            Assert.Equal(new[] { "p1.txt", "p2.txt" }, n.ListFiles(n.GetStorageResponse(folder)).Select(f => f.name).OrderBy(f => f));
        }

        [Fact]
        public void FolderCallsCreateFindRenameAndDelete()
        {
            var n = Cloud.Web();
            string parent = Cloud.Folder(n);
            n.CheckFolderExistsAndCreate(parent, "Jobs", out string jobs);
            Assert.NotEqual("", jobs);
            n.CheckFolderExistsAndCreate(parent, "Jobs", out string again);
            // The second call finds the existing folder and returns its id instead of creating a
            // duplicate.
            Assert.Equal(jobs, again);

            var response = n.GetStorageResponse(parent);
            Assert.True(n.FolderExists("Jobs", response, out string found));
            Assert.Equal(jobs, found);
            // FolderExists on a raw response compares case exactly, unlike the handle-based
            // lookup.
            Assert.False(n.FolderExists("JOBS", response, out found));
            Assert.Equal(parent, n.GetFolderParentId(jobs, response));
            // A folder with no files gives null, not an empty list.
            Assert.Null(n.ListFiles(response));

            n.RenameFolder(jobs, "Done");
            Assert.Equal("Done", n.ListFolders(n.GetStorageResponse(parent)).Single().name);
            n.DeleteFolder(jobs);
            // After the delete the parent has no folders, so ListFolders gives null.
            Assert.Null(n.ListFolders(n.GetStorageResponse(parent)));
        }

        [Fact]
        public void FileCallsDeleteRenameAndUpdate()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            string path = Cloud.LocalFile("r.txt", "old");
            Assert.True(n.UploadFile(path, out string r, folder));
            File.WriteAllText(path, "new text");
            Assert.True(n.UpdateFile(r, folder, path));
            // A local path that does not exist makes UpdateFile return false.
            Assert.False(n.UpdateFile(r, folder, path + ".missing"));
            n.RenameFile(r, folder, "renamed.txt");
            Assert.True(n.GetFileDetail(folder, r, out string name, out long size, out long created, out long modified));
            Assert.Equal("renamed.txt", name);
            // The rename changes only the name; the content is still the updated text.
            Assert.Equal("new text", Encoding.UTF8.GetString(n.DownloadFile(folder, r)));

            Assert.True(n.UploadFile(Cloud.LocalFile("d1.txt", "1"), out string d1, folder));
            Assert.True(n.UploadFile(Cloud.LocalFile("d2.txt", "2"), out string d2, folder));
            Assert.True(n.DeleteFile(r, folder));
            // This overload takes the token first, ahead of the file and folder ids.
            Assert.True(n.DeleteFile(Cloud.Token, d1, folder));
            Assert.Equal(new[] { "d2.txt" }, n.ListFiles(n.GetStorageResponse(folder)).Select(f => f.name));
        }

        [Fact]
        public void CopiesGetCopyNamesInTheTarget()
        {
            var n = Cloud.Web();
            string source = Cloud.Folder(n), target = Cloud.Folder(n);
            Assert.True(n.UploadFile(Cloud.LocalFile("Report.txt", "r"), out string file, source));
            var names = new List<string>();
            for (int i = 0; i < 4; i++)
            {
                // The source file's name is passed in; the target decides the copy's name.
                Assert.True(n.CopyFile(file, source, "Report.txt", target, out string copy));
                names.Add(n.ListFiles(n.GetStorageResponse(target)).Single(f => f.id == copy).name);
            }
            // The first copy keeps the name in the empty target. Later copies become "Report
            // Copy.txt" and then "Report Copy(1).txt", "Report Copy(2).txt" and so on.
            Assert.Equal(new[] { "Report.txt", "Report Copy.txt", "Report Copy(1).txt", "Report Copy(2).txt" }, names);
            // An empty file name is refused, and the out id is empty.
            Assert.False(n.CopyFile(file, source, "", target, out string none));
            Assert.Equal("", none);
        }

        [Fact]
        public void MarkingAFilePublicOpensItsSharedLink()
        {
            var n = Cloud.Web();
            string folder = Cloud.Folder(n);
            Assert.True(n.UploadFile(Cloud.LocalFile("s.txt", "shared"), out string id, folder));
            // The share token is fetched directly from the consumer so the public URL can be built
            // without the helper.
            var share = (FileShareToken)new WebStorageConsumer(Cloud.Token, Cloud.Secret, "@default").GetFileShareToken(Cloud.Token, folder, id);
            string url = CloudConfig.AppSetting("RootURL") + "/shared/files/" + share.token;
            var caller = new RestServiceCaller();

            n.MarkFileAsPublic(id, folder);
            Assert.Equal("shared", caller.Get(url, "xml", out HttpStatusCode code));
            Assert.Equal(HttpStatusCode.OK, code);
            n.MarkFileAsPrivate(id, folder);
            caller.Get(url, "xml", out code);
            // After MarkFileAsPrivate the same URL answers 401 instead of the content.
            Assert.Equal(HttpStatusCode.Unauthorized, code);
        }

        /// <summary>A request as ASP.NET hands it to a web app, with the named files posted under one
        /// field, as a multi-select file input sends them.</summary>
        private static HttpRequest Posted(params string[] names)
        {
            // Each file becomes one part under boundary B with the same field name "files" and the
            // fixed text "posted content".
            var body = new StringBuilder();
            foreach (string name in names)
                body.Append("--B\r\nContent-Disposition: form-data; name=\"files\"; filename=\"" + name + "\"\r\nContent-Type: text/plain\r\n\r\nposted content\r\n");
            // The closing boundary ends the multipart body.
            body.Append("--B--\r\n");
            // The HttpContext wraps the worker request, so its Request parses the body as ASP.NET
            // would.
            return new HttpContext(new PostRequest(Encoding.UTF8.GetBytes(body.ToString()))).Request;
        }

        private class PostRequest : SimpleWorkerRequest
        {
            private readonly byte[] _body;

            /// <summary>
            /// The worker request maps "/" to the temp folder, targets upload.ashx with no query
            /// string, and sends any output to a discarded StringWriter.
            /// </summary>
            public PostRequest(byte[] body) : base("/", Path.GetTempPath(), "upload.ashx", "", new StringWriter())
            {
                _body = body;
            }

            public override string GetHttpVerbName() { return "POST"; }
            /// <summary>
            /// The whole body is handed over as preloaded, so nothing is read from a connection.
            /// </summary>
            public override byte[] GetPreloadedEntityBody() { return _body; }
            public override bool IsEntireEntityBodyIsPreloaded() { return true; }

            public override string GetKnownRequestHeader(int index)
            {
                // The Content-Type header names boundary B to match the body, and the
                // Content-Length header comes from the byte array.
                if (index == HeaderContentType) return "multipart/form-data; boundary=B";
                if (index == HeaderContentLength) return _body.Length.ToString();
                return base.GetKnownRequestHeader(index);
            }
        }
    }
}
