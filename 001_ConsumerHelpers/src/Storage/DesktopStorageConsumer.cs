using System;
using System.Collections.Generic;
using ConsumerHelpers.Identity;
using ConsumerHelpers.TokenManagers;
using DotNetOpenAuth.Messaging;
using DotNetOpenAuth.OAuth;
using DotNetOpenAuth.OAuth.ChannelElements;
using DotNetOpenAuth.OAuth.Messages;

namespace ConsumerHelpers.Storage
{
    /// <summary>
    /// OAuth flow for desktop apps, with tokens kept by the registry token manager.
    /// </summary>
    public class DesktopStorageConsumer : IdentityOAuthConsumer
    {
        /// <summary>
        /// The OAuth Desktop Consumer needed for desktop type applications
        /// </summary>
        private readonly DesktopConsumer _consumer;

        /// <summary>
        /// The OAuth Token Manager
        /// </summary>
        private readonly ITokenManager _tokenManager;

        /// <summary>
        /// Returns the Consumer for the "magic" contained within OAuth
        /// </summary>
        public DesktopConsumer Consumer
        {
            get { return _consumer; }
        }

        public string ServiceId { get; set; }
        public string UserId { get; set; }
        public bool isTokenExpired { get; set; }

        /// <summary>
        /// Constructor that sets up our token manager and desktop consumer
        /// </summary>
        /// <param name="consumerKey"></param>
        /// <param name="consumerSecret"></param>
        public DesktopStorageConsumer(string consumerKey, string consumerSecret)
        {
            // Only null is rejected; an empty key or secret is accepted.
            if (consumerKey == null)
                throw new ArgumentException("consumerKey");

            if (consumerSecret == null)
                throw new ArgumentException("consumerSecret");

            _tokenManager = TokenManagerFactory.GetTokenManager(TokenManagerType.RegistryTokenManager);
            _tokenManager.ConsumerKey = consumerKey;
            _tokenManager.ConsumerSecret = consumerSecret;
            
            // isTokenExpired is set only here, from the token manager's state when this object is
            // built.
            if(_tokenManager.isExpired)
                isTokenExpired = true;
            
            _consumer = new DesktopConsumer(ServiceDescription, _tokenManager);
        }
        
        /// <summary>
        /// Requests user authorization
        /// </summary>
        /// <param name="requestParams"></param>
        /// <param name="requestToken"> </param>
        /// <returns></returns>
        public Uri RequestUserAuthorization(Dictionary<string, string> requestParams, out string requestToken)
        {
            if (Consumer == null)
            {
                throw new NullReferenceException("ConsumerType must be set.");
            }
                    
           
            // The request token comes back through requestToken and must be passed to
            // ProcessUserAuthorization with the verifier after the user approves.
            return Consumer.RequestUserAuthorization(requestParams, null, out requestToken);
        }

        /// <summary>
        /// Process user authentication after receiving a user token.
        /// </summary>
        /// <param name="requestToken"> </param>
        /// <param name="verifier"> </param>
        /// <returns></returns>
        public AuthorizedTokenResponse ProcessUserAuthorization(string requestToken, string verifier)
        {
            if (Consumer == null)
            {
                throw new NullReferenceException("ConsumerType must be set.");
            }

            return Consumer.ProcessUserAuthorization(requestToken, verifier);
        }

        /// <summary>
        /// Returns the token secret
        /// </summary>
        /// <returns></returns>
        public string getTokenSecret(string accessToken)
        {
            // Looks up the secret for the given token in the registry token manager.
            return _tokenManager.GetTokenSecret(accessToken);
        }

        /// <summary>
        /// Returns the acccess token
        /// </summary>
        /// <returns></returns>
        public string getToken()
        {
            return _tokenManager.GetToken();
        }
    }
}
