/*
 * Builds and sends signed OAuth 1.0 GET requests that use a session handle to refresh or revoke an
 * access token, and parses form-encoded response bodies. Both request methods put
 * oauth_session_handle in the access URI's query and have OAuthUtil sign it with HMAC-SHA1 using
 * the consumer and token secrets. They then append the signature to the normalized parameters that
 * OAuthUtil returns. RefreshTokenRequest only returns that URI; RevokeTokenRequest sends it.
 */
using System;
using System.Text;
using System.Net;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Collections.Specialized;
using System.Web;

namespace ConsumerHelpers.Utils {
    public class OAuthRequestHelper {
        public static Uri RefreshTokenRequest(String consumerKey, String consumerSecret, String sessionHandle, String expiredAccessToken, String tokenSecret, String accessUri) {
            string version = "1.0";
            string normalizedRequestParams;
            string normalizedUrl;
            string httpMethod = "GET";
            string postData = string.Empty;

            string timeStamp = OAuthUtil.GenerateTimeStamp();
            string nonce = OAuthUtil.GenerateNonce();

             Uri reqUri = new Uri(accessUri + "?oauth_session_handle=" + sessionHandle);
 
            var signature = OAuthUtil.GenerateSignature(
                                reqUri,
                                consumerKey,
                                consumerSecret,
                                expiredAccessToken,
                                tokenSecret,
                                httpMethod,
                                timeStamp,
                                nonce,
                                OAuthUtil.SignatureTypes.HMACSHA1,
                                version,
                                postData,
                                out  normalizedUrl,
                                out   normalizedRequestParams);
            // The returned query is the normalizedRequestParams string from OAuthUtil followed by
            // oauth_signature; reqUri serves only as input to the signature.
            return new Uri(accessUri + "?" + normalizedRequestParams + "&oauth_signature=" + UrlUtils.UrlEncode(signature));
        }

        /// <summary>
        /// Returns true only when GetResponse completes without throwing, and the response body is
        /// ignored. Any exception yields false, including the WebException HttpWebRequest raises
        /// for an error status, a malformed URI or a signing failure.
        /// </summary>
        public static Boolean RevokeTokenRequest(String consumerKey, String consumerSecret , String sessionHandle, String expiredAccessToken, String tokenSecret, String accessUri)            {
            bool revokeSuccess = false;

            string version = "1.0";
            string normalizedRequestParams;
            string normalizedUrl;
            string httpMethod = "GET";
            string postData = String.Empty;

            Uri webUri = null;
            try {  
            string timeStamp = OAuthUtil.GenerateTimeStamp();
            string nonce = OAuthUtil.GenerateNonce();

             Uri reqUri = new Uri(accessUri + "?oauth_session_handle=" + UrlUtils.UrlEncode(sessionHandle));
            
            // Here the session handle is URL-encoded before signing, and the signature is encoded
            // at this point, so it goes into webUri as is.
            var signature = UrlUtils.UrlEncode(OAuthUtil.GenerateSignature(
                                reqUri,
                                consumerKey,
                                consumerSecret,
                                expiredAccessToken,
                                tokenSecret,
                                httpMethod,
                                timeStamp,
                                nonce,
                                OAuthUtil.SignatureTypes.HMACSHA1,
                                version,
                                postData,
                                out  normalizedUrl,
                                out   normalizedRequestParams));
            webUri = new Uri(accessUri + "?" + normalizedRequestParams + "&oauth_signature=" + signature);
            HttpWebRequest webRequest = (HttpWebRequest)HttpWebRequest.Create(webUri);
            webRequest.Method = httpMethod;

 
                // Closes the response at once to free the connection, since only success matters.
                webRequest.GetResponse().Close();

                revokeSuccess = true;
            }
            catch (Exception ex)
                {  
                revokeSuccess = false;
                }

            return revokeSuccess;
            }

        /// <summary>
        /// Splits on '&amp;' and then on '='. Pairs without exactly one '=' are dropped, such as
        /// "flag" or "a=b=c", and values are URL-decoded while names are not. For example,
        /// "oauth_token=abc&amp;oauth_expires_in=3600" gives two entries, the keys OAuthSession's
        /// collection constructor reads. A repeated name is added twice, and Get then returns its
        /// values joined by commas.
        /// </summary>
        public static NameValueCollection  GetCollectionFromBody(String body)
        {
            NameValueCollection extraParams = new NameValueCollection();
            var parameters = body.Split(new[] { '&' });
            foreach (var parameter in parameters) {
                var parts = parameter.Split(new[] { '=' });
                if (parts.Length == 2) {
                    extraParams.Add(parts[0], HttpUtility.UrlDecode(parts[1]));
                }
            }
            return extraParams;
        }

        /// <summary>
        /// Reads the stream in 8192-byte chunks until Read returns 0 and decodes each chunk as
        /// ASCII, so bytes above 127 become '?'. The stream is closed in finally even when a read
        /// throws.
        /// </summary>
        private static string GetResponse(HttpWebRequest webrequest) 
           {

               StringBuilder results = new StringBuilder();

               byte[] responseData = new byte[8192];
               Stream responseStream = webrequest.GetResponse().GetResponseStream();

               try {
                   // Continue reading data until responseStream.Read is equal to 0
                   string tempString = null;
                   int count = 0;

                   do {
                       count = responseStream.Read(responseData, 0, responseData.Length);

                       // This means we are still reading
                       if (count != 0) {
                           tempString = Encoding.ASCII.GetString(responseData, 0, count);
                           results.Append(tempString);
                       }
                   } while (count > 0);
                
               } finally {
                   // Close of the Stream object
                   responseStream.Close();
               }
               return results.ToString();
           }
    

    }
}
