/*
 * Holds the outcome of an OAuth access-token exchange: an access token, a session-handle token
 * used to refresh it, and the user's name and GUID. It can be built from a DotNetOpenAuth token
 * response or from a name/value collection such as OAuthRequestHelper.GetCollectionFromBody
 * returns. Both constructors read the same keys, and each expiry value becomes an OAuthToken
 * lifetime in seconds.
 */
using System;
using System.Collections.Specialized;
using System.Security.Cryptography;
using ConsumerHelpers.Utils;

using DotNetOpenAuth.OAuth.Messages;

namespace ConsumerHelpers.Models
{
    /// <summary>
    /// Serializable, as is OAuthToken, so the whole session graph can be serialized together.
    /// </summary>
    [Serializable]
    public class OAuthSession
    {
        public OAuthToken RefreshToken { get; set; }
        public OAuthToken AccessToken { get; set; }
        public string UserName { get; private set; }
        public string UserGuid { get; private set; }

        public OAuthSession(AuthorizedTokenResponse oauthAccessToken)
        {
            AccessToken = new OAuthToken(
                oauthAccessToken.AccessToken,
                Convert.ToInt64(oauthAccessToken.ExtraData["oauth_expires_in"]));
            RefreshToken = new OAuthToken(
                oauthAccessToken.ExtraData["oauth_session_handle"],
                Convert.ToInt64(oauthAccessToken.ExtraData["oauth_authorization_expires_in"]));
            UserName = oauthAccessToken.ExtraData[XAuthUtil.XAuthUserNameKey];
            UserGuid = oauthAccessToken.ExtraData[XAuthUtil.XAuthUserGuidKey];
        }

        public OAuthSession(NameValueCollection nv)
        {
            string oauth_token = nv.Get("oauth_token");
            string oauth_expires_in = nv.Get("oauth_expires_in");
            string oauth_session_handle = nv.Get("oauth_session_handle");
            string oauth_authorization_expires_in = nv.Get("oauth_authorization_expires_in");
            // A missing key gives null here, and Convert.ToInt64(null) yields 0, so such a token
            // counts as expired as soon as any time has passed; a non-numeric value throws
            // FormatException.
            AccessToken = new OAuthToken(
                oauth_token,
                Convert.ToInt64(oauth_expires_in));
            RefreshToken = new OAuthToken(
                oauth_session_handle,
                Convert.ToInt64(oauth_authorization_expires_in));
            UserName = nv.Get(XAuthUtil.XAuthUserNameKey);
            UserGuid = nv.Get(XAuthUtil.XAuthUserGuidKey);
        }
    }
}
