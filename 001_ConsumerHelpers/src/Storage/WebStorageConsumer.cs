using System;
using System.Net;
using System.Xml;
using System.Web.Security;
using DotNetOpenAuth;
using DotNetOpenAuth.OAuth;
using DotNetOpenAuth.OAuth.ChannelElements;
using DotNetOpenAuth.OAuth.Messages;
using DotNetOpenAuth.OpenId.RelyingParty;

using ConsumerHelpers.Identity;
using ConsumerHelpers.Utils;
using System.IO;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Web;
using DotNetOpenAuth.Messaging;
using ConsumerHelpers.TokenManagers;
using ConsumerHelpers.Storage.Response;
using System.Web.Script.Serialization;

namespace ConsumerHelpers.Storage
{
    public class WebStorageConsumer : IdentityOAuthConsumer
    {
        private static readonly string ConsumerKey = Config.CloudConfig.AppSetting("identityOAuthConsumerKey");
        private static readonly string ConsumerSecret = Config.CloudConfig.AppSetting("identityOAuthConsumerSecret");

        private string _consumerKey_2Legged;
        private string _consumerSecret_2Legged;

        private ITokenManager _tokenManager;
        private WebConsumer _consumer;

        private string _userAccessToken;
        private string _userAccessTokenSecret;

        

        //A WebStorageConsumer object can be created in three different ways-

        //with no parameters- makes a 2-legged OAuth call. passing 2-legged consumerKey and consumerSecret
        //from the config file. so the user sets -identityOAuthConsumerKey-Provisioner and -identityOAuthConsumerSecret-Provisioner 
        //in the .config file. The Identity environment is read from the .config file as well.
        //this object should ONLY be used for 2-legged scenarios. 
        public WebStorageConsumer()
        {
            _consumerKey_2Legged = Config.CloudConfig.AppSetting("identityOAuthConsumerKey-Provisioner");
            _consumerSecret_2Legged = Config.CloudConfig.AppSetting("identityOAuthConsumerSecret-Provisioner");
            ServiceId = Config.CloudConfig.AppSetting("serviceId-provisioning");
           

            if (string.IsNullOrEmpty(_consumerKey_2Legged))
                throw new NullReferenceException("Missing identityOAuthConsumerKey in Config file");
            if (string.IsNullOrEmpty(_consumerSecret_2Legged))
                throw new NullReferenceException("Missing identityOAuthConsumerSecret in Config file");
            if (string.IsNullOrEmpty(ServiceId))
                throw new NullReferenceException("Missing serviceId-provisioning in Config file");
            
            _tokenManager = TokenManagerFactory.GetTokenManager(TokenManagerType.InMemoryTokenManager); //our way of instantiating the manager

            // instantiate manager here so we can assign the key/secrets on the interface
            _tokenManager = new InMemoryTokenManager();
            _tokenManager.ConsumerKey = _consumerKey_2Legged;
            _tokenManager.ConsumerSecret = _consumerSecret_2Legged;
        }

        //1-legged scenario: when you need to make REST/APi calls on behalf of the end user(s). 
        public WebStorageConsumer(string token, string secret, string serviceId)
        {
            if (string.IsNullOrEmpty(ConsumerKey))
                throw new NullReferenceException ("Missing identityOAuthConsumerKey in Config file");
            if (string.IsNullOrEmpty(ConsumerSecret))
                throw new NullReferenceException ("Missing identityOAuthConsumerSecret in Config file");
           
            //use the token manager factory
            _tokenManager = TokenManagerFactory.GetTokenManager(TokenManagerType.InMemoryTokenManager); //get default manager
          

            // instantiate manager here so we can assign the key/secrets on the interface
            _tokenManager = new InMemoryTokenManager();
            _tokenManager.ConsumerKey = ConsumerKey;
            _tokenManager.ConsumerSecret = ConsumerSecret;

            _consumer = new WebConsumer(ServiceDescription, _tokenManager);

            _userAccessToken = token;
            _userAccessTokenSecret = secret;
            _tokenManager.insertAuthorisedTokenSecret(_userAccessToken, _userAccessTokenSecret);

            ServiceId = serviceId;
        }


        public WebStorageConsumer(ITokenManager tokenManager)
        {
            if (string.IsNullOrEmpty(ConsumerKey))
                throw new NullReferenceException("Missing identityOAuthConsumerKey in Config file");
            if (string.IsNullOrEmpty(ConsumerSecret))
                throw new NullReferenceException("Missing identityOAuthConsumerSecret in Config file");

            _tokenManager = tokenManager;
            _tokenManager.ConsumerKey = ConsumerKey;
            _tokenManager.ConsumerSecret = ConsumerSecret;

            _consumer = new WebConsumer(ServiceDescription, _tokenManager);
        }

        public string ServiceId { get; set; }
        public string UserId { get; set; }
        

        #region File Operations

        /// <summary>
        /// Gets the metadata at the given url.
        /// </summary>
        /// <param name="accessToken">The access token.</param>        
        /// <returns>The corresponding http status code.</returns>
        [Obsolete("Use List with an id filter", true)]
        public HttpStatusCode HeadFile(string accessToken, string folderId, string fileId, out WebHeaderCollection headers)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(fileId))
                throw new ArgumentException("fileId");

            string geturl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, fileId);
            var messageReceivingEndpoint =
                new MessageReceivingEndpoint(geturl, HttpDeliveryMethods.HeadRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            var resp = _consumer.PrepareAuthorizedRequestAndSend(messageReceivingEndpoint, accessToken);
            headers = resp.Headers;

            return resp.Status;
        }

        /// <summary>
        /// Gets the metadata for the given category.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="categoryId">Id of the category to check.</param>
        /// <param name="headers">The headers.</param>
        /// <returns>The http status code.</returns>
        public HttpStatusCode HeadCategory(string accessToken, string categoryId, out WebHeaderCollection headers)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(categoryId))
                throw new ArgumentException("categoryId");

            string geturl = RestClientHelper.GetStoredItemUrl(StoredItemType.Category, UserId, ServiceId, "@root", null, ResponseFormat.Xml, categoryId);
            var messageReceivingEndpoint =
                new MessageReceivingEndpoint(geturl, HttpDeliveryMethods.HeadRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            var resp = _consumer.PrepareAuthorizedRequestAndSend(messageReceivingEndpoint, accessToken);
            headers = resp.Headers;

            return resp.Status;
        }

        /// <summary>
        /// Gets the file.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderId">The folder id.</param>
        /// <param name="fileId">The file id.</param>
        /// <param name="headers">The headers.</param>
        /// <returns>The data.</returns>
        public byte[] GetFile(string accessToken, string folderId, string fileId, out WebHeaderCollection headers)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(fileId))
                throw new ArgumentException("fileId");

            string geturl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, fileId);
            return StorageRestClient.GetFile(_consumer, geturl, accessToken, out headers);
        }

        public byte[] GetFile2Legged(string folderId, string fileId, string userId)
        {
            if (string.IsNullOrEmpty(folderId))
                throw new ArgumentException("folderId");
            if (string.IsNullOrEmpty(fileId))
                throw new ArgumentException("fileId");
            if (string.IsNullOrEmpty(userId))
                throw new ArgumentException("userId");

           WebHeaderCollection headers = null;

            return StorageRestClient.GetFile2LeggedOAuth(_consumerKey_2Legged, _consumerSecret_2Legged, ServiceId, userId, folderId, fileId, out headers);
        }

        /// <summary>
        /// Deletes the file with the given id.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse DeleteFile(string accessToken, string folderId, string fileId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(fileId))
                throw new ArgumentException("fileId");

            string deleteurl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, fileId);

            return StorageRestClient.DeleteFile(_consumer, deleteurl, accessToken);
        }


        public StorageResponse DeleteFile2Legged(string folderId, string fileId, string userId)
        {
            if (string.IsNullOrEmpty(folderId))
                throw new ArgumentException("folderId");
            if (string.IsNullOrEmpty(fileId))
                throw new ArgumentException("fileId");

            return StorageRestClient.DeleteFile2LeggedOAuth(_consumerKey_2Legged, _consumerSecret_2Legged, ServiceId, userId, folderId, fileId);
        }

        /// <summary>
        /// Puts a file.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderId">The folder id of where to put the file. If null
        /// or empty, puts in the root folder.</param>
        /// <param name="fileId">The file id to put the loacl file as.</param>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="data">The data.</param>
        /// <param name="metadata">The metadata.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse PutFile(string accessToken, string folderId, string fileId, string fileName, byte[] data, Dictionary<string, string> metadata)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(fileId))
                throw new ArgumentException("fileId");
            string puturl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, fileId);
            return StorageRestClient.PutFile(_consumer, puturl, accessToken, fileName, data, metadata);
        }

        /// <summary>
        /// Posts a list of local files.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderId">The folder id.</param>
        /// <param name="files">The local files.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse PostFile(string accessToken, string folderId, HttpPostedFile[] files)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            string posturl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, null);

            return StorageRestClient.PostFile(_consumer, posturl, accessToken, files);
        }

        /// <summary>
        /// Posts a list of local files.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderId">The folder id.</param>
        /// <param name="localFiles">The local files.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse PostFile(string accessToken, string folderId, string[] localFiles)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            string posturl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, null);

            return StorageRestClient.PostFile(_consumer, posturl, accessToken, localFiles);
        }

        /// <summary>
        /// Posts a local file.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="folderId">The folder id.</param>
        /// <param name="metadata">The metadata.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse PostFile(string accessToken, string fileName, string folderId, Dictionary<string, string> metadata)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            string posturl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, null);
            return StorageRestClient.PostFile(_consumer, posturl, accessToken, fileName, metadata);
        }

        public StorageResponse PostFile2Legged(string folderId, string userId, string[] files)
        {
            return StorageRestClient.PostFile2LeggedOAuth(_consumerKey_2Legged, _consumerSecret_2Legged, ServiceId, userId, folderId, files);
        }

        /// <summary>
        /// Puts a file.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="file">The file.</param>
        /// <param name="folderId">The folder id.</param>
        /// <param name="fileId">The file id.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse PutFile(string accessToken, HttpPostedFileBase file, string folderId, string fileId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            string puturl = RestClientHelper.GetStoredItemUrl(StoredItemType.File, UserId, ServiceId, folderId, fileId);

            return StorageRestClient.PutFile(_consumer, puturl, accessToken, null, file.InputStream, null);
        }

        #endregion

        #region List Operations

        /// <summary>
        /// Gets the list of the given folder.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderId">The folder id.</param>
        /// <returns>
        /// The list.
        /// </returns>
        public StorageResponse List(string accessToken, string folderId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            return (StorageResponse)List(accessToken, ResponseFormat.Xml, folderId, null, null, null, null, null);
        }

        /// <summary>
        /// Gets the list of the given folder.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="format">The format.</param>
        /// <param name="folderId">The id of the folder to list (xor searchId).</param>        
        /// <param name="filter">The filter for the stored items in the (folder xor search query).</param>
        /// <param name="count">The number of stored items to return in the list.</param>
        /// <param name="startIndex">The start index in the list of stored items to be returned.</param>
        /// <param name="sortBy">The sorting order of the returned list, name | last-modify</param>
        /// <param name="sortOrder">The sorting order, ASC or DESC</param>
        /// <returns></returns>
        public object List(string accessToken, ResponseFormat format, string folderId, string filter, string count, string startIndex, string sortBy, string sortOrder)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            string listurl = RestClientHelper.GetStoredItemUrl(StoredItemType.Folder, UserId, ServiceId, folderId, null);

            return StorageRestClient.List(_consumer, listurl, accessToken, format, filter, count, startIndex, sortBy, sortOrder);
        }


        /// <summary>
        /// Creates a folder
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderName">The new folder name.</param>
        /// <param name="metadata">The metadata.</param>
        /// <param name="folderId">The folder id to save the folder to. If null or empty, saves to root.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse  PostFolder(string accessToken, string folderName, Dictionary<string, string> metadata, string folderId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(folderName))
                throw new ArgumentException("folderName");

            string createurl = RestClientHelper.GetStoredItemUrl(StoredItemType.Folder, UserId, ServiceId, folderId);
            return StorageRestClient.PostFolder(_consumer, createurl, accessToken, folderName, metadata);
        }

        /// <summary>
        /// Puts a folder.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderName">The folder name.</param>
        /// <param name="metadata">The metadata.</param>
        /// <param name="folderId">The folder id of the folder to try. For existing folder, use null or it wont be used.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse PutFolder(string accessToken, string folderName, Dictionary<string, string> metadata, string folderId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(folderName))
                throw new ArgumentException("folderName");

            string createurl = RestClientHelper.GetStoredItemUrl(StoredItemType.Folder, UserId, ServiceId, folderId);
            return StorageRestClient.PutFolder(_consumer, createurl, accessToken, folderName, metadata);
        }

        /// <summary>
        /// Deletes the folder with the given id.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="folderId">The folder id.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse DeleteFolder(string accessToken, string folderId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(folderId))
                throw new ArgumentException("folderId");

            string deleteurl = RestClientHelper.GetStoredItemUrl(StoredItemType.Folder, UserId, ServiceId, folderId);
            return StorageRestClient.DeleteFolder(_consumer, deleteurl, accessToken);
        }

        #endregion

        #region Category

        /// <summary>
        /// Creates a category.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="categoryId">The parent category name. If null or empty, saves to root.</param>
        /// <param name="categoryName">Name of the category to create.</param>
        /// <returns></returns>
        public StorageResponse PostCategory(string accessToken, string categoryId, string categoryName)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(categoryName))
                throw new ArgumentException("categoryName");

            if (string.IsNullOrEmpty(categoryId))
                categoryId = "@root";

            string createurl = RestClientHelper.GetStoredItemUrl(StoredItemType.Category, UserId, ServiceId, "@root", null, ConsumerConstants.DEFAULT_RESPONSE_FORMAT, categoryId);
            return StorageRestClient.PostCategory(_consumer, createurl, accessToken, categoryName);
        }

        /// <summary>
        /// Puts a category.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="categoryName">The category name.</param>
        /// <param name="categoryId">The id of the category to update.</param>
        /// <param name="parentCategoryId">The id of the parent category.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse PutCategory(string accessToken, string categoryId, string categoryName, string parentCategoryId = "@root")
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(categoryId))
                throw new ArgumentException("categoryId");


            string updateurl = RestClientHelper.GetStoredItemUrl(StoredItemType.Category, UserId, ServiceId, "@root", null, ConsumerConstants.DEFAULT_RESPONSE_FORMAT, categoryId);
            return StorageRestClient.PutCategory(_consumer, updateurl, accessToken, categoryName, parentCategoryId);
        }

        /// <summary>
        /// Deletes the category with the given id.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="categoryId">The category id.</param>
        /// <returns>The storage response.</returns>
        public StorageResponse DeleteCategory(string accessToken, string categoryId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");
            if (string.IsNullOrEmpty(categoryId))
                throw new ArgumentException("categoryId");

            string deleteurl = RestClientHelper.GetStoredItemUrl(StoredItemType.Category, UserId, ServiceId, "@root", null, ConsumerConstants.DEFAULT_RESPONSE_FORMAT, categoryId);
            return StorageRestClient.DeleteCategory(_consumer, deleteurl, accessToken);
        }

        /// <summary>
        /// Gets the list of the given category.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="format">The format.</param>
        /// <param name="categoryId">The category id. If null or empty, lists the root.</param>
        /// <returns>The list.</returns>
        public object ListCategory(string accessToken, ResponseFormat format, string categoryId)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            if (string.IsNullOrEmpty(categoryId))
                categoryId = "@root";

            string geturl = RestClientHelper.GetStoredItemUrl(StoredItemType.Category, UserId, ServiceId, "@root", null, format, categoryId);
            return StorageRestClient.ListCategory(_consumer, geturl, accessToken, format);
        }

        #endregion

        #region Usage

        /// <summary>
        /// Gets the usage.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <returns>
        /// The usage.
        /// </returns>
        public object GetQuota(string accessToken, ResponseFormat format = ResponseFormat.Xml)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            string usageUrl = RestClientHelper.GetUsageUrl(UserId, ServiceId, format);
            return StorageRestClient.GetQuota(_consumer, usageUrl, accessToken, format);
        }

        #endregion

        /// <summary>
        /// Gets the file share token.
        /// </summary>
        /// <param name="accessToken">The access token.</param>
        /// <param name="fileId">The file id.</param>
        /// <param name="format">The format.</param>
        /// <returns></returns>
        public object GetFileShareToken(string accessToken, string folderId, string fileId, ResponseFormat format = ResponseFormat.Xml)
        {
            if (string.IsNullOrEmpty(accessToken))
                throw new ArgumentException("accessToken");

            string fileShareTokenUrl = RestClientHelper.GetFileShareTokenUrl(UserId, ServiceId, folderId, fileId, format);


            return StorageRestClient.GetFileShareToken(_consumer, fileShareTokenUrl, accessToken, format);
        }

        /// <summary>
        /// Processes the user authorization when receiving the token back from the auth domain.
        /// </summary>
        /// <param name="response">The response.</param>
        /// <returns></returns>
        public AuthorizedTokenResponse ProcessUserAuthorization(IAuthenticationResponse response)
        {
            return _consumer.ProcessUserAuthorization();
        }
    }
}
