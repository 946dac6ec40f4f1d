/*
 * Keeps every known token with its secret in one concurrent dictionary and tracks the current
 * access token in a separate field. Storing an access token updates that field and clears
 * isExpired; replacing a token removes the old entry first. Nothing survives the object.
 */
using System.Collections.Concurrent;

namespace ConsumerHelpers.TokenManagers
{
    /// <summary>
    /// Keeps request and access tokens with their secrets in memory, for the life of this object.
    /// </summary>
    public class InMemoryTokenManager : ITokenManager
    {
        private readonly ConcurrentDictionary<string, string> _tokensAndSecrets = new ConcurrentDictionary<string, string>();
        /// <summary>
        /// Starts empty, not null, so GetToken returns "" before any access token is stored.
        /// </summary>
        private string _accessToken = string.Empty;

        public InMemoryTokenManager()
        {
            isExpired = true;
        }

        public string ConsumerKey { get; set; }
        public string ConsumerSecret { get; set; }

        /// <summary>
        /// True until an access token is stored.
        /// </summary>
        public bool isExpired { get; set; }

        public string GetToken()
        {
            return _accessToken;
        }

        /// <summary>
        /// Throws KeyNotFoundException for a token this manager was never given.
        /// </summary>
        public string GetTokenSecret(string token)
        {
            // The dictionary indexer throws for an unknown key.
            return _tokensAndSecrets[token];
        }

        public void StoreNewRequestToken(string requestToken, string requestTokenSecret)
        {
            _tokensAndSecrets[requestToken] = requestTokenSecret;
        }

        public void ExpireRequestTokenAndStoreNewAccessToken(string consumerKey, string requestToken, string accessToken, string accessTokenSecret)
        {
            string removed;
            // TryRemove does nothing when the request token is absent.
            _tokensAndSecrets.TryRemove(requestToken, out removed);
            insertAuthorisedTokenSecret(accessToken, accessTokenSecret);
        }

        public void insertAuthorisedTokenSecret(string token, string secret)
        {
            _tokensAndSecrets[token] = secret;
            _accessToken = token;
            // Expiry is not time based; it stays false until a caller sets isExpired to true.
            isExpired = false;
        }

        public void ExpireAccessTokenAndStoreNewAccessToken(string consumerKey, string expiredAccessToken, string accessToken, string accessTokenSecret)
        {
            string removed;
            _tokensAndSecrets.TryRemove(expiredAccessToken, out removed);
            insertAuthorisedTokenSecret(accessToken, accessTokenSecret);
        }
    }
}
