/*
 * Pairs a token string with a lifetime in seconds and the local time it was created, so IsExpired
 * can tell when that lifetime has run out.
 */
using System;

namespace ConsumerHelpers.Models
{
    [Serializable]
    public class OAuthToken
    {
        public string Token { get; set; }
        public long Expiration { get; set; }
        public DateTime TokenObtained { get; set; }

        public OAuthToken(string token, long expiration)
        {
            Token = token;
            Expiration = expiration;
            TokenObtained = DateTime.Now;
        }

        /// <summary>
        /// Example: a token obtained at 10:00:00 with Expiration 3600 stays unexpired up to
        /// 11:00:00 and reports expired only strictly after it.
        /// </summary>
        public bool IsExpired()
        {
            DateTime now = DateTime.Now;
            DateTime tokenExpired = TokenObtained.AddSeconds(Expiration);
            if (tokenExpired < now) {
                return true;
            }
            return false;
        }
    }
}
