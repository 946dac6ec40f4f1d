namespace ConsumerHelpers.Storage
{
    using System;
    using System.IO;
    using System.Net;
    using System.Text;
    using System.Web;
    using System.Xml.Serialization;
    using ConsumerHelpers.Storage.Response;
    using ConsumerHelpers.Utils;
    using DotNetOpenAuth.Messaging;
    using DotNetOpenAuth.OAuth;
    using System.Collections.Generic;

    /// <summary>
    /// Rest client class to access the Storage related REST APIs.
    /// </summary>
    public class StorageRestClient
    {
        /// <summary>
        /// Gets the contents of a file.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">URL of the file</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="headers">headers for the response</param>
        /// <returns>byte data of the file</returns>
        public static byte[] GetFile(ConsumerBase consumer, string url, string accessToken, out WebHeaderCollection headers)
        {
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }

            // GetFileStream assigns headers before returning, which satisfies this method's out
            // parameter.
            Stream stream = GetFileStream(consumer, url, accessToken, out headers);
            // The response stream is closed in the finally block even when reading fails, so the
            // underlying connection is always released.
            try
            {
                return RestClientHelper.ReadResponseStream(stream);
            }
            finally
            {
                stream.Close();
            }
        }

        /// <summary>
        /// Gets the contents of a file.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">URL of the file</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="headers">headers for the response</param>
        /// <returns>Response stream</returns>
        public static Stream GetFileStream(ConsumerBase consumer, string url, string accessToken, out WebHeaderCollection headers)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }
            // The flags ask DotNetOpenAuth to send a GET and to put the OAuth parameters in the
            // Authorization header instead of the query string.
            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.GetRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);

            IncomingWebResponse response = null;
            try
            {
                response = consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            }
            catch (Exception)
            {
                throw;
            }
            headers = response.Headers;
            // The caller owns the returned stream and must close it. Until then the HTTP
            // connection stays open.
            return response.ResponseStream;
        }

        /// <summary>
        /// Gets the contents of a file.
        /// </summary>
        /// <param name="consumerKey">consumer key</param>
        /// <param name="consumerSecret">consumer secret</param>
        /// <param name="serviceId">service Id</param>
        /// <param name="userId">user Id of the user on whose behalf the request is being made</param>
        /// <param name="folderId">Id of the folder containing the file</param>
        /// <param name="fileId">Id of the file to be fetched</param>
        /// <param name="headers">headers for the response</param>
        /// <returns>byte data of the file</returns>
        public static byte[] GetFile2LeggedOAuth(string consumerKey, string consumerSecret, string serviceId, string userId, string folderId, string fileId, out WebHeaderCollection headers)
        {
            headers = null;
            Stream stream = GetFileStream2LeggedOAuth(consumerKey, consumerSecret, serviceId, userId, folderId, fileId, out headers);
            try
            {
                return RestClientHelper.ReadResponseStream(stream);
            }
            finally
            {
                // The stream is closed whether or not ReadResponseStream throws.
                stream.Close();
            }
        }

        /// <summary>
        /// Gets the contents of a file.
        /// </summary>
        /// <param name="consumerKey">consumer key</param>
        /// <param name="consumerSecret">consumer secret</param>
        /// <param name="serviceId">service Id</param>
        /// <param name="userId">user Id of the user on whose behalf the request is being made</param>
        /// <param name="folderId">Id of the folder containing the file</param>
        /// <param name="fileId">Id of the file to be fetched</param>
        /// <param name="headers">headers for the response</param>
        /// <returns>Response stream</returns>
        public static Stream GetFileStream2LeggedOAuth(string consumerKey, string consumerSecret, string serviceId, string userId, string folderId, string fileId, out WebHeaderCollection headers)
        {
            if (String.IsNullOrEmpty(consumerKey))
            {
                throw new ArgumentNullException("consumerKey");
            }
            if (String.IsNullOrEmpty(consumerSecret))
            {
                throw new ArgumentNullException("consumerSecret");
            }
            if (String.IsNullOrEmpty(serviceId))
            {
                throw new ArgumentException("serviceId");
            }
            if (String.IsNullOrEmpty(userId))
            {
                throw new ArgumentException("userId");
            }
            if (String.IsNullOrEmpty(folderId))
            {
                throw new ArgumentException("folderId");
            }
            if (String.IsNullOrEmpty(fileId))
            {
                throw new ArgumentException("fileId");
            }

            // The signature is computed over this exact Uri, so the request must be created from
            // the same itemUri and not from a rebuilt string.
            Uri itemUri = new Uri(RestClientHelper.GetStoredItemUrl(StoredItemType.File, userId, serviceId, folderId, fileId));
            string method = "GET";
            // For two-legged OAuth the token and token secret are empty, so the request is signed
            // with only the consumer key and secret. The same method string is used for signing
            // and for request.Method, because the signature covers the HTTP verb. If the two
            // differ, the server rejects the signature.
            string oAuthHeader = OAuthUtil.GetOAuthHeader(itemUri, consumerKey, consumerSecret, String.Empty, String.Empty, method);
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(itemUri);
            request.Method = method;
            request.Headers.Add(HttpRequestHeader.Authorization, oAuthHeader);
            var response = request.GetResponse();
            headers = response.Headers;
            // As with GetFileStream, the returned stream belongs to the caller, who must close it.
            return response.GetResponseStream();
        }

        /// <summary>
        /// Gets the information about the contents based on the url. If url is a top-level folder, then the response would contain two-level deep details of the folder.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to fetch the details for</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="format">xml/json response</param>
        /// <param name="filter">filter to be applied to the contents of the folder</param>
        /// <param name="count">max number of items to get back in the response</param>
        /// <param name="startIndex">0-indexed record from which the returned list starts</param>
        /// <param name="sortBy">property on which to sort</param>
        /// <param name="sortOrder">sort order</param>
        /// <returns>xml/json response object with the details of the specified path</returns>
        public static object List(ConsumerBase consumer, string url, string accessToken, ResponseFormat format, string filter, string count, string startIndex, string sortBy, string sortOrder)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (url == null)
            {
                throw new ArgumentException("url");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }

            // The query string is built starting from a lone "?" so each parameter can tell
            // whether it is the first one: it is written bare when the builder still equals "?"
            // and with a leading "&" otherwise. For example, count "10" and sortBy "name" give
            // "?count=10&sortBy=name".
            StringBuilder sb = new StringBuilder("?");
            if (!String.IsNullOrEmpty(count))
            {
                // count, startIndex, sortBy and sortOrder are appended exactly as passed, with no
                // URL encoding, so callers must pass values that are already safe in a query
                // string.
                sb.Append("count=" + count);
            }
            if (!String.IsNullOrEmpty(startIndex))
            {
                if (sb.ToString().Equals("?"))
                {
                    sb.Append("startIndex=" + startIndex);
                }
                else
                {
                    sb.Append("&startIndex=" + startIndex);
                }
            }
            if (!String.IsNullOrEmpty(sortBy))
            {
                if (sb.ToString().Equals("?"))
                {
                    sb.Append("sortBy=" + sortBy);
                }
                else
                {
                    sb.Append("&sortBy=" + sortBy);
                }
            }
            if (!String.IsNullOrEmpty(sortOrder))
            {
                if (sb.ToString().Equals("?"))
                {
                    sb.Append("sortOrder=" + sortOrder);
                }
                else
                {
                    sb.Append("&sortOrder=" + sortOrder);
                }
            }
            if (!String.IsNullOrEmpty(filter))
            {
                if (sb.ToString().Equals("?"))
                {
                    // filter is the only parameter that is URL-encoded, because it can hold free
                    // text such as spaces or "=" that would otherwise split the query.
                    sb.Append("filter=" + HttpUtility.UrlEncode(filter));
                }
                else
                {
                    sb.Append("&filter=" + HttpUtility.UrlEncode(filter));
                }
            }

            // This is a case-sensitive substring test on the whole url, path included. Any url
            // containing "format" anywhere skips adding the format parameter, and the format the
            // server returns then depends on that url rather than on the format argument.
            if (!url.Contains("format"))
            {
                if (sb.ToString().Equals("?"))
                {
                    sb.Append("format=" + RestClientHelper.GetFormatString(format));
                }
                else
                {
                    sb.Append("&format=" + RestClientHelper.GetFormatString(format));
                }
            }

            StringBuilder UrlBuilder = new StringBuilder(url);
            // When no parameter was added, the bare "?" is dropped and the url is used unchanged.
            if (!sb.ToString().Equals("?"))
            {
                UrlBuilder.Append(sb);
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(UrlBuilder.ToString(), HttpDeliveryMethods.GetRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            IncomingWebResponse response = consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            // The format argument picks the parser, so it must match what the server actually
            // returns. This matters most when the url already carries its own format and the one
            // here was not added.
            if (format == ResponseFormat.Xml)
            {
                return RestClientHelper.ExtractStorageResponse(response);
            }
            else if (format == ResponseFormat.Json)
            {
                return RestClientHelper.ExtractJsonResponse(response);
            }
            // Any format value other than Xml or Json still sends the request, but the response is
            // discarded and null is returned.
            return null;
        }

        /// <summary>
        /// Gets the information about the contents based on the url. If url is a top-level folder, then the response would contain two-level deep details of the folder.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to fetch the details for</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <returns>StorageResponse response object with the details of the specified path</returns>
        public static StorageResponse List(ConsumerBase consumer, string url, string accessToken)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }
            // The cast relies on the Xml branch of the general List, which returns the result of
            // ExtractStorageResponse. Passing a different format here would break the cast.
            return (StorageResponse)StorageRestClient.List(consumer, url, accessToken, ResponseFormat.Xml, null, null, null, null, null);
        }

        /// <summary>
        /// Gets the information about the contents based on the url. If url is a top-level folder, then the response would contain two-level deep details of the folder.
        /// </summary>
        /// <param name="consumerKey">consumer key</param>
        /// <param name="consumerSecret">consumer secret</param>
        /// <param name="serviceId">service Id</param>
        /// <param name="userId">user Id of the user on whose behalf the request is being made</param>
        /// <param name="folderId">Id of the folder or url to fetch the details for</param>
        /// <returns>StorageResponse response object with the details of the specified path</returns>
        public static StorageResponse List2LeggedOAuth(string consumerKey, string consumerSecret, string serviceId, string userId, string folderId)
        {
            if (String.IsNullOrEmpty(consumerKey))
            {
                throw new ArgumentNullException("consumerKey");
            }
            if (String.IsNullOrEmpty(consumerSecret))
            {
                throw new ArgumentNullException("consumerSecret");
            }
            if (String.IsNullOrEmpty(serviceId))
            {
                throw new ArgumentException("serviceId");
            }
            if (String.IsNullOrEmpty(userId))
            {
                throw new ArgumentException("userId");
            }
            if (String.IsNullOrEmpty(folderId))
            {
                throw new ArgumentException("folderId");
            }

            Uri itemUri = new Uri(RestClientHelper.GetStoredItemUrl(StoredItemType.Folder, userId, serviceId, folderId));
            string method = "GET";
            string oAuthHeader = OAuthUtil.GetOAuthHeader(itemUri, consumerKey, consumerSecret, String.Empty, String.Empty, method);
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(itemUri);
            request.Method = method;
            request.Headers.Add(HttpRequestHeader.Authorization, oAuthHeader);
            var response = request.GetResponse();
            // GetResponse throws WebException for error status codes, so this line only sees
            // successful responses.
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Gets the information about the contents based on the url. If url is a top-level folder, then the response would contain two-level deep details of the folder.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="serviceId">service Id</param>
        /// <param name="userId">user Id of the user on whose behalf the request is being made</param>
        /// <param name="folderId">Id of the folder to fetch the details for</param>
        /// <param name="format">xml/json response</param>
        /// <returns>String response object with the details of the specified path</returns>
        public static string ListFormated(ConsumerBase consumer, string accessToken, string serviceId, string userId, string folderId, ResponseFormat format)
        {
            if (consumer == null)
            {
                throw new ArgumentNullException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }

            // The format is put into the url by GetStoredItemUrl, and the body is returned as raw
            // text in that format without being parsed.
            string url = RestClientHelper.GetStoredItemUrl(StoredItemType.Folder, userId, serviceId, folderId, null, format, null);
            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.GetRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);

            IncomingWebResponse response = consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            string responseString = String.Empty;
            // This reads until the reader reports no more characters. An empty body yields an
            // empty string.
            while (response.GetResponseReader().Peek() != -1)
            {
                responseString += response.GetResponseReader().ReadToEnd();
            }
            return responseString;
        }

        /// <summary>
        /// Deletes the file at the given url.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url of the file to delete</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <returns>StorageResponse response object with the details of the specified path</returns>
        public static StorageResponse DeleteFile(ConsumerBase consumer, string url, string accessToken)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            // The endpoint flags describe the request to the OAuth signer, while the Method set
            // below is what HttpWebRequest actually sends. Both must say DELETE.
            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.DeleteRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            // The method is set after PrepareAuthorizedRequest so the outgoing verb is DELETE
            // whatever default the prepared request carries.
            req.Method = "DELETE";

            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Deletes the file with the given file Id.
        /// </summary>
        /// <param name="consumerKey">consumer key</param>
        /// <param name="consumerSecret">consumer secret</param>
        /// <param name="serviceId">service Id</param>
        /// <param name="userId">user Id of the user on whose behalf the request is being made</param>
        /// <param name="folderId">Id of the folder containing the file</param>
        /// <param name="fileId">Id of the file to be deleted</param>
        /// <returns>StorageResponse response object with the details of the specified path</returns>
        public static StorageResponse DeleteFile2LeggedOAuth(string consumerKey, string consumerSecret, string serviceId, string userId, string folderId, string fileId)
        {
            if (String.IsNullOrEmpty(consumerKey))
            {
                throw new ArgumentNullException("consumerKey");
            }
            if (String.IsNullOrEmpty(consumerSecret))
            {
                throw new ArgumentNullException("consumerSecret");
            }
            if (String.IsNullOrEmpty(serviceId))
            {
                throw new ArgumentException("serviceId");
            }
            if (String.IsNullOrEmpty(userId))
            {
                throw new ArgumentException("userId");
            }
            if (String.IsNullOrEmpty(folderId))
            {
                throw new ArgumentException("folderId");
            }
            if (String.IsNullOrEmpty(fileId))
            {
                throw new ArgumentException("fileId");
            }

            Uri itemUri = new Uri(RestClientHelper.GetStoredItemUrl(StoredItemType.File, userId, serviceId, folderId, fileId));
            string method = "DELETE";
            string oAuthHeader = OAuthUtil.GetOAuthHeader(itemUri, consumerKey, consumerSecret, String.Empty, String.Empty, method);
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(itemUri);
            request.Method = method;
            request.Headers.Add(HttpRequestHeader.Authorization, oAuthHeader);
            var response = request.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Uploads a file at the given url.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to upload the file at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="fileName">path (or URL) to the file</param>
        /// <param name="inputStream">stream to read the data to upload from</param>
        /// <param name="metadata">metadata to be uploaded with the file, mainly X-ADS-* headers</param>
        /// <returns>StorageResponse response object with the details of the uploaded file</returns>
        public static StorageResponse PutFile(WebConsumer consumer, string url, string accessToken, string fileName, Stream inputStream, Dictionary<string, string> metadata)
        {
            // The whole input stream is read into memory before upload, so very large streams cost
            // their full size in memory. The argument checks happen in the byte[] overload.
            byte[] data = RestClientHelper.ReadResponseStream(inputStream);
            return StorageRestClient.PutFile(consumer, url, accessToken, fileName, data, metadata);

        }

        /// <summary>
        /// Uploads a file at the given url.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to upload the file at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="fileName">path (or URL) to the file</param>
        /// <param name="data">data to be uploaded</param>
        /// <param name="metadata">metadata to be uploaded with the file, mainly X-ADS-* headers</param>
        /// <returns>StorageResponse response object with the details of the uploaded file</returns>
        public static StorageResponse PutFile(ConsumerBase consumer, string url, string accessToken, string fileName, byte[] data, Dictionary<string, string> metadata)
        {
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PutRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            req.Method = "PUT";
            // The timeout is 300000 ms, which is 5 minutes, to allow large bodies. The default
            // timeout of HttpWebRequest is shorter.
            req.Timeout = 300000;

            // Metadata headers are added first and x-ads-name afterwards. If metadata also holds
            // x-ads-name, WebHeaderCollection.Add appends a second value rather than replacing the
            // first.
            if (metadata != null)
            {
                foreach (KeyValuePair<string, string> pair in metadata)
                {
                    req.Headers.Add(pair.Key, pair.Value);
                }
            }

            if (!String.IsNullOrEmpty(fileName))
            {
                // Only the last path segment is sent as the name. For example, "C:\docs\a.txt"
                // becomes "a.txt".
                req.Headers.Add("x-ads-name", Path.GetFileName(fileName));
            }

            // A null data array still sends the PUT, with an empty body and a Content-Length of 0.
            if (data == null)
            {
                req.ContentLength = 0;
            }
            else
            {
                // ContentLength must be set before GetRequestStream is called, and the bytes
                // written must match it exactly, or the request fails.
                req.ContentLength = data.Length;
                // Disposing the writer closes the request stream. The body has to be complete
                // before GetResponse is called.
                using (BinaryWriter writer = new BinaryWriter(req.GetRequestStream()))
                {
                    writer.Write(data);
                }
            }

            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Uploads a file at the given url.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to upload the file at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="fileName">path (or URL) to the file</param>
        /// <param name="metadata">metadata to be uploaded with the file, mainly X-ADS-* headers</param>
        /// <returns>StorageResponse response object with the details of the uploaded file</returns>
        public static StorageResponse PostFile(ConsumerBase consumer, string url, string accessToken, string fileName, Dictionary<string, string> metadata)
        {
            // An empty or null fileName sets this flag, and then the POST is sent with headers
            // only and no body.
            bool noLocalFile = false;
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(fileName))
            {
                noLocalFile = true;
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PostRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);

            if (metadata != null)
            {
                foreach (KeyValuePair<string, string> pair in metadata)
                {
                    req.Headers.Add(pair.Key, pair.Value);
                }
            }
            // The method must be POST before GetRequestStream is called, because a GET request
            // cannot have a body.
            req.Method = "POST";

            if (!noLocalFile)
            {
                // Chunked transfer lets the file be streamed without knowing its length in
                // advance. The file is copied 4096 bytes at a time instead of being loaded whole.
                req.SendChunked = true;
                req.Timeout = 300000;
                req.Headers.Add("x-ads-name", Path.GetFileName(fileName));
                // The content type is derived from the file name alone, not from the file's
                // contents.
                req.ContentType = RestClientHelper.GetContentType(Path.GetFileName(fileName));
                // fileName is opened as a local path here, so it must exist on this machine and be
                // readable.
                // It is opened first, and a failed read leaves the request stream open:
                // closing it would finish the body, and the service would store a partial file.
                using (FileStream fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
                {
                    Stream stream = req.GetRequestStream();
                    byte[] bytes = new byte[4096];
                    int numBytes = 0;
                    while ((numBytes = fileStream.Read(bytes, 0, bytes.Length)) != 0)
                    {
                        stream.Write(bytes, 0, numBytes);
                    }

                    fileStream.Close();
                    // The request stream must be closed to finish the chunked body before GetResponse
                    // is called.
                    stream.Close();
                }
            }
            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Uploads files at the given url.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to upload the files at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="fileNames">array containing paths (or URLs) to the files</param>
        /// <returns>StorageResponse response object with the details of the uploaded file</returns>
        public static StorageResponse PostFile(ConsumerBase consumer, string url, string accessToken, string[] fileNames)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (fileNames == null)
            {
                throw new ArgumentException("fileNames");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PostRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);

            // The multipart body is built from local paths. The posted-files slot and the last
            // argument are null here.
            WebResponse response = RestClientHelper.PrepareMultiPartDataAndSend(req, fileNames, null, null);
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        ///  Uploads files at the given url.
        /// </summary>
        /// <param name="consumer"> consumer object used to authenticate the request</param>
        /// <param name="url"> url to upload the files at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="files">array containing the posted files</param>
        /// <returns>StorageResponse response object with the details of the uploaded file</returns>
        public static StorageResponse PostFile(ConsumerBase consumer, string url, string accessToken, HttpPostedFile[] files)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (files == null || files.Length == 0)
            {
                throw new ArgumentException("files");
            }
            if (url == null)
            {
                throw new ArgumentException("url");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PostRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);

            // This is the same multipart upload as above, but the parts come from posted web files
            // instead of local paths.
            WebResponse response = RestClientHelper.PrepareMultiPartDataAndSend(req, null, files, null);
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Uploads files at the given url.
        /// </summary>
        /// <param name="consumerKey">consumer key</param>
        /// <param name="consumerSecret">consumer secret</param>
        /// <param name="serviceId">service Id</param>
        /// <param name="userId">user Id of the user on whose behalf the request is being made</param>
        /// <param name="folderId">Id of the folder to upload the file to</param>
        /// <param name="localFiles">array containing file names with paths</param>
        /// <returns>StorageResponse response object with the details of the uploaded file</returns>
        public static StorageResponse PostFile2LeggedOAuth(string consumerKey, string consumerSecret, string serviceId, string userId, string folderId, string[] localFiles)
        {
            if (String.IsNullOrEmpty(consumerKey))
            {
                throw new ArgumentNullException("consumerKey");
            }
            if (String.IsNullOrEmpty(consumerSecret))
            {
                throw new ArgumentNullException("consumerSecret");
            }
            if (String.IsNullOrEmpty(serviceId))
            {
                throw new ArgumentException("serviceId");
            }
            if (String.IsNullOrEmpty(userId))
            {
                throw new ArgumentException("userId");
            }
            if (String.IsNullOrEmpty(folderId))
            {
                throw new ArgumentException("folderId");
            }

            Uri itemUri = new Uri(RestClientHelper.GetStoredItemUrl(StoredItemType.File, userId, serviceId, folderId));
            string method = "POST";
            string oAuthHeader = OAuthUtil.GetOAuthHeader(itemUri, consumerKey, consumerSecret, String.Empty, String.Empty, method);
            HttpWebRequest req = (HttpWebRequest)HttpWebRequest.Create(itemUri);
            req.Method = method;
            // The timeout is 5 minutes, matching the other upload calls.
            req.Timeout = 300000;
            req.Headers.Add(HttpRequestHeader.Authorization, oAuthHeader);

            WebResponse response = RestClientHelper.PrepareMultiPartDataAndSend(req, localFiles, null, null);
            // PrepareMultiPartDataAndSend may return null, and in that case the method returns
            // null instead of a parsed response.
            return response != null ? RestClientHelper.ExtractStorageResponse(response) : null;
        }

        /// <summary>
        /// Creates a folder at the given location.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to create the folder at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="folderName">name of the folder to be created</param>
        /// <param name="metadata">metadata to be uploaded with the folder, mainly X-ADS-* headers</param>
        /// <returns>StorageResponse response object with the details of the created folder</returns>
        public static StorageResponse PutFolder(ConsumerBase consumer, string url, string accessToken, string folderName, Dictionary<string, string> metadata)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (folderName == null)
            {
                throw new ArgumentException("folderName");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PutRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            // The folder name travels only in the x-ads-name header. An empty string passes the
            // null check above.
            req.Headers.Add("x-ads-name", folderName);

            if (metadata != null)
            {
                foreach (KeyValuePair<string, string> pair in metadata)
                {
                    req.Headers.Add(pair.Key, pair.Value);
                }
            }
            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Creates a folder at the given location.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to create the folder at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="folderName">name of the folder to be created</param>
        /// <param name="metadata">metadata to be uploaded with the folder, mainly X-ADS-* headers</param>
        /// <returns>StorageResponse response object with the details of the created folder</returns>
        public static StorageResponse PostFolder(ConsumerBase consumer, string url, string accessToken, string folderName, Dictionary<string, string> metadata)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (folderName == null)
            {
                throw new ArgumentException("folderName");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PostRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            req.Headers.Add("x-ads-name", folderName);

            if (metadata != null)
            {
                foreach (KeyValuePair<string, string> pair in metadata)
                {
                    req.Headers.Add(pair.Key, pair.Value);
                }
            }

            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Deletes a folder at the given location.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to delete the folder at</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <returns>StorageResponse response object with the details of the deleted folder</returns>
        public static StorageResponse DeleteFolder(ConsumerBase consumer, string url, string accessToken)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.DeleteRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            // The purge delete mode is always requested for folders. File deletes here send no
            // delete mode.
            req.Headers.Add("x-ads-deletemode", "purge");
            req.Method = "DELETE";

            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Creates a category.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url for creating category</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="categoryName">name of the category</param>
        /// <returns>StorageResponse response object</returns>
        public static StorageResponse PostCategory(ConsumerBase consumer, string url, string accessToken, string categoryName)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(categoryName))
            {
                throw new ArgumentException("categoryName");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PostRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            req.Method = "POST";
            req.Headers.Add("x-ads-name", categoryName);
            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Updates a category.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to update category</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="categoryName">name of the category</param>
        /// <param name="parentCategoryId">Id of the parent category</param>
        /// <returns>StorageResponse response object</returns>
        public static StorageResponse PutCategory(ConsumerBase consumer, string url, string accessToken, string categoryName, string parentCategoryId)
        {
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.PutRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            req.Method = "PUT";
            // Both headers are optional, and only the non-empty ones are sent. When neither is
            // given, the PUT carries no changes.
            if (!String.IsNullOrEmpty(categoryName))
            {
                req.Headers.Add("x-ads-name", categoryName);
            }
            if (!String.IsNullOrEmpty(parentCategoryId))
            {
                req.Headers.Add("x-ads-parent-categoryid", parentCategoryId);
            }

            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Deletes a category.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to delete category</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <returns>StorageResponse response object</returns>
        public static StorageResponse DeleteCategory(ConsumerBase consumer, string url, string accessToken)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.DeleteRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            HttpWebRequest req = consumer.PrepareAuthorizedRequest(endpoint, accessToken);
            req.Method = "DELETE";
            var response = req.GetResponse();
            return RestClientHelper.ExtractStorageResponse(response);
        }

        /// <summary>
        /// Fetches the contents of a category.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to fetch the category contents</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="format">format of response</param>
        /// <returns>xml/json response</returns>
        public static object ListCategory(ConsumerBase consumer, string url, string accessToken, ResponseFormat format = ResponseFormat.Xml)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }

            // Unlike List, this appends "?format=" directly. It assumes the url has no query
            // string yet, or already names a format itself.
            StringBuilder sb = new StringBuilder(url);
            // This uses the same case-sensitive substring test as List. A url that already
            // mentions "format" is sent as is.
            if (!url.Contains("format"))
            {
                sb.Append("?format=" + RestClientHelper.GetFormatString(format));
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(sb.ToString(), HttpDeliveryMethods.GetRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            IncomingWebResponse response = consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            // The XML branch parses a category response, not a storage response. The JSON branch
            // returns the text parsed by the shared JSON extractor.
            if (format == ResponseFormat.Xml)
            {
                return RestClientHelper.ExtractCategoryResponse(response);
            }
            else if (format == ResponseFormat.Json)
            {
                return RestClientHelper.ExtractJsonResponse(response);
            }
            // Any other format value sends the request but returns null.
            return null;
        }

        /// <summary>
        /// Gets the fileShareToken of a category.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url to fetch the file share token</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="format">format of response</param>
        /// <returns>xml/json response</returns>
        public static object GetFileShareToken(ConsumerBase consumer, string url, string accessToken, ResponseFormat format = ResponseFormat.Xml)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }

            StringBuilder sb = new StringBuilder(url);
            if (!url.Contains("format"))
            {
                sb.Append("?format=" + RestClientHelper.GetFormatString(format));
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(sb.ToString(), HttpDeliveryMethods.GetRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            IncomingWebResponse response = consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            if (format == ResponseFormat.Xml)
            {
                // The XML is parsed as a file share token response.
                return RestClientHelper.ExtractFileShareTokenResponse(response);
            }
            else if (format == ResponseFormat.Json)
            {
                return RestClientHelper.ExtractJsonResponse(response);
            }
            // Any other format value sends the request but returns null.
            return null;
        }

        /// <summary>
        /// Fetches the quota for a service and user identified by the identities extracted from the OAuth request payload.
        /// </summary>
        /// <param name="consumer">consumer object used to authenticate the request</param>
        /// <param name="url">url for fetching the quota</param>
        /// <param name="accessToken">user’s OAuth access token</param>
        /// <param name="format">format of response</param>
        /// <returns>xml/json response</returns>
        public static object GetQuota(ConsumerBase consumer, string url, string accessToken, ResponseFormat format = ResponseFormat.Xml)
        {
            if (consumer == null)
            {
                throw new ArgumentException("consumer");
            }
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("url");
            }
            if (String.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }

            StringBuilder sb = new StringBuilder(url);
            if (!url.Contains("format"))
            {
                sb.Append("?format=" + RestClientHelper.GetFormatString(format));
            }

            MessageReceivingEndpoint endpoint = new MessageReceivingEndpoint(sb.ToString(), HttpDeliveryMethods.GetRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            IncomingWebResponse response = consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            if (format == ResponseFormat.Xml)
            {
                // Quota data is parsed as a usage response when XML is requested.
                return RestClientHelper.ExtractUsageResponse(response);
            }
            else if (format == ResponseFormat.Json)
            {
                return RestClientHelper.ExtractJsonResponse(response);
            }
            // Any other format value sends the request but returns null.
            return null;
        }
    }
}
