using System;
using ConsumerHelpers.Identity;
using ConsumerHelpers.Models;
using ConsumerHelpers.OpenId.Extensions;
using ConsumerHelpers.TokenManagers;
using ConsumerHelpers.Utils;
using DotNetOpenAuth.Messaging;
using DotNetOpenAuth.OAuth;
using DotNetOpenAuth.OAuth.Messages;
using DotNetOpenAuth.OpenId.RelyingParty;
using System.IO;
using System.Net;
using System.Web;
using ConsumerHelpers.Config;

namespace ConsumerHelpers.Storage
{
    /// <summary>
    /// Fetches shared files and their headers, with or without an OAuth access token.
    /// </summary>
    public class SharedWebConsumer : IdentityOAuthConsumer
    {
        

        /// <summary>
        /// The URL where the consumer sends OAuth messages.
        /// </summary>
        private static readonly string SharedUrl = CloudConfig.AppSetting("RootURL") + CloudConfig.AppSetting("sharedURL");

        /// <summary>
        /// The Consumer Key
        /// </summary>
        private static readonly string ConsumerKey =
                CloudConfig.AppSetting("identityOAuthConsumerKey");

        /// <summary>
        /// The Consumer Secret
        /// </summary>
        private static readonly string ConsumerSecret =
                CloudConfig.AppSetting("identityOAuthConsumerSecret");

        /// <summary>
        /// The token manager type to use
        /// </summary>
        private ITokenManager _tokenManager;

        /// <summary>
        /// The OAuth 1.0A Consumer
        /// </summary>
        private WebConsumer _consumer;        

        /// <summary>
        /// Default Ctor
        /// uses in-memory token manager
        /// </summary>
        public SharedWebConsumer()
        {
            _tokenManager = TokenManagerFactory.GetTokenManager(TokenManagerType.InMemoryTokenManager);
            _tokenManager.ConsumerKey = ConsumerKey;
            _tokenManager.ConsumerSecret = ConsumerSecret;
            _consumer = new WebConsumer(ServiceDescription, _tokenManager);
        }

        /// <summary>
        /// Uses the given token manager
        /// </summary>
        /// <param name="tokenManager"></param>
        public SharedWebConsumer(ITokenManager tokenManager)
        {
            // tokenManager must not be null; its consumer key and secret are overwritten with the
            // values from config.
            _tokenManager = tokenManager;
            _tokenManager.ConsumerKey = ConsumerKey;
            _tokenManager.ConsumerSecret = ConsumerSecret;
            _consumer = new WebConsumer(ServiceDescription, _tokenManager);
        }

        /// <summary>
        /// Blank Request for files to share
        /// HEAD http://localhost/shared/files
        /// </summary>
        /// <param name="hashId">Hash Id</param>
        /// <param name="headers"></param>
        /// <returns></returns>
        /// <exception cref="WebException"></exception>
        public HttpStatusCode HeadFile(string hashId, out WebHeaderCollection headers)
        {
            // Unsigned request; works only for files shared without login.
            if (string.IsNullOrEmpty(hashId))
            {
                throw new ArgumentException("hashId");
            }
            var url = SharedUrl + "/" + hashId;
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "HEAD";
            try
            {
                using (var response = (HttpWebResponse) request.GetResponse())
                {
                    headers = response.Headers;
                    return response.StatusCode;
                }
            }
            catch (System.Net.WebException wex)
            {
                // A 401 becomes a return value with empty headers, so callers can then retry with
                // a token; any other error is thrown again.
                if (wex.Status == WebExceptionStatus.ProtocolError && ((HttpWebResponse)wex.Response).StatusCode == HttpStatusCode.Unauthorized)
                {
                    wex.Response.Close();
                    headers = new WebHeaderCollection();
                    return HttpStatusCode.Unauthorized;
                }                
                throw;
            }
        }

        /// <summary>
        /// Performs an authorized HEAD request.
        /// HEAD http://localhost/shared/files
        /// </summary>
        /// <param name="accessToken">Access Token</param>
        /// <param name="hashId">Hash Id</param>
        /// <param name="headers"></param>
        /// <returns></returns>
        public HttpStatusCode HeadFile(string accessToken, string hashId, out WebHeaderCollection headers)
        {
            if (string.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (string.IsNullOrEmpty(hashId))
            {
                throw new ArgumentException("hashId");
            }
            var url = SharedUrl + "/" + hashId;
            // OAuth data goes in the Authorization header, so the URL is not changed.
            var endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.AuthorizationHeaderRequest | HttpDeliveryMethods.HeadRequest);
            // accessToken must already be known to the token manager so its secret can be found
            // for signing.
            var resp = _consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            headers = resp.Headers; 
            return resp.Status;
        }

        /// <summary>
        /// GET request for file
        /// GET http://localhost/shared/files
        /// </summary>
        /// <param name="accessToken">Access Token</param>
        /// <param name="hashId">Hash Id</param>
        /// <param name="headers"></param>
        /// <returns></returns>
        public byte[] GetFile(string accessToken, string hashId, out WebHeaderCollection headers)
        {
            if (string.IsNullOrEmpty(accessToken))
            {
                throw new ArgumentException("accessToken");
            }
            if (string.IsNullOrEmpty(hashId))
            {
                throw new ArgumentNullException("hashId");
            }
            var url = SharedUrl + "/" + hashId;

            var endpoint = new MessageReceivingEndpoint(url, HttpDeliveryMethods.GetRequest | HttpDeliveryMethods.AuthorizationHeaderRequest);
            var resp = _consumer.PrepareAuthorizedRequestAndSend(endpoint, accessToken);
            headers = resp.Headers;
            // The whole file is read into memory.
            return RestClientHelper.ReadResponseStream(resp.ResponseStream);
        }

        /// <summary>
        /// GET request for file
        /// GET http://localhost/shared/files
        /// </summary>
        /// <param name="hashId">Hash Id</param>
        /// <param name="headers"></param>
        /// <returns></returns>
        public byte[] GetFile(string hashId, out WebHeaderCollection headers)
        {
            if (string.IsNullOrEmpty(hashId))
            {
                throw new ArgumentNullException("hashId");
            }
            var url = SharedUrl + "/" + hashId;
            
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "GET";
            // Unlike the unsigned HeadFile, a 401 here comes back as a WebException.
            using (var resp = (HttpWebResponse)request.GetResponse())
            {
                headers = resp.Headers;
                return RestClientHelper.ReadResponseStream(resp.GetResponseStream());
            }
        }        

        /// <summary>
        /// Handles the response that is sent back when your token is approved.
        /// </summary>
        /// <param name="response"></param>
        /// <returns></returns>
        public AuthorizedTokenResponse ProcessUserAuthorization(IAuthenticationResponse response)
        {
            // The response argument is not used; the consumer reads the current HTTP request
            // itself.
            return _consumer.ProcessUserAuthorization();
        }
    }
}
