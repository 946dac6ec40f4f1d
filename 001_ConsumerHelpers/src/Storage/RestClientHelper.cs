/*
 * Builds the storage service's REST URLs, sends multipart uploads and parses its replies into
 * response objects. Every URL starts from GetServiceUrl, which reads the RootURL setting on each
 * call; GetStoredItemUrl adds the folder, file or category path, and the usage and share-token
 * URLs extend it. Replies read as IncomingWebResponse go through ReadBody, which turns an error
 * status into a WebException before any parsing. XML bodies are deserialised by Deserialize, and
 * x-ads-* headers, when present, describe the parent folder or category.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;
using System.Xml.Serialization;
using ConsumerHelpers.Config;
using ConsumerHelpers.Storage.Response;
using ConsumerHelpers.Storage.Response.XML;
using DotNetOpenAuth.Messaging;

namespace ConsumerHelpers.Storage
{
    /// <summary>
    /// Builds the storage service urls from the RootURL setting, sends multipart uploads and turns
    /// the service's replies into response objects.
    /// </summary>
    public static class RestClientHelper
    {
        /// <summary>
        /// RootURL/users/{user}/services/{service}/folders/{folder}[/files[/{file}]], or
        /// .../categories/{category} for categories. Empty ids become @me, @default and @root. A
        /// format, when given, is added as the query "?format=xml|json".
        /// </summary>
        public static string GetStoredItemUrl(StoredItemType itemType, string userId, string serviceId, string folderId, string fileId = null, ResponseFormat? format = null, string categoryId = null)
        {
            // The service prefix already holds user and service, so only the item path and
            // optional query are appended below.
            StringBuilder sb = new StringBuilder(GetServiceUrl(userId, serviceId));
            // A category URL ignores folderId and fileId entirely.
            if (itemType == StoredItemType.Category)
            {
                sb.Append("/categories/" + OrDefault(categoryId, ConsumerConstants.ROOT_FOLDER));
            }
            else
            {
                sb.Append("/folders/" + OrDefault(folderId, ConsumerConstants.ROOT_FOLDER));
                // Folder stops at the folder itself; File, and any other type that is neither
                // Category nor Folder, moves on to the files collection.
                if (itemType != StoredItemType.Folder)
                {
                    sb.Append("/files");
                    // Without a file id the URL names the folder's whole files collection. For
                    // example, File with null user, service "s1", folder "f1", file "x" and Json
                    // gives RootURL/users/{ME_USER}/services/s1/folders/f1/files/x?format=json.
                    if (!String.IsNullOrEmpty(fileId))
                    {
                        sb.Append("/" + fileId);
                    }
                }
            }
            // The query has to come last, so callers that append more path pass no format here.
            if (format.HasValue)
            {
                sb.Append("?format=" + GetFormatString(format.Value));
            }
            return sb.ToString();
        }

        public static string GetUsageUrl(string userId, string serviceId, ResponseFormat format)
        {
            return GetServiceUrl(userId, serviceId) + "/usage?format=" + GetFormatString(format);
        }

        public static string GetFileShareTokenUrl(string userId, string serviceId, string folderId, string fileId, ResponseFormat format)
        {
            // Built with no format so that "/sharetoken" lands before the query string.
            return GetStoredItemUrl(StoredItemType.File, userId, serviceId, folderId, fileId) + "/sharetoken?format=" + GetFormatString(format);
        }

        public static string GetFormatString(ResponseFormat format)
        {
            // Any value other than Json maps to xml.
            return format == ResponseFormat.Json ? "json" : "xml";
        }

        public static byte[] ReadResponseStream(Stream stream)
        {
            using (MemoryStream memory = new MemoryStream())
            {
                // Copies from the stream's current position to its end; the input stream is not
                // disposed here.
                stream.CopyTo(memory);
                return memory.ToArray();
            }
        }

        /// <summary>
        /// The MIME type known for the file name's extension, else application/octet-stream.
        /// </summary>
        public static string GetContentType(string fileName)
        {
            return MimeMapping.GetMimeMapping(fileName);
        }

        /// <summary>
        /// Sends the local files or the posted files as one multipart/form-data POST body, with the
        /// metadata as extra headers. Returns null, sending nothing, when there is no file.
        /// </summary>
        public static WebResponse PrepareMultiPartDataAndSend(HttpWebRequest req, string[] localFiles, HttpPostedFile[] postedFiles, Dictionary<string, string> metadata)
        {
            // The boundary is "----" followed by 32 hex digits from a new GUID, so a clash with
            // file content is very unlikely.
            string boundary = "----" + Guid.NewGuid().ToString("N");
            // The whole body is buffered in memory so that ContentLength is known before the
            // request stream is opened; upload size is therefore limited by memory.
            MemoryStream body = new MemoryStream();
            // The running count names the parts file0, file1, and so on, with local files first
            // and posted files after them.
            int count = 0;
            foreach (string path in localFiles ?? new string[0])
            {
                // A missing local file throws here, before anything is sent.
                using (FileStream file = File.OpenRead(path))
                {
                    WritePart(body, boundary, count++, Path.GetFileName(path), GetContentType(path), file);
                }
            }
            foreach (HttpPostedFile file in postedFiles ?? new HttpPostedFile[0])
            {
                // Only the last path segment is kept, because a posted file name can carry a
                // client path.
                string name = Path.GetFileName(file.FileName);
                // The content type sent by the client wins; an empty one falls back to a lookup by
                // extension.
                WritePart(body, boundary, count++, name, String.IsNullOrEmpty(file.ContentType) ? GetContentType(name) : file.ContentType, file.InputStream);
            }
            // With no parts, req is left untouched: no headers are added and no connection is
            // made.
            if (count == 0)
            {
                return null;
            }
            // Closing delimiter "--boundary--" ends the multipart body.
            byte[] end = Encoding.UTF8.GetBytes("--" + boundary + "--\r\n");
            body.Write(end, 0, end.Length);

            // Metadata headers have to be added before GetRequestStream, because HttpWebRequest
            // rejects header changes after that.
            if (metadata != null)
            {
                foreach (KeyValuePair<string, string> pair in metadata)
                {
                    req.Headers.Add(pair.Key, pair.Value);
                }
            }
            req.ContentType = "multipart/form-data; boundary=" + boundary;
            req.ContentLength = body.Length;
            using (Stream stream = req.GetRequestStream())
            {
                // WriteTo copies the entire buffer whatever its Position, so the stream does not
                // need to be rewound.
                body.WriteTo(stream);
            }
            // HttpWebRequest.GetResponse throws WebException for error statuses; the caller owns
            // the returned response.
            return req.GetResponse();
        }

        /// <summary>
        /// Reads a listing or item reply; the x-ads-* headers of the folder it names, when sent,
        /// become ParentFolder.
        /// </summary>
        public static StorageResponse ExtractStorageResponse(IncomingWebResponse response)
        {
            return ExtractStorageResponse(ReadBody(response), response.Headers);
        }

        public static StorageResponse ExtractStorageResponse(WebResponse response)
        {
            // The response is disposed even when deserialisation throws.
            using (response)
            {
                return ExtractStorageResponse(new StreamReader(response.GetResponseStream()).ReadToEnd(), response.Headers);
            }
        }

        public static CategoryResponse ExtractCategoryResponse(IncomingWebResponse response)
        {
            CategoryResponse result = new CategoryResponse();
            // Category replies share the XML Response type with folder listings; only the parent
            // description differs.
            result.Response = Deserialize<Response.XML.Response>(ReadBody(response));
            // An absent or empty id header leaves HasParent false and ParentFolder unset.
            string id = response.Headers[ConsumerConstants.X_ADS_ID];
            if (!String.IsNullOrEmpty(id))
            {
                result.HasParent = true;
                result.ParentFolder = new Category
                {
                    id = id,
                    name = response.Headers[ConsumerConstants.X_ADS_NAME],
                    parentId = response.Headers[ConsumerConstants.X_ADS_PARENT_CATEGORYID]
                };
            }
            return result;
        }

        public static FileShareToken ExtractFileShareTokenResponse(IncomingWebResponse response)
        {
            // The body has to be XML, so the URL must have asked for format xml.
            return Deserialize<FileShareToken>(ReadBody(response));
        }

        public static UsageResponse ExtractUsageResponse(IncomingWebResponse response)
        {
            return new UsageResponse(Deserialize<Usage>(ReadBody(response)));
        }

        /// <summary>
        /// The JSON reply as dictionaries, arrays and values (JavaScriptSerializer.DeserializeObject).
        /// </summary>
        public static object ExtractJsonResponse(IncomingWebResponse response)
        {
            // A JSON object comes back as Dictionary<string, object> and an array as object[].
            return new JavaScriptSerializer().DeserializeObject(ReadBody(response));
        }

        private static string GetServiceUrl(string userId, string serviceId)
        {
            return CloudConfig.AppSetting("RootURL") + "/users/" + OrDefault(userId, ConsumerConstants.ME_USER) + "/services/" + OrDefault(serviceId, ConsumerConstants.DEFAULT_SERVICE);
        }

        private static string OrDefault(string id, string defaultId)
        {
            // Null and empty ids are both replaced by the default.
            return String.IsNullOrEmpty(id) ? defaultId : id;
        }

        private static void WritePart(Stream body, string boundary, int index, string fileName, string contentType, Stream data)
        {
            // The file name is inserted between quotes exactly as given.
            byte[] head = Encoding.UTF8.GetBytes("--" + boundary + "\r\nContent-Disposition: form-data; name=\"file" + index + "\"; filename=\"" + fileName + "\"\r\nContent-Type: " + contentType + "\r\n\r\n");
            body.Write(head, 0, head.Length);
            // Copies from data's current position.
            data.CopyTo(body);
            // CRLF ends the part before the next boundary line.
            body.Write(new byte[] { 13, 10 }, 0, 2);
        }

        /// <summary>
        /// The body text; an error status (which the signed-request consumer returns as a response)
        /// is thrown as a WebException instead.
        /// </summary>
        private static string ReadBody(IncomingWebResponse response)
        {
            // Any status of 400 or above throws, for example 404 as "404 NotFound".
            if ((int)response.Status >= 400)
            {
                throw new WebException("The storage service answered " + (int)response.Status + " " + response.Status, WebExceptionStatus.ProtocolError);
            }
            return response.GetResponseReader().ReadToEnd();
        }

        private static StorageResponse ExtractStorageResponse(string body, WebHeaderCollection headers)
        {
            StorageResponse result = new StorageResponse();
            result.Response = Deserialize<Response.XML.Response>(body);
            // The X_ADS_ID header alone decides whether a parent folder is built from the headers.
            if (!String.IsNullOrEmpty(headers[ConsumerConstants.X_ADS_ID]))
            {
                result.HasParent = true;
                result.ParentFolder = new StorageItem(headers) { IsFolder = true };
            }
            return result;
        }

        private static T Deserialize<T>(string xml)
        {
            using (StringReader reader = new StringReader(xml))
            {
                // Malformed XML, or XML that does not match T, makes XmlSerializer throw
                // InvalidOperationException.
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
        }
    }
}
