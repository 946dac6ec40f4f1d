/*
 * Performs an xAuth exchange, which trades a username and password for an OAuth access token and
 * secret. makeXAuthRequest puts the credentials and client_auth mode into the query, signs a GET
 * request with HMAC-SHA1 through OAuthUtil, and sends it. GetResponse reads the whole reply body.
 * The token and secret are then cut out of that form-encoded body.
 */
using System;
using System.Linq;
using System.Text;
using System.Net;
using System.Web;
using System.Web.Security;
using System.Net.Security;

namespace ConsumerHelpers.Utils
{
	/// <summary>
    /// The following is Implementation of Twitter's XAuth.  Set to handle multiple services.
	/// </summary>
	public class XAuthUtil
	{
		/// <summary>
		/// Returns false on a WebException, leaving both outputs as empty strings. Other exceptions
		/// propagate, such as one from Substring when the expected markers are missing.
		/// </summary>
		public static bool makeXAuthRequest(string consumerKey, string consumerSecret, string username, string password, string accessUri, out string accessToken, out string tokenSecret)
		{
			accessToken = "";
			tokenSecret = "";
			bool success = false;
			string version = "1.0";
			string normalizedUri, normalizedRequestParams;
			string httpMethod = "GET";
			try
			{
				string timestamp = OAuthUtil.GenerateTimeStamp();
				string nonce = OAuthUtil.GenerateNonce();

				// Null credentials become empty strings, so the three x_auth parameters are always
				// present and are covered by the signature.
				Uri requestUri = new Uri(accessUri + "?x_auth_username=" + Uri.EscapeDataString(username ?? "") + "&x_auth_password=" + Uri.EscapeDataString(password ?? "") +"&x_auth_mode=client_auth");

				string signature = OAuthUtil.GenerateSignature(
					requestUri,
					consumerKey,
					consumerSecret,
					null, //callback
					"",   //verifier
					httpMethod,
					timestamp,
					nonce,
					OAuthUtil.SignatureTypes.HMACSHA1,
					version,
					null, //token
					out normalizedUri,
					out normalizedRequestParams);

			  	signature = HttpUtility.UrlEncode(signature);
				
				// The query reuses the normalized parameter string returned by GenerateSignature,
				// so the parameters sent are exactly those signed.
				string uri = accessUri + "?" + normalizedRequestParams + "&oauth_signature=" + signature;
				Uri url = new Uri(uri);
				HttpWebRequest webrequest = (HttpWebRequest)HttpWebRequest.Create(url);
				webrequest.Method = httpMethod;
				
				string responseBody = GetResponse( webrequest );
								
                // Assumes the body begins with "oauth_token=". For
                // "oauth_token=abc&oauth_token_secret=xyz&user_id=1", sec_indx is 15 and token_len
                // is 12, giving the token "abc"; the secret starts at 35 and runs to the next '&',
                // giving "xyz".
                int sec_indx = responseBody.IndexOf("&oauth_token_secret=");
                int token_len = ("oauth_token=").Length;
                int secret_startIndex = sec_indx + ("&oauth_token_secret=").Length;
                int secret_endIndex = responseBody.IndexOf('&', secret_startIndex);
                // With no later '&', the secret runs to the end of the body.
                if (secret_endIndex == -1) { secret_endIndex = responseBody.Length; }
                
				accessToken = responseBody.Substring(token_len, sec_indx - token_len);
				tokenSecret = responseBody.Substring(secret_startIndex, secret_endIndex - secret_startIndex);
				
                success = true;
			}
			catch (WebException )
			{
				success = false;
			}
			return success;
		}

		
		private static string GetResponse(HttpWebRequest webrequest)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder ();
			System.IO.Stream responseStream = webrequest.GetResponse ().GetResponseStream ();
			try{
				byte[] buff = new byte[8192];
				string buffTranslated = null;
				int count = 0;
				// Reads 8192-byte chunks until Read returns 0, decoding each chunk as ASCII.
				do{
					count = responseStream.Read (buff,0,buff.Length);
					// read as many bytes as we have to..
					if (count != 0){
						buffTranslated = System.Text.Encoding.ASCII.GetString(buff, 0, count);
						builder.Append(buffTranslated); //append to the builder
					}
				}while (count > 0); //continue reading as long as data is streaming
			}finally{
				responseStream.Close (); //need to close the buffer or it WILL NOT CLOSE
			}

			return builder.ToString ();
		}

        public static string XAuthUserNameKey = "x_oauth_user_name";
		public static string XAuthUserGuidKey = "x_oauth_user_guid";
		public static string XScopeKey = "x_scope";
	}
}
