using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Web;
using ConsumerHelpers;
using ConsumerHelpers.Config;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Storage.Response;
using ConsumerHelpers.Storage.Response.XML;
using Attribute = ConsumerHelpers.Storage.Response.XML.Attribute;

namespace NorleZa.JALRANIXHelpers
{
    /// <summary>
    /// COM-visible helper that keeps per-instance listings and a token pair for the storage
    /// service. AutoDual exposes the public members as a dual interface whose layout follows member
    /// order. Adding, removing or reordering COM-visible members therefore changes what existing
    /// COM clients bind to. Members marked ComVisible(false) serve .NET and web callers only.
    /// </summary>
    [Guid("D20695E5-D958-41CA-AB4F-F9193ED3571D")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class NitrogenHelper
    {
        [ComVisible(false)]
        public string MyServiceId { get; set; }

        private string _nitrogenAccessToken;
        private string _nitrogenAccessTokenSecret;
        private string _consumerKey;
        private string _consumerSecret;

        private string _folderId;
        private string _fileName;

        private WebStorageConsumer _webStorageConsumer;
        private DesktopStorageConsumer _storageConsumer;  // used to get token values

        private HttpPostedFile[] _files;

        /// <summary>
        /// COM clients pass these values as ints to GetRootFolder. The values 0, 1 and 2 come from
        /// declaration order, so reordering the members changes the mapping.
        /// </summary>
        [ComVisible(true)]
        [Guid("76D01CC9-B636-4DD7-8C9D-5DB3FDAE8C93")]
        public enum StorageRootPath
        {
            CloudProjects,
            NestingQueue,
            NestingComplete
        }

        public class StorageObj
        {
            public StoredItem[] Files { get; set; }
            public StoredItem[] Folders { get; set; }
        }

        /// <summary>
        /// Maps response handles to stored listings. GetStorageObjects and AddStorageObject create
        /// it on first use, so every handle-based method dereferences null if neither has run yet.
        /// Stored values are always non-null StorageObj instances. For a handle that was never
        /// issued or was already removed, the indexer throws KeyNotFoundException, and the null
        /// checks after each lookup are never reached.
        /// </summary>
        private Dictionary<int, StorageObj> _responseContainer = null;

        private bool _init;

        /// <summary>
        /// The next handle to hand out. Handles count up from 0 and drop back to 0 only when the
        /// container is empty, so a live handle is never issued twice and Dictionary.Add never
        /// meets a duplicate key. Example: three listings get 0, 1 and 2; after removing 1 the next
        /// is still 3; after a clear the next is 0 again.
        /// </summary>
        private int _responseHandle;

        [ComVisible(false)]
        public string User = "@me";

        // default constructor
        public NitrogenHelper()
        {        }

        // constructor for web use
        public NitrogenHelper(string token, string secret, bool is2Legged)
        {
            // is this a 2 legged operation?
            if(is2Legged)
            {
                // this is 2 Legged so we don't have an access token - set the webservice
                // accordingly
                MyServiceId = CloudConfig.AppSetting("serviceId-provisioning");

                // construct webstorage service
                _webStorageConsumer = new WebStorageConsumer();
                
            }
            else
            {
                // The token fields are set only for user access. With 2-legged access they stay
                // null, and methods that pass _nitrogenAccessToken send null. The *2Legged methods
                // take a user id instead.
                _nitrogenAccessToken = token;
                _nitrogenAccessTokenSecret = secret;

                MyServiceId = CloudConfig.AppSetting("serviceId");

                // construct webstorage service
                _webStorageConsumer = new WebStorageConsumer(token, secret,  MyServiceId);

            }

        }

        /// <summary>
        /// Updates only the consumers that exist now. Consumers created later read MyServiceId when
        /// they are constructed.
        /// </summary>
        private void SetConsumerServiceId(string serviceId)
        {
            MyServiceId = serviceId;

            // initializa WebStorageConsumer
            if (_webStorageConsumer != null)
            {
                _webStorageConsumer.ServiceId = MyServiceId;
            }

            if (_storageConsumer != null)
            {
                _storageConsumer.ServiceId = MyServiceId;
            }
        }

        #region Web Methods

        /// <summary>
        /// Inits this instance - done to avoid init overhead unless its used
        /// by an import/export operation
        /// </summary>
        /// <returns></returns>
        public bool init()
        {
            if (!_init)
            {
                _consumerKey = CloudConfig.AppSetting("identityOAuthConsumerKey");
                _consumerSecret = CloudConfig.AppSetting("identityOAuthConsumerSecret");
                MyServiceId = CloudConfig.AppSetting("serviceId");

                // Runs once per instance. The first call also resets MyServiceId to the
                // "serviceId" setting, replacing any service chosen earlier. It does not create
                // the web consumer; UpdateToken does that.
                _storageConsumer = new DesktopStorageConsumer(_consumerKey, _consumerSecret)
                {
                    ServiceId = MyServiceId,
                    UserId = "@me"
                };

                _init = true;
            }
            return _init;
        }

        /// <summary>
        /// Precondition: init has run, because the token is fetched through _storageConsumer. An
        /// existing web consumer is kept as it is; call VoidToken first to force a new token.
        /// </summary>
        public void UpdateToken()
        {
            if (_webStorageConsumer == null)
            {
                _nitrogenAccessToken = _storageConsumer.getToken();

                // The secret is requested for the token just fetched, so these two calls must stay
                // in this order.
                _nitrogenAccessTokenSecret = _storageConsumer.getTokenSecret(_nitrogenAccessToken);

                // intialize nitrogen access
                _webStorageConsumer = new WebStorageConsumer(_nitrogenAccessToken, _nitrogenAccessTokenSecret, MyServiceId);

            }
        }

        /// <summary>
        /// After this, the next UpdateToken fetches a new token pair. Instances built with the web
        /// constructor never ran init, so they need init before that.
        /// </summary>
        public void VoidToken()
        {
            // if there has already been web access then reset variables.

            if (_webStorageConsumer != null)
            {
                _nitrogenAccessToken = null;
                _nitrogenAccessTokenSecret = null;

                _webStorageConsumer = null;
            }
        }

        public void UseA360Storage()
        {
            var a360StorageId = CloudConfig.AppSetting("a360serviceId");
            // A missing or empty setting leaves the current service unchanged.
            if (!string.IsNullOrEmpty(a360StorageId))
            {
                MyServiceId = a360StorageId;
                SetConsumerServiceId(a360StorageId);
            }
        }

        public void UseFabricationStorage()
        {
            var fabricationStorageId = CloudConfig.AppSetting("serviceId");
            // A missing or empty setting leaves the current service unchanged.
            if (!string.IsNullOrEmpty(fabricationStorageId))
            {
                MyServiceId = fabricationStorageId;
                SetConsumerServiceId(fabricationStorageId);
            }
        }
       
        /// <summary>
        /// Gets the folder and file objects that exist in the parentFolder argument.  All folder and file object
        /// properties are stored (enables other fuctions to retrieve individual object properties) and a response handle is provided to 
        /// enable the consumer to retrieve multiple responses at the same time.
        /// </summary>
        /// <param name="parentFolderId">GUID referencing the folder to retriev children from</param>
        /// <param name="fileCount">Number of file objects in the retrieved list</param>
        /// <param name="folderCount">Number of folder objects in the retrieved folder list</param>
        /// <param name="responseHandle">Used to reference the retrieved storage response items</param>
        public void GetStorageObjects([MarshalAs(UnmanagedType.LPWStr)] string parentFolderId, out int fileCount, out int folderCount, out int responseHandle)
        {
            StorageResponse response = null;
            StorageObj obj = null;

            fileCount = 0;
            folderCount = 0;

            // The listing is fetched before any handle is allocated, so a failing list call uses
            // up no handle number.
            response = GetStorageResponse(parentFolderId);

            // if the storage container is null initialize it, if its initialized check to see if
            // it got cleared

            if (_responseContainer == null)
            {
                _responseContainer = new Dictionary<int, StorageObj>();
                _responseHandle = 0;
            }
            else
            {
                // if response container was cleared, we need to reset the reponse handle to reuse values.

                if(_responseContainer.Count() == 0)
                    _responseHandle = 0;
            }


            // we can get response that has null and a response that has files.
            obj = new StorageObj(); // used to store data

            // When the listing has no folders or no files, that array stays null and its count
            // stays 0. Code that later reads the stored arrays by handle has to allow for null.
            if (response.Response.Folders != null)
            {
                // get the list
                obj.Folders = response.Response.Folders;

                // walk and add to the container
                folderCount = obj.Folders.Count();
            }

            if (response.Response.Files != null)
            {
                obj.Files = response.Response.Files;
                fileCount = obj.Files.Count();      
            }


            _responseContainer.Add(_responseHandle, obj);
            
            // increment the response counter and return that value.
            responseHandle = _responseHandle;
            _responseHandle++;

        }

        /// <summary>
        /// Returns true after a removal. A handle that is not present throws rather than returning
        /// false.
        /// </summary>
        public bool RemoveStorageObject(int responseHandle)
        {
            bool result = false;
            StorageObj storage_object = null;

            storage_object = _responseContainer[responseHandle];
            if (storage_object != null)
            {
                _responseContainer.Remove(responseHandle);
                result = true;
            }

            return result;
        }

        public void ClearStorageObjects()
        {
            // Emptying the container restarts numbering at 0 on the next listing. Any handle a
            // caller still holds may then point at a different listing.
            _responseContainer.Clear();
        }

        /// <summary>
        /// Gets the details related to the file referenced by the guid arguments.
        /// </summary>
        /// <param name="parentFolderId">GUID referencing the folder to query</param>
        /// <param name="objectId">GUID referencing the file</param>
        /// <param name="fileName">Filename</param>
        /// <param name="size">File size</param>
        /// <param name="created">File creation date in FILETIME format</param>
        /// <param name="modified">File modified date in FILETIME format</param>
        /// <returns>Indicator if the call succeeded</returns>

        public bool GetFileDetail([MarshalAs(UnmanagedType.LPWStr)] string parentFolderId, [MarshalAs(UnmanagedType.LPWStr)] string objectId, out string fileName, out long size, out long created, out long modified)
        {
            bool result = false;

            fileName = string.Empty;
            size = 0;
            created = 0;
            modified = 0;

            // intialize nitrogen access
            string itemQuery = "x-ads-id='" + objectId + "'";

            // Both null and empty map to "@root" here. GetStorageResponse maps only the empty
            // string.
            if (string.IsNullOrEmpty(parentFolderId))
            {
                parentFolderId = "@root";
            }

            var response = (StorageResponse)_webStorageConsumer.List(_nitrogenAccessToken, ResponseFormat.Xml, parentFolderId, itemQuery, null, null, null, null);

            if (response != null && response.Response != null && response.Response.Files != null)
            {
                // Exactly one matching file is required. Zero or several leave the outputs at
                // their defaults and return false.
                if (response.Response.Files.Count() == 1)
                {
                    var item = response.Response.Files[0];

                    fileName = item.name;
                    size = item.fileSize;

                    if (item.Attributes != null)
                    {
                        try
                        {
                            // The metadata holds the local file's times as a decimal FILETIME
                            // string (100-ns ticks since 1601-01-01 UTC), as written by UploadFile
                            // and UpdateFile. Only an attribute present exactly once is used; none
                            // or duplicates leave the value at 0. Only ArgumentNullException is
                            // caught, so a non-numeric value escapes as FormatException.
                            var createdValue = item.Attributes.Where(att => att.name == "x-ads-meta-original-creation-time");
                            if (createdValue.Count() == 1)
                            {
                                created = long.Parse(createdValue.First().value);
                            }
                        }
                        catch (ArgumentNullException) {}

                        try
                        {
                            var modifiedValue = item.Attributes.Where(att => att.name == "x-ads-meta-original-last-mod-time");
                            if (modifiedValue.Count() == 1)
                            {
                                modified = long.Parse(modifiedValue.First().value);
                            }
                        }
                        catch (ArgumentNullException){ }

                    }

                    // Zero means no usable metadata. The service's own timestamps are then
                    // converted to the same FILETIME scale, so callers always get one unit. One
                    // second is 10,000,000 ticks.
                    if (created == 0)
                    {
                        created = item.created.ToFileTimeUtc();
                    }

                    if (modified == 0)
                    {
                        modified = item.modified.ToFileTimeUtc();
                    }

                    result = true;
                }

            }

            return result;

        }

        /// <summary>
        /// Retrieves file detail for one of the file objects stored earlier (see GetStorageObjects).
        /// </summary>
        /// <param name="index">Index of a specific file among the list of file GUIDs attached to the foldor (@see ListStorageObjects)</param>
        /// <param name="responseHandle">The handle used to reference a storage object retrieved earlier</param>
        /// <param name="fileName"></param>
        /// <param name="id"></param>
        /// <param name="fileExtension"></param>
        /// <param name="created"></param>
        /// <param name="modified"></param>
        /// <param name="size"></param>
        /// <returns></returns>
        public bool GetFileInfo(int index, int responseHandle, out string fileName, out string id, out string fileExtension, out long created, out long modified, out long size)
        {
            bool result = false;
            StorageObj storage_object = null;

            fileName = string.Empty;
            id = string.Empty;
            fileExtension = String.Empty;
            modified = 0;
            created = 0;
            size = 0;

            storage_object = _responseContainer[responseHandle];
            if (storage_object != null) // valid so get the specified item.
            {
                StoredItem[] item_files = storage_object.Files;
                // This check amounts to index < Count. An index past the end, or a listing without
                // files, returns false with the defaults set above.
                if (item_files != null && index <= item_files.Count() - 1)
                {
                    var item = item_files[index];
                    fileName = item.name;
                    id = item.id;
                    fileExtension = item.fileExtension;
                    size = item.fileSize;

                    if (item.Attributes != null)
                    {
                        try
                        {
                            // The same metadata and fallback rules as in GetFileDetail apply, so
                            // both methods report times on one scale.
                            var createdValue = item.Attributes.Where(att => att.name == "x-ads-meta-original-creation-time");
                            if (createdValue.Count() == 1)
                            {
                                created = long.Parse(createdValue.First().value);
                            }
                        }
                        catch (ArgumentNullException) { }

                        try
                        {
                            var modifiedValue = item.Attributes.Where(att => att.name == "x-ads-meta-original-last-mod-time");
                            if (modifiedValue.Count() == 1)
                            {
                                modified = long.Parse(modifiedValue.First().value);
                            }
                        }
                        catch (ArgumentNullException) { }
                    }

                    if (created == 0)
                    {
                        created = item.created.ToFileTimeUtc();
                    }

                    if (modified == 0)
                    {
                        modified = item.modified.ToFileTimeUtc();
                    }

                    result = true;
                }
            }
           

            return result;
        }

        public bool GetFolderInfo(int index, int responseHandle, out string folderName, out string id)
        {
            bool result = false;
            StorageObj storage_object = null;

            folderName = string.Empty;
            id = string.Empty;

            storage_object = _responseContainer[responseHandle];
            if (storage_object != null) // valid so get the specified item.
            {
                StoredItem[] item_folders = storage_object.Folders;
                // This check amounts to index < Count. An index past the end, or a listing without
                // folders, returns false with empty name and id.
                if (item_folders != null && index <= item_folders.Count() - 1)
                {
                    var item = item_folders[index];
                    folderName = item.name;
                    id = item.id;

                    result = true;
                }
            }
            return result;
        }


        /// <summary>
        /// Stores an existing response under a new handle, using the same numbering rules as
        /// GetStorageObjects.
        /// </summary>
        [ComVisible(false)]
        public void AddStorageObject(StorageResponse response, out int responseHandle)
        {
            StorageObj obj = null;

            // if the storage container is null initialize it, if its initialized check to see if
            // it got cleared

            if (_responseContainer == null)
            {
                _responseContainer = new Dictionary<int, StorageObj>();
                _responseHandle = 0;
            }
            else
            {
                // if response container was cleared, we need to reset the reponse handle to reuse values.

                if (_responseContainer.Count() == 0)
                    _responseHandle = 0;
            }


            // we can get response that has null and a response that has files.
            obj = new StorageObj(); // used to store data

            if (response.Response.Folders != null)
            {
                // get the list
                obj.Folders = response.Response.Folders;
            }

            if (response.Response.Files != null)
            {
                obj.Files = response.Response.Files;
            }

            _responseContainer.Add(_responseHandle, obj);

            // increment the response counter and return that value.
            responseHandle = _responseHandle;
            _responseHandle++;
        }


        /// <summary>
        /// Returns the string value representation of the CloudRootFolders enum.
        /// </summary>
        /// <param name="rootFolder">CloudRootFolders enumerated value</param>
        /// <returns>CloudRootFolder string value.</returns>
        [ComVisible(true)]
        public string GetRootFolder(int rootFolder)
        {
            // Any value outside the enum returns an empty string rather than throwing.
            switch (rootFolder)
            {
                case (int)StorageRootPath.CloudProjects:
                    return FabStorageConstants.CLOUD_PROJECTS_DIRECTORY;
                case (int)StorageRootPath.NestingQueue:
                    return FabStorageConstants.CLOUD_NESTING_QUEUE_DIRECTORY;
                case (int)StorageRootPath.NestingComplete:
                    return FabStorageConstants.CLOUD_NESTING_COMPLETE_DIRECTORY;
                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Uploads a file through a web app
        /// </summary>
        /// <param name="fileName">Name of the file to be uploaded</param>
        /// <param name="request">HTTP request object</param>
        /// <param name="fileId">Nitrogen file identifier returned by the call</param>
        /// <param name="folderId">Optional, Nitrogen folder Id.</param>
        /// <returns>Indicator if the call succeeded</returns>
        [ComVisible(false)]
        public bool UploadFile(string fileName, HttpRequest request, out string fileId, string folderId)
        {
            // save parameters
            _fileName = fileName;
            _folderId = folderId;

            int i = 0;

            // Every posted file is forwarded, not only the first, and _files keeps them in request
            // order. fileName is only kept in _fileName and is not sent.
            int fileCount = request.Files.Count;
            _files = new HttpPostedFile[fileCount];

            foreach (string fileTag in request.Files)
            {
                HttpPostedFile file = request.Files[i];
                _files[i] = file;
                i++;
            }

            {
                StorageResponse storageResponse = null;

                // we will receive an array of files - we know we will alwayas send one so grab it
                // from the zeroeth element

                // intialize nitrogen access
                storageResponse = _webStorageConsumer.PostFile(_nitrogenAccessToken, _folderId, _files);

                fileId = string.Empty;
                folderId = string.Empty;

                // success ?
                if (storageResponse != null)
                {
                    // we will receive single file back
                    if (storageResponse.Response.Files.Length == 1)
                    {
                        var respFile = storageResponse.Response.Files[0];
                        // The status comparison ignores case. A response listing more than one
                        // file returns false even though the post completed.
                        if (respFile.status.ToLower() == "uploaded")
                        {
                            fileId = respFile.id;
                            return true;
                        }

                        return false;
                    }

                    return false;
                }

                return false;
            }
        }

        [ComVisible(false)]
        public bool UploadFile2Legged(string folderId, string userId, string[] files, out string fileId)
        {
            StorageResponse response = null;

            response = _webStorageConsumer.PostFile2Legged(folderId, userId, files);

            fileId = string.Empty;
            folderId = string.Empty;

            if (response != null)
            {
                // we will receive single file back
                if (response.Response.Files.Length == 1)
                {
                    var respFile = response.Response.Files[0];
                    // The status comparison ignores case. Only a response listing exactly one file
                    // yields an id.
                    if (respFile.status.ToLower() == "uploaded")
                    {
                        fileId = respFile.id;
                        return true;
                    }

                    return false;
                }

                return false;
            }

            return false;

        }

        /// <summary>
        /// Uploads a local file - one that exists on the local computer - to Nitrogen.
        /// </summary>
        /// <param name="filePath">Local file to be uploaded</param>
        /// <param name="fileId">Nitrogen file identifier returned by the call</param>
        /// <param name="folderId">Optional, Nitrogen folder Id.</param>
        /// <returns>Indicator if the call succeeded</returns>
        [ComVisible(true)]
        public bool UploadFile([MarshalAs(UnmanagedType.LPWStr)] string filePath, out string fileId, [MarshalAs(UnmanagedType.LPWStr)] string folderId)
        {
            // save parameters
            _fileName = filePath;
            _folderId = folderId;


            var fileInfo = new FileInfo(filePath);

            var metadata = new Dictionary<string, string>();
            // The local times are converted to UTC FILETIME and stored as decimal strings, so the
            // readers can long.Parse them back.
            var fileCreatedOn = fileInfo.CreationTime.ToFileTimeUtc();
            var fileModified = fileInfo.LastWriteTime.ToFileTimeUtc();

            metadata.Add("x-ads-meta-original-creation-time", fileCreatedOn.ToString());
            metadata.Add("x-ads-meta-original-last-mod-time", fileModified.ToString());

            {
                StorageResponse storageResponse = null;

                // we will receive an array of files - we know we will alwayas send one so grab it
                // from the zeroeth element

                // intialize nitrogen access
                storageResponse = _webStorageConsumer.PostFile(_nitrogenAccessToken, filePath, folderId, metadata);

                fileId = string.Empty;
                folderId = string.Empty;

                // success ?
                if (storageResponse != null)
                {
                    // we will receive single file back
                    if (storageResponse.Response.Files.Length == 1)
                    {
                        var respFile = storageResponse.Response.Files[0];
                        // The status comparison ignores case. Only a response listing exactly one
                        // file yields an id.
                        if (respFile.status.ToLower() == "uploaded")
                        {
                            fileId = respFile.id;
                            return true;
                        }

                        return false;
                    }

                    return false;
                }

                return false;
            }
        }

        /// <summary>
        /// Uploads multiple files in once place.
        /// </summary>
        /// <param name="remoteFolderId">Nitrogen folder Id where the files will be stored</param>
        /// <param name="localFiles">Local files to be uploaded</param>
        /// <param name="responseHandle">Handle referencing the uploaded files</param>
        /// <returns>Indicator if the call succeeded</returns>
        [ComVisible(true)]
        public bool UploadMultipleFiles([MarshalAs(UnmanagedType.LPWStr)] string remoteFolderId, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] string[] localFiles, out int responseHandle)
        {
            bool success = false;
            // The handle stays -1 unless a handle is allocated below.
            responseHandle = -1;

            StorageResponse storageResponse = null;

            // intialize nitrogen access
            storageResponse = _webStorageConsumer.PostFile(_nitrogenAccessToken, remoteFolderId, localFiles);
           
            // Success means the response lists at least one file; the individual statuses are not
            // checked. The new handle stays in the container until RemoveStorageObject or
            // ClearStorageObjects.
            if (storageResponse != null  && storageResponse.Response.Files.Length > 0)
            {
                // if the files successfully uploaded 
                success = true;

                // add new response and return handle to it
                AddStorageObject(storageResponse, out responseHandle);
              

            }

            return success;
        }

        /// <summary>
        /// Downloads the given file.
        /// </summary>
        /// <param name="folderId">The GUID referencing the folder containing the file to download.</param>
        /// <param name="fileId">The GUID referencing the file to download</param>
        /// <returns>Byte array containing the downloaded file</returns>
        [ComVisible(false)]
        public byte[] DownloadFile(string folderId, string fileId, string accessToken)
        {
            WebHeaderCollection headers;
            // The response headers are discarded. Web callers pass the token explicitly; the COM
            // overload uses the stored token.
            return _webStorageConsumer.GetFile(accessToken, folderId, fileId, out headers);
        }

        [ComVisible(false)]
        public byte[] DownloadFile2Legged(string folderId, string fileId, string userId)
        {
            // Uses a user id instead of a token; no response headers are requested.
            return _webStorageConsumer.GetFile2Legged(folderId, fileId, userId);

        }

        /// <summary>
        /// Downloads the given file.
        /// </summary>
        /// <param name="folderId">The GUID referencing the folder containing the file to download.</param>
        /// <param name="fileId">The GUID referencing the file to download</param>
        /// <returns>Byte array containing the downloaded file</returns>
        [ComVisible(true)]
        public byte[] DownloadFile([MarshalAs(UnmanagedType.LPWStr)] string folderId, [MarshalAs(UnmanagedType.LPWStr)] string fileId)
        {
            WebHeaderCollection headers;
            return _webStorageConsumer.GetFile(_nitrogenAccessToken, folderId, fileId, out headers);
        }

        /// <summary>
        /// Creates a folder OD node in Nitrogen.
        /// </summary>
        /// <param name="folderName">Name of the new folder</param>
        /// <param name="parentFolderId">GUID referencing the parent folder wherer the new folder will be created</param>
        /// <param name="folderId">GUID of the newly created folder.</param>
        /// <returns>Indicator if the call succeeded</returns>
        [ComVisible(true)]
        public bool CreateFolder([MarshalAs(UnmanagedType.LPWStr)] string folderName, [MarshalAs(UnmanagedType.LPWStr)] string parentFolderId, out string folderId)
        {
            // No metadata is sent. Success requires exactly one folder in the response, and its id
            // becomes the new folder's id.
            StorageResponse response = _webStorageConsumer.PostFolder(_nitrogenAccessToken, folderName, null, parentFolderId);

            if (response.Response.Folders.Count() == 1)
            {
                // get GUID of newly created folder
                folderId = response.Response.Folders[0].id;
                return true;
            }

            folderId = String.Empty;
            return false;

        }

        /// <summary>
        /// Deletes the folder specified by the folder GUID. Note, pre-condition for the call is that the folder does not 
        /// contain any folders or files, i.e. it needs to be depopulated first.
        /// </summary>
        /// <param name="folderId">Folder to delete GUID</param>

        [ComVisible(true)]
        public void DeleteFolder([MarshalAs(UnmanagedType.LPWStr)] string folderId)
        {
            _webStorageConsumer.DeleteFolder(_nitrogenAccessToken, folderId);
        }

        /// <summary>
        /// Returns the storage response content
        /// </summary>
        /// <param name="parentFolder">Parent folder identifier</param>
        /// <returns>Storage response content</returns>
        [ComVisible(false)]
        public StorageResponse GetStorageResponse(string parentFolder)
        {
            // Only the exact empty string maps to "@root". A null folder id is passed through
            // unchanged.
            if (parentFolder == String.Empty)
            {
                parentFolder = "@root";
            }

            return _webStorageConsumer.List(_nitrogenAccessToken, parentFolder);
        }

        /// <summary>
        /// Returns a list of folder items - kind of folder listing
        /// </summary>
        /// <param name="response">storage response</param>
        /// <returns>Folder list</returns>
        [ComVisible(false)]
        public StoredItem[] ListFolders(StorageResponse response)
        {
            return response.Response.Folders;
        }

        /// <summary>
        /// Returns a list of file storage objects kind of like a file listing
        /// </summary>
        /// <param name="response">Storage response</param>
        /// <returns>File list</returns>
        [ComVisible(false)]
        public StoredItem[] ListFiles(StorageResponse response)
        {
            return response.Response.Files;
        }

        /// <summary>
        /// Determines if the folder name passed in as the argument "folderName" exists in the storage response list "response"
        /// </summary>
        /// <param name="folderName">Folder name</param>
        /// <param name="response">Storage response</param>
        /// <returns>Indicator for the success of the lookup</returns>
        [ComVisible(false)]
        public bool FolderExists(string folderName, StorageResponse response, out string folderId)
        {
            StoredItem[] folderItems = response.Response.Folders;
            folderId = string.Empty;

            if (folderItems != null)
            {
                try
                {
                    // The name match is case-sensitive here, while the handle overload ignores
                    // case. With duplicate names, the first folder's id is returned.
                    var folders = response.Response.Folders.Where(folder => string.Compare(folder.name, folderName) == 0);
                    if (folders.Count() > 0)
                    {
                        folderId = folders.First().id;
                        return true;
                    }
                }
                catch (ArgumentNullException)
                {

                    return false;
                }
            }
            else
            {
                return false;
            }
            return false;
        }

        /// <summary>
        /// Determines if the folder name passed in as the argument "folderName" exists in the storage response list referenced by "responseHandle"
        /// </summary>
        /// <param name="folderName">Folder name</param>
        /// <param name="responseHandle">Storage response handle</param>
        /// <param name="folderId">Folder identifier</param>
        /// <returns>Indicator for the success of the lookup</returns>
        [ComVisible(true)]
        public bool FolderExists([MarshalAs(UnmanagedType.LPWStr)] string folderName, int responseHandle, out string folderId)
        {
            bool result = false;
            StorageObj storage_object = null;

            folderId = string.Empty;

            storage_object = _responseContainer[responseHandle];
            if (storage_object != null)
            {
                StoredItem[] folder_items = storage_object.Folders;
                if (folder_items != null)
                {
                    // The name match ignores case. With duplicate names, the first folder's id is
                    // returned.
                    var folders = folder_items.Where(f => string.Compare(f.name, folderName, true) == 0);
                    if (folders.Count() > 0)
                    {
                        folderId = folders.First().id;
                        result = true;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Checks if the given filename is included in one or more of file lists referenced by responseHandles. Retrieves file GUID.
        /// </summary>
        /// <param name="response">Storage response object</param>
        /// <param name="fileName">Sought file filename</param>
        /// <returns>Indicator for the success of the lookup</returns>
        [ComVisible(false)]
        public bool FileExists(StorageResponse response, string fileName)
        {
            bool exists = false;
            StoredItem[] fileItems = response.Response.Files;

            if (fileItems != null)
            {
                try
                {
                    // The name match ignores case. Only presence is reported, not the id.
                    var fileExist = response.Response.Files.Where(file => string.Compare(file.name, fileName, true) == 0);
                    if (fileExist.Count() > 0)
                    {
                        exists = true;
                    }
                }
                catch (ArgumentNullException)
                {

                    return false;
                }
            }

            return exists;
        }

        /// <summary>
        /// Checks if the given filename is included in one or more of file lists referenced by responseHandles. Retrieves file GUID.
        /// </summary>
        /// <param name="fileName">Sought file filename</param>
        /// <param name="responseHandle">Storage response handle</param>
        /// <param name="fileId">Instance file GUID</param>
        /// <returns>Indicator for the success of the lookup</returns>
        [ComVisible(true)]
        public bool FileExists([MarshalAs(UnmanagedType.LPWStr)] string fileName, int responseHandle, out string fileId)
        {
            bool result = false;
            StorageObj storage_object = null;

            fileId = string.Empty;

            storage_object = _responseContainer[responseHandle];
            if (storage_object != null)
            {
                StoredItem[] file_items = storage_object.Files;
                if (file_items != null)
                {
                    // The name match ignores case. With duplicate names, the first file's id is
                    // returned.
                    var fileExist = file_items.Where(f => string.Compare(f.name, fileName, true) == 0);
                    if (fileExist.Count() > 0)
                    {
                        fileId = fileExist.First().id;
                        result = true;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Determines if the file or folder ID passed in as the argument "objectId" exists in the storage response referenced by "id"
        /// </summary>
        /// <param name="parentFolderId">The parent folder ID to search</param>
        /// <param name="objectId">Folder name</param>
        /// <param name="created">Creation date</param>
        /// <param name="modified">Modified date</param>
        /// <param name="size">File size</param>
        /// <returns>Indicator for the success of the lookup</returns>
        [ComVisible(true)]
        public bool ObjectExists([MarshalAs(UnmanagedType.LPWStr)] string parentFolderId, [MarshalAs(UnmanagedType.LPWStr)] string objectId, out long created, out long modified, out long size)
        {
            bool result = false;

            // intialize nitrogen access
            string itemFilter = "x-ads-id='" + objectId + "'";

            modified = 0;
            created = 0;
            size = 0;

            if(string.IsNullOrEmpty(parentFolderId))
            {
                parentFolderId = "@root";
            }

            var response = (StorageResponse)_webStorageConsumer.List(_nitrogenAccessToken, ResponseFormat.Xml, parentFolderId, itemFilter, null, null, null, null);

            if (response != null && response.Response != null)
            {
                // A folder match returns true with created, modified and size left at 0. Files are
                // examined only when the response holds no folders.
                if (response.Response.Folders != null)
                {
                    result = true;
                }
                else if (response.Response.Files != null)
                {
                    // If the filter returns several files, only the first one's details are
                    // reported.
                    var item = response.Response.Files.First();
                    size = item.fileSize;

                    if (item.Attributes != null)
                    {
                        try
                        {
                            var createdValue = item.Attributes.Where(att => att.name == "x-ads-meta-original-creation-time");
                            if (createdValue.Count() == 1)
                            {
                                created = long.Parse(createdValue.First().value);
                            }
                        }
                        catch (ArgumentNullException) { }

                        try
                        {
                            var modifiedValue = item.Attributes.Where(att => att.name == "x-ads-meta-original-last-mod-time");
                            if (modifiedValue.Count() == 1)
                            {
                                modified = long.Parse(modifiedValue.First().value);
                            }
                        }
                        catch (ArgumentNullException) { }

                    }

                    if (created == 0)
                    {
                        created = item.created.ToFileTimeUtc();
                    }

                    if (modified == 0)
                    {
                        modified = item.modified.ToFileTimeUtc();
                    }

                    result = true;
                }
                   
            }
          
            return result;

        }

        /// <summary>
        /// Deletes the file specified by the GUID fileId. 
        /// </summary>
        /// <param name="folderId">Parent folder of the file to delete GUID</param>
        /// <param name="fileId">File to delete GUID</param>
        /// <returns>Indicator if the operation succeeded</returns>
        [ComVisible(false)]
        public bool DeleteFile(string accessToken, string fileId, string folderId)
        {
            // Always returns true, whatever the DeleteFile call does.
            _webStorageConsumer.DeleteFile(accessToken, folderId, fileId);
            return true;
        }

        [ComVisible(false)]
        public bool DeleteFile2Legged(string folderId, string fileId, string userId)
        {
            // Always returns true, whatever the DeleteFile2Legged call does.
            _webStorageConsumer.DeleteFile2Legged(folderId, fileId, userId);
            return true;
        }

        /// <summary>
        /// Deletes the file specified by the GUID fileId. 
        /// </summary>
        /// <param name="fileId">File to delete GUID</param>
        /// <param name="folderId">Parent folder of the file to delete GUID</param>
        /// <returns>Indicator if the operation succeeded</returns>
        [ComVisible(true)]
        public bool DeleteFile([MarshalAs(UnmanagedType.LPWStr)] string fileId, [MarshalAs(UnmanagedType.LPWStr)] string folderId)
        {
            // Always returns true, whatever the DeleteFile call does.
            _webStorageConsumer.DeleteFile(_nitrogenAccessToken, folderId, fileId);
            return true;
        }

        /// <summary>
        /// A wrapper function which exposes two other wrapper functions that separately check if a folder exists and if it does, creates a new one if one does not.
        /// </summary>
        /// <param name="parentFolder">Path of the parent folder where the folder will be created</param>
        /// <param name="newFolderName">The new folder that will be created</param>
        [ComVisible(false)]
        public void CheckFolderExistsAndCreate(string parentFolder, string newFolderName, out string folderId)
        {
           // folderId stays empty when the listing is null or CreateFolder fails. An existing
           // folder is matched with a case-sensitive name comparison.
           StorageResponse response = GetStorageResponse(parentFolder);
            folderId = string.Empty;

            if(response != null)
            {
                bool exists = FolderExists(newFolderName, response, out folderId);
                if (!exists)
                {
                    // CreateFolder's return value is ignored. On failure it sets folderId to
                    // empty.
                    CreateFolder(newFolderName, parentFolder, out folderId);
                }
            }
        }

        /// <summary>
        /// Returns the parent folder ID of the given argument and the response it exists in
        /// </summary>
        /// <param name="folderId">Folder ID</param>
        /// <param name="response">Storage response</param>
        /// <returns>Parent folder ID or an empty string</returns>
        [ComVisible(false)]
        public string GetFolderParentId(string folderId, StorageResponse response)
        {
            string parentId = string.Empty;
            StoredItem[] folderItems = response.Response.Folders;

            if (folderItems != null)
            {
                try
                {
                    // Only the folders in this listing are searched, so folderId must be a direct
                    // child of the listed folder.
                    var folders = response.Response.Folders.Where(folder => folder.id == folderId);
                    if (folders.Count() > 0)
                    {
                        parentId = folders.First().parentId;
                    }
                }
                catch (ArgumentNullException)
                {

                }
            }
            return parentId;
        }

        /// <summary>
        /// Returns the parent folder ID of the given argument and the response it exists in referenced by the responseHandle
        /// </summary>
        /// <param name="folderId">Folder ID</param>
        /// <param name="responseHandle">Storage response</param>
        /// <returns>Parent folder ID or an empty string</returns>
        [ComVisible(true)]
        public string GetFolderParentId([MarshalAs(UnmanagedType.LPWStr)] string folderId, int responseHandle)
        {
            string parentId = string.Empty;

            StorageObj storage_object = null;

            storage_object = _responseContainer[responseHandle];
            if (storage_object != null)
            {
                StoredItem[] folder_items = storage_object.Folders;
                StoredItem folder = null;

                if (folder_items != null)
                {
                    // Only the folders in the stored listing are searched. An id not among them
                    // returns an empty string.
                    folder = folder_items.Where(f => f.id == folderId).FirstOrDefault();
                    if (folder != null)
                    {
                        parentId = folder.parentId;
                    }
                }

            }

            return parentId;
        }

        /// <summary>
        /// Updates/renames the file object in the given folder
        /// </summary>
        /// <param name="fileId">File object we need to update</param>
        /// <param name="folderId">Folder object the update/rename file object is in</param>
        /// <param name="fileName">Name of the file at the time of query</param>
        [ComVisible(true)]
        public void RenameFile([MarshalAs(UnmanagedType.LPWStr)] string fileId, [MarshalAs(UnmanagedType.LPWStr)] string folderId, [MarshalAs(UnmanagedType.LPWStr)] string fileName)
        {
            var metadata = new Dictionary<string, string>();
            // Empty metadata and null data, so only the new name is sent.
            _webStorageConsumer.PutFile(_nitrogenAccessToken, folderId, fileId, fileName, null, metadata);
        }

        [ComVisible(true)]
        public bool UpdateFile([MarshalAs(UnmanagedType.LPWStr)] string fileId, [MarshalAs(UnmanagedType.LPWStr)] string folderId, [MarshalAs(UnmanagedType.LPWStr)] string filePath)
        {
            var success = false;
            // A missing local file or an empty id returns false without any service call.
            if (File.Exists(filePath) && !string.IsNullOrEmpty(fileId) && !string.IsNullOrEmpty(folderId))
            {
                var metadata = new Dictionary<string, string>();

                // This read happens outside the try, so its exceptions are not turned into the
                // ArgumentException below.
                byte[] data = File.ReadAllBytes(filePath);

                try
                {
                    data = File.ReadAllBytes(filePath);
                    var fileInfo = new FileInfo(filePath);

                    var fileCreatedOn = fileInfo.CreationTime.ToFileTimeUtc();
                    var fileModified = fileInfo.LastWriteTime.ToFileTimeUtc();
                    var fileName = fileInfo.Name;

                    metadata.Add("x-ads-meta-original-creation-time", fileCreatedOn.ToString());
                    metadata.Add("x-ads-meta-original-last-mod-time", fileModified.ToString());

                    var response = _webStorageConsumer.PutFile(_nitrogenAccessToken, folderId, fileId, fileName, data, metadata);
                    // Success requires exactly one file in the response.
                    if (response != null && response.Response.Files.Length == 1)
                    {
                        success = true;
                    }
                }
                catch (Exception)
                {
                    // The original exception is dropped and only this message reaches the caller.
                    throw new ArgumentException("Unable to Update File");
                }
            }

            return success;
        }

        /// <summary>
        /// Updates/renames the folder in the given parent folder
        /// </summary>
        /// <param name="folderId">Folder object we need to update</param>
        /// <param name="folderName">Name of the folder at the time of query</param>
        [ComVisible(true)]
        public void RenameFolder([MarshalAs(UnmanagedType.LPWStr)] string folderId, [MarshalAs(UnmanagedType.LPWStr)] string folderName)
        {
            Dictionary<string, string> metadata = new Dictionary<string, string>();
            // The argument order here is (token, name, metadata, folderId), while PostFolder takes
            // (token, name, metadata, parentId).
            _webStorageConsumer.PutFolder(_nitrogenAccessToken, folderName, metadata, folderId);
        }

        /// <summary>
        /// Copy a file from the given path to a new folder.
        /// </summary>
        /// <param name="fileId">Source file Id that will be used to copy it</param>
        /// <param name="folderId">Source folder Id containing the source file</param>
        /// <param name="fileName">Source file name</param>
        /// <param name="targetFolderId">Target folder id we need to copy to</param>
        /// <param name="newFileId">new file Id retrieved from the response item.</param>
        /// <returns></returns>

        [ComVisible(true)]
        public bool CopyFile([MarshalAs(UnmanagedType.LPWStr)] string fileId, [MarshalAs(UnmanagedType.LPWStr)] string folderId, [MarshalAs(UnmanagedType.LPWStr)] string fileName, [MarshalAs(UnmanagedType.LPWStr)] string targetFolderId, out string newFileId)
        {
            bool success = false;

            newFileId = string.Empty;

            // All four values must be non-empty. Otherwise the method returns false without
            // calling the service.
            if (!string.IsNullOrEmpty(fileId) && !string.IsNullOrEmpty(folderId) && !string.IsNullOrEmpty(fileName) && !string.IsNullOrEmpty(targetFolderId))
            {
                var metadata = new Dictionary<string, string>();

                // if files already exists and we are trying to copy a file we want to add the string Copy
                var newFileName = fileName;
                var storageResponse = GetStorageResponse(targetFolderId);

                var fileExist = FileExists(storageResponse, newFileName);
                // count starts at 0, so the first rename adds " Copy" and later passes add (1),
                // (2) and so on. Each candidate is checked against the single listing fetched
                // above. Names that appear in the target folder after that fetch are not seen.
                var count = 0;
                // Need to make sure we use a unique filename by adding incremental iterations (1), (2), (3)...
                while (fileExist)
                {
                    newFileName = GetCopyFileName(newFileName, count.ToString());
                    fileExist = FileExists(storageResponse, newFileName);
                    count++;
                }

                // set the parameters for the file copy operation
                metadata.Add("x-ads-source-file", fileId);
                metadata.Add("x-ads-source-folder", folderId);
                metadata.Add("x-ads-filename", newFileName);
                metadata.Add("x-ads-name", newFileName);


                // No local path is sent here. The source file and folder are named only through
                // the metadata set above.
                var response = _webStorageConsumer.PostFile(_nitrogenAccessToken, "", targetFolderId, metadata);

                if (response != null && response.Response.Files.Count() > 0)
                {
                    try
                    {
                        // if we are successful we need to retrieve the new file Id

                        var files = response.Response.Files.Where(i => i.name == newFileName);
                        if (files.Any()) newFileId = files.First().id;


                        // mark the object as success - doesn't really matter if we can't retrieve the new file id, the new file exists.
                        success = true;
                    }
                    catch (ArgumentNullException) { }
                }
            }
            return success;
        }

        [ComVisible(false)]
        public void MarkFileAsPublic(string fileId, string folderId)
        {
            Dictionary<string, string> metadata = new Dictionary<string, string>();
            // Only the access metadata is sent; name and data are null.
            metadata.Add("x-ads-acl-allow", "public get");

            _webStorageConsumer.PutFile(_nitrogenAccessToken, folderId, fileId, null, null, metadata);
        }

        [ComVisible(false)]
        public void MarkFileAsPrivate(string fileId, string folderId)
        {
            Dictionary<string, string> metadata = new Dictionary<string, string>();
            // Only the access metadata is sent; name and data are null.
            metadata.Add("x-ads-acl-allow", "private");

            _webStorageConsumer.PutFile(_nitrogenAccessToken, folderId, fileId, null, null, metadata);
        }

        /// <summary>
        /// Appends the index onto the end of the file name. Need to make sure we use a unique filename by adding incremental iterations (1), (2), (3)...  
        /// </summary>
        /// <param name="filename">current filename</param>
        /// <param name="index">index</param>
        /// <returns></returns>
        [ComVisible(false)]
        private string GetCopyFileName(string filename, string index)
        {
            var newFileName = string.Empty;
            string nameWithoutExtension = Path.GetFileNameWithoutExtension(filename);
            string extension = Path.GetExtension(filename);
            string prevIndex = string.Empty;

            // Worked example for "Report.txt". Index "0" gives "Report Copy.txt". Index "1" on
            // that gives "Report Copy(1).txt", because the stem ends in "copy". Index "2" on
            // "Report Copy(1).txt" matches "copy(1)", cuts the trailing "1)" and gives "Report
            // Copy(2).txt"; "Report Copy(10).txt" with index "11" loses "10)". Each step expects
            // the name made by the previous index.
            if (index != "0")
            {
                prevIndex = (Convert.ToInt32(index) - 1).ToString();
                // The suffix checks lower-case the stem, so "Copy", "copy" and "COPY" are treated
                // alike. The extension is split off first and put back unchanged.
                if (nameWithoutExtension.ToLower().EndsWith("copy(" + prevIndex + ")"))
                {
                    newFileName = nameWithoutExtension.Substring(0, nameWithoutExtension.Length - prevIndex.Length - 1) + index + ")" + extension;
                }
                else if (nameWithoutExtension.ToLower().EndsWith("copy"))
                {
                    newFileName = nameWithoutExtension + "(" + index + ")" + extension;
                }
                else if (prevIndex == "0")
                {
                    newFileName = nameWithoutExtension.Substring(0, nameWithoutExtension.Length - 2) + index + ")" + extension;
                }
            }
            else
            {
                if (nameWithoutExtension.ToLower().EndsWith("copy"))
                {
                    newFileName = nameWithoutExtension + "(1)" + extension;
                }
                else
                {
                    newFileName = nameWithoutExtension + " Copy" + extension;
                }

            }
            return newFileName;
        }

        #endregion
    }
}
