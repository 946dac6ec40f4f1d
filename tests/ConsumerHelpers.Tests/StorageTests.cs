/*
 * Integration tests of the storage REST client against the storage service named in the config.
 * They run in the 'storage' collection, and never in parallel because of the assembly attribute.
 * The default test user signs in once by xAuth, lazily on first use, and Consumer() reuses that
 * token pair in every test. Most tests create their own randomly named root folder so they never
 * see each other's files. They then exercise one area: files, folders, two-legged provisioner
 * calls, categories, quota and share tokens, public versus private sharing, list paging and JSON
 * output, server-side copy, refusals, and URL building.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using ConsumerHelpers.Config;
using ConsumerHelpers.Identity;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Storage.Response;
using ConsumerHelpers.Storage.Response.XML;
using ConsumerHelpers.TokenManagers;
using ConsumerHelpers.Utils;
using DotNetOpenAuth.OAuth;
using Xunit;

namespace ConsumerHelpers.Tests
{
    /// <summary>
    /// Jobs C4-C9 against the storage stand-in on 127.0.0.1:5080, one at a time.
    /// </summary>
    [Collection("storage")]
    public class StorageTests
    {
        /// <summary>
        /// Lazy runs SignIn on first access and caches the [token, secret] pair. If sign-in fails,
        /// the exception is cached too and rethrown on every later use.
        /// </summary>
        static readonly Lazy<string[]> User = new Lazy<string[]>(SignIn);
        static string Token => User.Value[0];

        static string[] SignIn()
        {
            string token, secret;
            Assert.True(XAuthUtil.makeXAuthRequest(CloudConfig.AppSetting("identityOAuthConsumerKey"), CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                "fabuser", "fabpass", CloudConfig.AppSetting("identityOAuthAccessTokenURL"), out token, out secret));
            return new[] { token, secret };
        }

        /// <summary>
        /// Each call builds a new consumer signed with the shared token pair; the serviceId setting
        /// selects the storage service.
        /// </summary>
        static WebStorageConsumer Consumer() => new WebStorageConsumer(User.Value[0], User.Value[1], CloudConfig.AppSetting("serviceId"));

        /// <summary>
        /// A random name with a null parent gives each test an empty folder under the root. The id
        /// of the first folder in the reply is returned.
        /// </summary>
        static string NewFolder(WebStorageConsumer c) => c.PostFolder(Token, "t" + Guid.NewGuid().ToString("N"), null, null).Response.Folders[0].id;

        static string LocalFile(string name, string text)
        {
            // A fresh temp directory per call lets the same file name be reused without clashes.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, name), text);
            return Path.Combine(dir, name);
        }

        [Fact] // C4
        public void Files_with_a_user_token()
        {
            var c = Consumer();
            string folder = NewFolder(c);
            // Headers prefixed x-ads-meta- are stored as custom attributes and come back in the
            // listing, as checked below.
            var meta = new Dictionary<string, string> { { "x-ads-meta-original-creation-time", "42" } };
            var posted = c.PostFile(Token, LocalFile("notes.txt", "hello"), folder, meta).Response.Files.Single();
            Assert.Equal("uploaded", posted.status);
            Assert.Equal("text/plain", posted.mimeType);

            // One PutFile both renames the file and replaces its content; null leaves out extra
            // headers.
            c.PutFile(Token, folder, posted.id, "renamed.txt", Encoding.UTF8.GetBytes("hello again"), null);
            // The query expression filters by id; the four nulls leave paging and sorting unset.
            var list = (StorageResponse)c.List(Token, ResponseFormat.Xml, folder, "x-ads-id='" + posted.id + "'", null, null, null, null);
            var item = Assert.Single(list.Response.Files);
            Assert.Equal("renamed.txt", item.name);
            // 11 is the UTF-8 byte count of 'hello again'.
            Assert.Equal(11, item.fileSize);
            Assert.Equal("42", item.Attributes.Single().value);

            WebHeaderCollection headers;
            Assert.Equal("hello again", Encoding.UTF8.GetString(c.GetFile(Token, folder, posted.id, out headers)));
            Assert.Equal("renamed.txt", headers["x-ads-name"]);
            c.DeleteFile(Token, folder, posted.id);
            // An empty folder lists Files as null, not as an empty array.
            Assert.Null(c.List(Token, folder).Response.Files);

            // A missing local file fails with FileNotFoundException, and the following listing
            // shows nothing was uploaded.
            Assert.Throws<FileNotFoundException>(() => c.PostFile(Token, Path.Combine(Path.GetTempPath(), "no-such-local-file.txt"), folder, null));
            Assert.Null(c.List(Token, folder).Response.Files);
        }

        [Fact]
        public void Each_consumer_signs_with_its_own_users_token()
        {
            var first = Consumer();
            string token, secret;
            // Signs in a second user; each consumer then lists its root with its own token.
            Assert.True(XAuthUtil.makeXAuthRequest(CloudConfig.AppSetting("identityOAuthConsumerKey"), CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                "demo", "demo", CloudConfig.AppSetting("identityOAuthAccessTokenURL"), out token, out secret));
            var second = new WebStorageConsumer(token, secret, CloudConfig.AppSetting("serviceId"));
            Assert.NotNull(first.List(Token, "@root"));
            Assert.NotNull(second.List(token, "@root"));
        }

        [Fact]
        public void Listed_sizes_past_2_GB_are_kept()
        {
            // 3000000000 is above Int32.MaxValue (2147483647), so Size must carry the listed
            // 64-bit size without truncation.
            Assert.Equal(3000000000L, new StorageItem(new StoredItem { fileSize = 3000000000L }, false).Size);
        }

        [Fact] // C5
        public void Folders_are_created_renamed_listed_and_purged()
        {
            var c = Consumer();
            string parent = NewFolder(c);
            // The last argument places the folder under parent, and x-ads-meta-job becomes an
            // attribute of it.
            var child = c.PostFolder(Token, "child", new Dictionary<string, string> { { "x-ads-meta-job", "7" } }, parent).Response.Folders.Single();
            c.PutFolder(Token, "renamed", null, child.id);
            c.PostFile(Token, LocalFile("a.txt", "a"), child.id, null);

            var list = c.List(Token, child.id);
            // Listing a folder returns that folder itself as ParentFolder, with its new name and
            // attribute.
            Assert.True(list.HasParent);
            Assert.Equal("renamed", list.ParentFolder.Name);
            Assert.Equal("7", list.ParentFolder.Attributes.Single().value);
            Assert.Single(list.Response.Files);

            c.DeleteFolder(Token, child.id);
            // Deleting the child also removes the file inside it, and the parent then lists
            // Folders as null.
            Assert.Null(c.List(Token, parent).Response.Folders);
        }

        [Fact] // C6
        public void Two_legged_calls_act_for_the_named_user()
        {
            // The parameterless consumer makes two-legged calls that act for the user named in
            // each call. A random GUID is used as that user and never signs in.
            var c = new WebStorageConsumer();
            string user = Guid.NewGuid().ToString(), key = CloudConfig.AppSetting("identityOAuthConsumerKey-Provisioner"), secret = CloudConfig.AppSetting("identityOAuthConsumerSecret-Provisioner");
            var up = c.PostFile2Legged("@root", user, new[] { LocalFile("plan.txt", "p") }).Response.Files.Single();

            // The static client call with explicit provisioner credentials sees the same file as
            // the consumer method, so both reach the same user's root.
            Assert.Equal(up.id, StorageRestClient.List2LeggedOAuth(key, secret, c.ServiceId, user, "@root").Response.Files.Single().id);
            Assert.Equal("p", Encoding.UTF8.GetString(c.GetFile2Legged("@root", up.id, user)));
            c.DeleteFile2Legged("@root", up.id, user);
            Assert.Null(StorageRestClient.List2LeggedOAuth(key, secret, c.ServiceId, user, "@root").Response.Files);
        }

        [Fact] // C7
        public void Categories_are_created_renamed_listed_and_deleted()
        {
            var c = Consumer();
            // A null parent makes a top-level category; the next call nests 'Ducts' under it.
            var cat = c.PostCategory(Token, null, "Sheet metal").Response.Folders.Single();
            var sub = c.PostCategory(Token, cat.id, "Ducts").Response.Folders.Single();
            // Renames the subcategory and keeps cat.id as its parent.
            c.PutCategory(Token, sub.id, "Round ducts", cat.id);

            WebHeaderCollection headers;
            // HeadCategory returns the status code and fills headers, where x-ads-name holds the
            // current name.
            Assert.Equal(HttpStatusCode.OK, c.HeadCategory(Token, sub.id, out headers));
            Assert.Equal("Round ducts", headers["x-ads-name"]);
            var list = (CategoryResponse)c.ListCategory(Token, ResponseFormat.Xml, cat.id);
            Assert.Equal("Sheet metal", list.ParentFolder.name);
            Assert.Equal(sub.id, list.Response.Folders.Single().id);
            // With Json the result is a dictionary of the decoded body rather than a typed
            // response.
            Assert.True(((Dictionary<string, object>)c.ListCategory(Token, ResponseFormat.Json, cat.id)).ContainsKey("Folders"));

            c.DeleteCategory(Token, cat.id);
            // Deleting the parent also removes its subcategory; HEAD then reports 404 as a status
            // rather than throwing.
            Assert.Equal(HttpStatusCode.NotFound, c.HeadCategory(Token, sub.id, out headers));
        }

        [Fact] // C8
        public void Quota_and_file_share_token()
        {
            var c = Consumer();
            string folder = NewFolder(c);
            var file = c.PostFile(Token, LocalFile("q.txt", "12345"), folder, null).Response.Files.Single();
            var usage = (UsageResponse)c.GetQuota(Token);
            // Usage counts at least the 5 bytes just uploaded and stays under the quota.
            Assert.True(usage.CurrentUsage >= 5 && usage.CurrentUsage < usage.Quota);

            var share = (FileShareToken)c.GetFileShareToken(Token, folder, file.id);
            Assert.Equal(file.id, share.fileId);
            // Asking twice gives the same token, so a file's share token is stable.
            Assert.Equal(share.token, ((FileShareToken)c.GetFileShareToken(Token, folder, file.id)).token);
        }

        [Fact] // C9
        public void Shared_files_open_without_login_only_when_public()
        {
            var c = Consumer();
            string folder = NewFolder(c);
            WebHeaderCollection headers;
            var pub = c.PostFile(Token, LocalFile("pub.txt", "open"), folder, null).Response.Files.Single();
            // Null name and content send only the header that marks the file with SHARE_ALLOW.
            c.PutFile(Token, folder, pub.id, null, null, new Dictionary<string, string> { { "x-ads-acl-allow", ConsumerConstants.SHARE_ALLOW } });
            // Built without a token manager, this consumer is used for reads without login, which
            // succeed only for the public file.
            var shared = new SharedWebConsumer();
            string hash = ((FileShareToken)c.GetFileShareToken(Token, folder, pub.id)).token;
            Assert.Equal(HttpStatusCode.OK, shared.HeadFile(hash, out headers));
            Assert.Equal("open", Encoding.UTF8.GetString(shared.GetFile(hash, out headers)));

            var priv = c.PostFile(Token, LocalFile("priv.txt", "closed"), folder, null).Response.Files.Single();
            hash = ((FileShareToken)c.GetFileShareToken(Token, folder, priv.id)).token;
            // The file without the allow ACL gets 401 on HEAD with no headers returned, and GET
            // throws a WebException.
            Assert.Equal(HttpStatusCode.Unauthorized, shared.HeadFile(hash, out headers));
            Assert.Empty(headers);
            Assert.Throws<WebException>(() => shared.GetFile(hash, out headers));

            var tokens = TokenManagerFactory.GetTokenManager(TokenManagerType.InMemoryTokenManager);
            // A manager holding the user's authorised token pair lets the shared consumer sign, so
            // the owner can read the private file by its share hash.
            tokens.insertAuthorisedTokenSecret(User.Value[0], User.Value[1]);
            var signed = new SharedWebConsumer(tokens);
            new SharedWebConsumer();
            Assert.Equal(HttpStatusCode.OK, signed.HeadFile(Token, hash, out headers));
            Assert.Equal("closed", Encoding.UTF8.GetString(signed.GetFile(Token, hash, out headers)));
        }

        [Fact]
        public void List_query_pages_sorts_and_answers_json()
        {
            var c = Consumer();
            string folder = NewFolder(c);
            // Three files are sent in one request, out of name order.
            var sent = c.PostFile(Token, folder, new[] { LocalFile("b.txt", "b"), LocalFile("a.txt", "a"), LocalFile("c.txt", "c") });
            Assert.Equal(3, sent.Response.Files.Length);

            // With ascending name sort, the '2' and '1' paging arguments return the second and
            // third names, b.txt and c.txt, skipping a.txt.
            var page = (StorageResponse)c.List(Token, ResponseFormat.Xml, folder, null, "2", "1", "name", ConsumerConstants.SORT_ORDER_ASCENDING);
            Assert.Equal(new[] { "b.txt", "c.txt" }, page.Response.Files.Select(f => f.name));
            var json = (Dictionary<string, object>)c.List(Token, ResponseFormat.Json, folder, "x-ads-name='a.txt'", null, null, null, null);
            // The JSON form nests the files as an object array under 'Files', each file a
            // dictionary.
            Assert.Equal("a.txt", ((Dictionary<string, object>)((object[])json["Files"]).Single())["name"]);

            var tokens = TokenManagerFactory.GetTokenManager(TokenManagerType.InMemoryTokenManager);
            tokens.ConsumerKey = CloudConfig.AppSetting("identityOAuthConsumerKey");
            tokens.ConsumerSecret = CloudConfig.AppSetting("identityOAuthConsumerSecret");
            tokens.insertAuthorisedTokenSecret(User.Value[0], User.Value[1]);
            // ListFormated takes a plain WebConsumer, so the token manager needs the consumer key
            // and secret as well as the token pair. The raw body text is returned.
            var consumer = new WebConsumer(new IdentityOAuthConsumer().ServiceDescription, tokens);
            Assert.Contains("\"Files\":[", StorageRestClient.ListFormated(consumer, Token, null, null, folder, ResponseFormat.Json));
        }

        [Fact]
        public void Copy_by_metadata_and_put_from_a_posted_file()
        {
            var c = Consumer();
            string from = NewFolder(c), to = NewFolder(c);
            var src = c.PostFile(Token, LocalFile("part.txt", "data"), from, null).Response.Files.Single();
            // The copy is requested through the source file and source folder headers with an
            // empty local path, so no bytes are uploaded. x-ads-name names the copy.
            var meta = new Dictionary<string, string> { { "x-ads-source-file", src.id }, { "x-ads-source-folder", from }, { "x-ads-name", "part Copy.txt" } };
            var copy = c.PostFile(Token, "", to, meta).Response.Files.Single();
            WebHeaderCollection headers;
            Assert.Equal("part Copy.txt", copy.name);
            Assert.Equal("data", Encoding.UTF8.GetString(c.GetFile(Token, to, copy.id, out headers)));

            string id = Guid.NewGuid().ToString();
            // PutFile with a posted file uploads its InputStream under the id chosen by the
            // caller.
            Assert.Equal("uploaded", c.PutFile(Token, new Posted("posted"), to, id).Response.Files.Single().status);
            Assert.Equal("posted", Encoding.UTF8.GetString(c.GetFile(Token, to, id, out headers)));
        }

        [Fact]
        public void Refused_requests_and_empty_uploads()
        {
            var stranger = new WebStorageConsumer("not-issued", "x", null);
            // A token the service never issued is refused, and the 401 status shows up in the
            // message.
            var ex = Assert.Throws<WebException>(() => stranger.List("not-issued", "@root"));
            Assert.Contains("401", ex.Message);
            // A two-legged call made for ME_USER instead of a named user is refused with 401.
            ex = Assert.Throws<WebException>(() => StorageRestClient.List2LeggedOAuth(CloudConfig.AppSetting("identityOAuthConsumerKey-Provisioner"),
                CloudConfig.AppSetting("identityOAuthConsumerSecret-Provisioner"), "fabrication", ConsumerConstants.ME_USER, "@root"));
            Assert.Equal(HttpStatusCode.Unauthorized, ((HttpWebResponse)ex.Response).StatusCode);
            // An empty file list gives null.
            Assert.Null(new WebStorageConsumer().PostFile2Legged("@root", Guid.NewGuid().ToString(), new string[0]));
            WebHeaderCollection headers;
            // An empty file id fails with ArgumentException, whatever credentials are passed.
            Assert.Throws<ArgumentException>(() => StorageRestClient.GetFile2LeggedOAuth("k", "s", "fabrication", "u", "@root", "", out headers));
            Assert.Throws<ArgumentException>(() => StorageRestClient.DeleteFile2LeggedOAuth("k", "s", "fabrication", "u", "@root", ""));
        }

        [Fact]
        public void Stored_item_urls_fill_in_me_default_and_root()
        {
            string root = CloudConfig.AppSetting("RootURL");
            // Null user, empty service and null folder fall back to @me, @default and @root. A
            // Folder type ends at the folder itself.
            Assert.Equal(root + "/users/@me/services/@default/folders/@root", RestClientHelper.GetStoredItemUrl(StoredItemType.Folder, null, "", null));
            // A File type with no file id gives the folder's files collection; adding an id
            // addresses that one file.
            Assert.Equal(root + "/users/u/services/s/folders/f/files", RestClientHelper.GetStoredItemUrl(StoredItemType.File, "u", "s", "f"));
            Assert.Equal(root + "/users/u/services/s/folders/f/files/x", RestClientHelper.GetStoredItemUrl(StoredItemType.File, "u", "s", "f", "x"));
            // For categories the id after the format argument is used and the folder argument is
            // ignored. The format is added as a query.
            Assert.Equal(root + "/users/u/services/s/categories/c?format=json", RestClientHelper.GetStoredItemUrl(StoredItemType.Category, "u", "s", "@root", null, ResponseFormat.Json, "c"));
            // A null user becomes @me, and the format is added as a query after the sharetoken
            // segment.
            Assert.Equal(root + "/users/@me/services/s/folders/f/files/x/sharetoken?format=xml", RestClientHelper.GetFileShareTokenUrl(null, "s", "f", "x", ResponseFormat.Xml));
        }

        class Posted : System.Web.HttpPostedFileBase
        {
            /// <summary>
            /// Only InputStream is provided; every other member keeps the HttpPostedFileBase
            /// default, which throws NotImplementedException.
            /// </summary>
            readonly Stream _data;
            public Posted(string text) { _data = new MemoryStream(Encoding.UTF8.GetBytes(text)); }
            public override Stream InputStream => _data;
        }
    }
}
