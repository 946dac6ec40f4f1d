using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using Microsoft.Win32;

namespace ConsumerHelpers.TokenManagers
{
    /// <summary>
    /// Keeps the access token and its secret under the Cloud Services key of the current user,
    /// where the sign-on dialog and AuthHelper read them; request tokens live in memory only.
    /// </summary>
    public class RegistryTokenManager : ITokenManager
    {
        private const string CloudRegPath = "Software\\Autodesk\\Fabrication\\Cloud Services";

        private readonly ConcurrentDictionary<string, string> _requestTokens = new ConcurrentDictionary<string, string>();

        public string ConsumerKey { get; set; }
        public string ConsumerSecret { get; set; }

        /// <summary>
        /// Read as AuthHelper.CheckTokenExpired reads it: TokenIssued (UTC) plus TokenExpires
        /// seconds. No token, no expiry or an unreadable issue time reads as expired. Setting it
        /// true drops TokenExpires.
        /// </summary>
        public bool isExpired
        {
            get
            {
                string expiresIn = ReadValue("TokenExpires");
                DateTime issued;
                if (string.IsNullOrEmpty(ReadValue("AccessToken")) || string.IsNullOrEmpty(expiresIn)
                    || !DateTime.TryParse(ReadValue("TokenIssued"), out issued))
                    return true;
                return issued.AddSeconds(Convert.ToDouble(expiresIn)) < DateTime.Now.ToUniversalTime();
            }
            set
            {
                if (value)
                {
                    using (RegistryKey key = Registry.CurrentUser.CreateSubKey(CloudRegPath))
                        key.DeleteValue("TokenExpires", false);
                }
            }
        }

        public string GetToken()
        {
            return ReadValue("AccessToken");
        }

        /// <summary>
        /// The stored secret for the stored access token, else a request token's secret; throws
        /// KeyNotFoundException for any other token.
        /// </summary>
        public string GetTokenSecret(string token)
        {
            if (!string.IsNullOrEmpty(token) && token == ReadValue("AccessToken"))
                return ReadValue("Secret");
            string secret;
            if (token != null && _requestTokens.TryGetValue(token, out secret))
                return secret;
            throw new KeyNotFoundException("Unknown token: " + token);
        }

        public void StoreNewRequestToken(string requestToken, string requestTokenSecret)
        {
            _requestTokens[requestToken] = requestTokenSecret;
        }

        public void ExpireRequestTokenAndStoreNewAccessToken(string consumerKey, string requestToken, string accessToken, string accessTokenSecret)
        {
            string removed;
            _requestTokens.TryRemove(requestToken, out removed);
            insertAuthorisedTokenSecret(accessToken, accessTokenSecret);
        }

        public void insertAuthorisedTokenSecret(string token, string secret)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(CloudRegPath))
            {
                key.SetValue("AccessToken", token, RegistryValueKind.String);
                key.SetValue("Secret", secret, RegistryValueKind.String);
            }
        }

        public void ExpireAccessTokenAndStoreNewAccessToken(string consumerKey, string expiredAccessToken, string accessToken, string accessTokenSecret)
        {
            insertAuthorisedTokenSecret(accessToken, accessTokenSecret);
        }

        private static string ReadValue(string name)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(CloudRegPath))
            {
                object value = key == null ? null : key.GetValue(name);
                return value == null ? string.Empty : value.ToString();
            }
        }
    }
}
