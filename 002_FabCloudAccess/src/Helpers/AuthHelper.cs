/*
 * Bridges a COM host to an OAuth-secured cloud identity service. It reads connection settings
 * once, shows WinForms sign-on and service-picker dialogs parented to a native window handle, and
 * keeps the signed-in user's token, secret, session handle and expiry times in one registry key.
 * Initialise must run first, because LogOut, IsLoginComplete and the sign-on dialogs use the
 * storage consumer it creates. Every web call follows one pattern: build the URL from a config
 * setting, sign it with OAuthUtil using the consumer key and secret plus the stored token and
 * secret, send it with RestServiceCaller, and act only on HTTP 200. Expiry checks add the stored
 * lifetime in seconds to the stored issue time and compare the result with the current UTC time.
 * Contract entitlements are cached in a field until fetched again, and searched by the part of
 * each service name after its last colon.
 */
using NorleZa.JALRANIXHelpers;
using ConsumerHelpers.Config;
using ConsumerHelpers.Models;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Utils;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Net;
using System.Net.Http;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace FabCloudAccess.Helpers
{
    /// <summary>
    /// AutoDual generates a dual class interface, so COM clients can call the public members by
    /// early or late binding. The fixed Guid gives the class a stable COM identity, and members
    /// marked ComVisible(false) are left out of that interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("A91C98E3-DDA4-4F07-9B61-2BB14B85486A")]
    [ComVisible(true)]
    public class AuthHelper
    {
        #region "Fields"
        /// <summary>
        /// Read from the identityOAuthConsumerKey setting in Initialise and handed to the storage
        /// consumer; the web calls below read the setting again rather than this field.
        /// </summary>
        private string _consumerKey;
        /// <summary>
        /// Read from the identityOAuthConsumerSecret setting in Initialise and passed only to the
        /// storage consumer.
        /// </summary>
        private string _consumerSecret;
        /// <summary>
        /// Created only by Initialise. LogOut and IsLoginComplete write its isTokenExpired flag,
        /// and each sign-on dialog receives it, so those calls need Initialise to have run first.
        /// </summary>
        private DesktopStorageConsumer _storageConsumer;
        /// <summary>
        /// The last sign-on dialog shown. It is kept after it closes so IsLoginComplete can read
        /// its IsLoggedIn result, and it is disposed when the next one is opened.
        /// </summary>
        private Dialogs.frmSignOn _wndSignOn;
        /// <summary>
        /// The last cloud services dialog. It is kept so GetCloudServicesExitCode can read its exit
        /// code and selected job after ShowDialog returns.
        /// </summary>
        private Dialogs.frmClientServices _wndCloudServices;
        /// <summary>
        /// Lets Initialise run its body only once per instance; later calls with another path are
        /// ignored.
        /// </summary>
        private bool _initialised = false;
        /// <summary>
        /// Cached contract entitlements. Null means they have not been fetched yet or the last
        /// fetch failed, and in either case FindServiceEntitlement fetches them again.
        /// </summary>
        private CloudContracts _cloudContracts = null;
        #endregion

        #region "Constructor"
        /// <summary>
        /// Constructor. The connection settings are read by Initialise.
        /// </summary>
        public AuthHelper()
        {
            _initialised = false;
        }
        #endregion

        #region "General Function"

        /// <summary>
        ///     Global Initialise
        /// </summary>
        /// <param name="configPath">Path of the cloud configuration</param>
        public void Initialise([MarshalAs(UnmanagedType.LPWStr)] string configPath)
        {
            if(!_initialised)
            {
                _initialised = true;
                // The config path is assigned before any setting is read in this method.
                CloudConfigHelper.configPath = configPath;
                _consumerKey = CloudConfig.AppSetting("identityOAuthConsumerKey");
                _consumerSecret = CloudConfig.AppSetting("identityOAuthConsumerSecret");

                // The storage consumer is built from the key and secret just read, then given the
                // serviceId setting and the fixed user id "@me".
                _storageConsumer = new DesktopStorageConsumer(_consumerKey, _consumerSecret);
                _storageConsumer.ServiceId = CloudConfig.AppSetting("serviceId");
                _storageConsumer.UserId = "@me";
            }
        }

        public string GetCurrentLoggedInUser()
        {
            string userName = RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                       "UserName");
            return userName;
        }

        /// <summary>
        /// The GUID read here keys the entitlement URLs. IsUserAuthorisedForService,
        /// GetContractEntitlements and GetUserEntitlements send no request when it is null or
        /// empty.
        /// </summary>
        public string GetCurrentLoggedInUserId()
        {
            string userGuid = RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                       "UserGUID");
            return userGuid;
        }

        /// <summary>
        ///     Remove user credentials
        /// </summary>
        /// <returns>If the Log out was successful</returns>
        public bool LogOut()
        {
            // Clears the registry key that holds the token, secret, session handle, expiry and
            // user values. The storage consumer is marked expired only if that succeeds, and it
            // must already have been created by Initialise.
            bool v_isLoggedOut = RegistryTokenMangerHelper.ClearRegKeys("Software\\Autodesk\\Fabrication\\Cloud Services");
            if(v_isLoggedOut)
            {
                _storageConsumer.isTokenExpired = true;
            }
            return v_isLoggedOut;
        }

        /// <summary>
        ///     Is Login Complete
        /// </summary>
        /// <returns>If the Log in was successful</returns>
        public bool IsLoginComplete()
        {
            // Returns false when no sign-on dialog has been shown yet. After a successful sign-on
            // it also clears the consumer's expired flag that LogOut sets.
            bool v_isLoggedIn = false;
            if(_wndSignOn != null)
            {
                v_isLoggedIn = _wndSignOn.IsLoggedIn;
                if(v_isLoggedIn)
                {
                    _storageConsumer.isTokenExpired = false;
                }
            }
            return v_isLoggedIn;
        }
        #endregion

        #region "Register dialog With parent"
        /// <summary>
        ///     Show Login dialog
        /// </summary>
        /// <param name="parent">Parent hwnd of AcmeExplorer</param>
        [STAThread]
        public void ShowLoginDialog(long parent)
        {
            // Any previous sign-on form is disposed before a new one replaces it, because
            // ShowDialog does not dispose a form when it closes.
            if(_wndSignOn != null)
            {
                _wndSignOn.Dispose();
            }

            _wndSignOn = new Dialogs.frmSignOn(_storageConsumer);
            // The native handle, passed as a long, is wrapped as an IWin32Window so the dialog is
            // owned by, and modal to, the host window.
            ParentWrapper parentWrapper = new ParentWrapper(parent);
            _wndSignOn.ShowDialog(parentWrapper);

        }

        /// <summary>
        ///     Show Login dialog
        /// </summary>
        [STAThread]
        [ComVisible(false)]
        public void ShowLoginDialog()
        {
            if(_wndSignOn != null)
            {
                _wndSignOn.Dispose();
            }

            _wndSignOn = new Dialogs.frmSignOn(_storageConsumer);
            // With no owner given, ShowDialog uses the currently active window, if any, as the
            // owner.
            _wndSignOn.ShowDialog();

        }

        /// <summary>
        ///     User needs to choose service?
        /// </summary>
        /// <param name="processName">Process</param>
        /// <param name="jobId">JobId</param>
        /// <param name="jobName">JobName</param>
        [STAThread]
        public void ShowCloudServicesDialog(long parent, [MarshalAs(UnmanagedType.LPWStr)]string processName, [MarshalAs(UnmanagedType.LPWStr)]string jobId, [MarshalAs(UnmanagedType.LPWStr)]string jobName)
        {
            if(_wndCloudServices != null)
            {
                _wndCloudServices.Dispose();
            }

            // Follows the same reuse rule as the sign-on dialog: the previous services form is
            // disposed and replaced, and the new one starts from the given job id and job name.
            _wndCloudServices = new Dialogs.frmClientServices(jobId, jobName);

            ParentWrapper parentWrapper = new ParentWrapper(parent);
            _wndCloudServices.ShowDialog(parentWrapper);

        }

        /// <summary>
        ///     User needs to choose service?
        /// </summary>
        /// <param name="jobId">JobId</param>
        /// <param name="jobName">JobName</param>
        [ComVisible(false)]
        [STAThread]
        public void ShowCloudServicesDialog(string jobId, string jobName)
        {
            if(_wndCloudServices != null)
            {
                _wndCloudServices.Dispose();
            }

            _wndCloudServices = new Dialogs.frmClientServices(jobId, jobName);

            _wndCloudServices.ShowDialog();

        }

        /// <summary>
        ///     Get exit code from cloud services dialog
        /// </summary>
        /// <returns>Exit code of the cloud services dialog</returns>
        public int GetCloudServicesExitCode(out string selectedId)
        {
            // Returns 0 and an empty id when no services dialog has been shown. selectedId also
            // stays empty when the dialog's SelectedJobId is null or empty, so callers never
            // receive null.
            int exitCode = 0;
            selectedId = string.Empty;
            if(_wndCloudServices != null)
            {
                // The dialog's ExitCode is returned as its numeric value, so COM callers receive a
                // plain int.
                exitCode = (int)_wndCloudServices.ExitCode;
                if(!string.IsNullOrEmpty(_wndCloudServices.SelectedJobId))
                {
                    selectedId = _wndCloudServices.SelectedJobId;
                }
            }
            return exitCode;
        }
        #endregion
        #region "Access Token Lifecycle"

        /// <summary>
        ///     Simple public call to CheckTokenExpired.
        /// </summary>
        /// <returns>If the Token has expired</returns>
        public bool IsTokenExpired()
        {
            // COM-visible wrapper, needed because CheckTokenExpired itself is hidden from COM.
            return CheckTokenExpired();
        }

        /// <summary>
        ///     Check if authentication token has expired or not
        /// </summary>
        /// <returns>If the Token has expired</returns>
        [ComVisible(false)]
        public bool CheckTokenExpired()
        {
            // A missing TokenExpires value counts as expired. Otherwise expiry is TokenIssued plus
            // TokenExpires seconds: issued at 10:00 with 3600 gives 11:00, so the result is false
            // at 10:30 and true at 11:01.
            bool isTokenExpired = false;


            string expiresIn = RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                        "TokenExpires");

            if(!string.IsNullOrEmpty(expiresIn))
            {
                string timeIssued = RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                             "TokenIssued");
                Double expiresInTotal = Convert.ToDouble(expiresIn);
                // RefreshToken writes TokenIssued as a UTC time in text form, which is why it is
                // compared against UTC now. A missing or unparsable TokenIssued makes Parse throw
                // here.
                DateTime dtIssued = DateTime.Parse(timeIssued);
                DateTime dtExpires = dtIssued.AddSeconds(expiresInTotal);
                DateTime now = DateTime.Now.ToUniversalTime();
                // The comparison is strict, so at the exact expiry instant the token still counts
                // as valid.
                if(dtExpires < now)
                {
                    isTokenExpired = true;
                }
            }
            //no expires field, assume token has expired.
            else
            {
                isTokenExpired = true;
            }

            return isTokenExpired;
        }

        /// <summary>
        /// Returns the seconds left before the stored token expires, computed the same way as
        /// CheckTokenExpired.
        /// </summary>
        public long GetTimeTillExpiry()
        {
            // Returns 0 unless both registry values are present. It also returns 0 once the expiry
            // time has passed.
            string expiresIn = RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                        "TokenExpires");
            string timeIssued = RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                         "TokenIssued");
            long expireSeconds = 0;

            if(!string.IsNullOrEmpty(expiresIn) && !string.IsNullOrEmpty(timeIssued))
            {
                Double expiresInTotal = Convert.ToDouble(expiresIn);
                DateTime dtIssued = DateTime.Parse(timeIssued);
                DateTime dtExpires = dtIssued.AddSeconds(expiresInTotal);
                DateTime now = DateTime.Now.ToUniversalTime();
                if(dtExpires > now)
                {
                    TimeSpan diff = dtExpires.Subtract(now);
                    // Example: issued at 10:00 with a lifetime of 3600 and now at 10:30:15.8 gives
                    // 1784.2 seconds, which the cast truncates to 1784.
                    expireSeconds = (long)diff.TotalSeconds;
                }
            }

            return expireSeconds;
        }

        /// <summary>
        /// Exchanges the stored session handle for a new access token and rewrites the registry
        /// from the reply. Returns true only when the reply is 200 and the registry has been
        /// cleared and rewritten.
        /// </summary>
        public bool RefreshToken()
        {
            OAuthSession oauthSession = null;
            bool canRefresh = false;
            string tokenSecret = string.Empty;
            string oauthHeader = string.Empty;

            //Get url to refresh the token.
            Uri url = new Uri(CloudConfig.AppSetting("identityOAuthAccessTokenURL"));

            // The request body carries the stored session handle. The same string is passed to
            // GetOAuthHeader, so the signature is built with the POST parameters.
            string postData = "oauth_session_handle=" +
                              RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                       "SessionHandle");

            //call to generate oauth header
            //Getting Oauth header with POST parameters.
            oauthHeader = OAuthUtil.GetOAuthHeader(url,
                                                   CloudConfig.AppSetting("identityOAuthConsumerKey"),
                                                   CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                                                   RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                            "AccessToken"),
                                                   RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                            "Secret"),
                                                   "POST",
                                                   postData);


            //Create http caller
            NorleZa.WSHelpers.RestServiceCaller client = new NorleZa.WSHelpers.RestServiceCaller();
            // The header is added before the empty check. When it is empty, no request is sent and
            // false is returned.
            client.Headers.Add("Authorization", oauthHeader);
            //Validate we have headers
            if(!string.IsNullOrEmpty(oauthHeader))
            {
                HttpStatusCode tokenResults;

                // Post fills tokenResults with the HTTP status. On a 200 the old registry values
                // are cleared, and because && short-circuits this happens only after success. If
                // clearing fails, nothing is written and the method returns false.
                string strJSONToken = client.Post(url.ToString(), postData, "json", out tokenResults);
                //Check call succeeded. Exceptions being thrown will crash Acme...
                if(tokenResults == HttpStatusCode.OK && RegistryTokenMangerHelper.ClearRegKeys("Software\\Autodesk\\Fabrication\\Cloud Services"))
                {

                    // The reply body is turned into name/value pairs. OAuthSession builds the
                    // access token, refresh token, user details and expiry from them, while the
                    // token secret is taken directly from the oauth_token_secret entry.
                    NameValueCollection parameters =
                        OAuthRequestHelper.GetCollectionFromBody(strJSONToken);

                    tokenSecret = parameters.Get("oauth_token_secret");

                    oauthSession = new OAuthSession(parameters);

                    //Update registry
                    RegistryTokenMangerHelper.UpdateRegKey("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                           "AccessToken",
                                                           oauthSession.AccessToken.Token);
                    RegistryTokenMangerHelper.UpdateRegKey("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                           "Secret",
                                                           tokenSecret);

                    // The user name and GUID are written back too, since the clear above removed
                    // them; GetCurrentLoggedInUser and GetCurrentLoggedInUserId read these values.
                    RegistryTokenMangerHelper.UpdateRegKey("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                           "UserName",
                                                           oauthSession.UserName);
                    RegistryTokenMangerHelper.UpdateRegKey("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                           "UserGUID",
                                                           oauthSession.UserGuid);
                    // The new refresh token becomes the SessionHandle that the next RefreshToken
                    // or InvalidateToken call posts.
                    RegistryTokenMangerHelper.UpdateRegKey("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                           "SessionHandle",
                                                           oauthSession.RefreshToken.Token);

                    RegistryTokenMangerHelper.UpdateRegKey("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                           "TokenExpires",
                                                           oauthSession.AccessToken.Expiration.ToString());

                    RegistryTokenMangerHelper.UpdateRegKey("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                           "TokenIssued",
                                                           oauthSession.AccessToken.TokenObtained.ToUniversalTime().ToString());
                    // Set only after all seven values have been written.
                    canRefresh = true;

                }
            }

            return canRefresh;
        }

        /// <summary>
        ///     Revoke Token
        /// </summary>
        /// <returns>Invalidate Token call was successful</returns>
        public bool InvalidateToken()
        {
            // Sends the same signed POST as RefreshToken, but to the invalidate URL. Only the 200
            // status matters: the reply body is discarded and the registry is left unchanged.
            bool tokenInvalidated = false;
            string oauthHeader = string.Empty;

            //Get url to invalidate the token.
            Uri url = new Uri(CloudConfig.AppSetting("identityOAuthInvalidateTokenURL"));

            //Refresh variables are the same as OAuth, except with the session handle key!
            string postData = "oauth_session_handle=" +
                              RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                       "SessionHandle");

            //call to generate oauth header
            //Getting Oauth header with POST parameters.
            oauthHeader = OAuthUtil.GetOAuthHeader(url,
                                                   CloudConfig.AppSetting("identityOAuthConsumerKey"),
                                                   CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                                                   RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                            "AccessToken"),
                                                   RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                            "Secret"),
                                                   "POST", postData);


            //Create http caller
            NorleZa.WSHelpers.RestServiceCaller client = new NorleZa.WSHelpers.RestServiceCaller();
            client.Headers.Add("Authorization", oauthHeader);
            //Validate we have headers
            if(!string.IsNullOrEmpty(oauthHeader))
            {
                HttpStatusCode tokenResults;

                client.Post(url.ToString(), postData, "json", out tokenResults);
                //Check call succeeded. Exceptions being thrown will crash Acme...
                if(tokenResults == HttpStatusCode.OK)
                {
                    tokenInvalidated = true;
                }
            }

            return tokenInvalidated;
        }

        /// <summary>
        ///     Check the User linked to this session has the right permissions to use the requested service against the
        ///     Jobs physical attributes .
        /// </summary>
        /// <param name="serviceName">Service Name</param>
        /// <param name="prodLineCode">Product Line Code</param>
        /// <param name="serialNumber">Serial Number</param>
        /// <returns>Having permissions to use the requested service</returns>
        public bool IsUserAuthorisedForService(string serviceName,
                                               string prodLineCode,
                                               string serialNumber)
        {
            //Not authorised until proven otherwise
            bool isUserAuthorised = false;
            CloudAuth cloudAuth = null;
            string oauthHeader = string.Empty;
            // The GUID comes from the registry, so this check needs a prior successful sign-on or
            // refresh.
            string userGuid = GetCurrentLoggedInUserId();

            // No request is sent when the GUID, service name, product line code or serial number
            // is null or empty, and the answer stays false. The service name is lower-cased and
            // trimmed in the URL, so " Estimate " is sent as "estimate".
            if(!string.IsNullOrEmpty(userGuid) &&
               !string.IsNullOrEmpty(serviceName) &&
               !string.IsNullOrEmpty(prodLineCode) &&
               !string.IsNullOrEmpty(serialNumber))
            {
                //Get user guid and service urls
                Uri urlUserServiceAuth =
                    new Uri(CloudConfig.AppSetting("identityUserServiceAuth") +
                            userGuid +
                            "/entitlements/service/" +
                            serviceName.ToLower().Trim() +
                            "?serial=" +
                            serialNumber +
                            "&plc=" +
                            prodLineCode +
                            "&format=json");

                //call to generate oauth header
                oauthHeader = OAuthUtil.GetOAuthHeader(urlUserServiceAuth,
                                                       CloudConfig.AppSetting("identityOAuthConsumerKey"),
                                                       CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                                                       RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                                "AccessToken"),
                                                       RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                                "Secret"),
                                                       "GET", string.Empty);

                //Create http caller
                NorleZa.WSHelpers.RestServiceCaller client = new NorleZa.WSHelpers.RestServiceCaller();
                client.Headers.Add("Authorization", oauthHeader);
                //Validate we have headers
                if(!string.IsNullOrEmpty(oauthHeader))
                {
                    HttpStatusCode statusCode;

                    // The GET asks for json, and only a 200 reply is parsed.
                    string strJSONResult = client.Get(urlUserServiceAuth.ToString(), "json", out statusCode);
                    //Check call succeeded. Exceptions being thrown will crash Acme...
                    if(statusCode == HttpStatusCode.OK)
                    {
                        //Create json parser
                        try
                        {
                            // NullValueHandling.Ignore leaves properties whose JSON value is null
                            // at their defaults instead of assigning null.
                            cloudAuth =
                                JsonConvert.DeserializeObject<CloudAuth>(strJSONResult,
                                                                         new JsonSerializerSettings
                                                                             {
                                                                                 NullValueHandling = NullValueHandling.Ignore
                                                                             });

                            // Only the first entry in Services decides the result. A null result,
                            // a missing Services list or an empty list throws inside the try, and
                            // the empty catch leaves the answer false.
                            isUserAuthorised = cloudAuth.Services[0].Authorized;
                        }
                        catch(Exception)
                        {
                        }
                    }
                }
            }
            return isUserAuthorised;
        }
        #endregion

        #region "Cloud Services"

        /// <summary>
        /// Fetches the user's contract entitlements into _cloudContracts. It returns nothing, so
        /// callers see the result only through that field.
        /// </summary>
        public void GetContractEntitlements()
        {
            // The cache is cleared before the request, so any failure (no GUID, empty header,
            // non-200 status, bad JSON) leaves it null and the next FindServiceEntitlement fetches
            // again.
            _cloudContracts = null;
            string oauthHeader = string.Empty;
            string userGuid = GetCurrentLoggedInUserId();

            if (!string.IsNullOrEmpty(userGuid))
            {
                // The URL is the identityUserEntitlements setting, then the user GUID, then
                // ?format=json. GetUserEntitlements calls the same URL but parses the reply into a
                // different shape.
                Uri urlUserServices = new Uri(CloudConfig.AppSetting("identityUserEntitlements") +
                                              userGuid + 
                                              "?format=json");

                //call to generate oauth header
                oauthHeader = OAuthUtil.GetOAuthHeader(urlUserServices,
                                                       CloudConfig.AppSetting("identityOAuthConsumerKey"),
                                                       CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                                                       RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                                "AccessToken"),
                                                       RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                                "Secret"),
                                                       "GET", string.Empty);

                //Create http caller
                NorleZa.WSHelpers.RestServiceCaller client = new NorleZa.WSHelpers.RestServiceCaller();
                client.Headers.Add("Authorization", oauthHeader);
                //Validate we have headers
                if (!string.IsNullOrEmpty(oauthHeader))
                {
                    HttpStatusCode statusCode;

                    // Unlike the other GETs, this one passes an empty format argument; json is
                    // requested through the format query in the URL instead.
                    string dataResult = client.Get(urlUserServices.ToString(), "", out statusCode);
                    //Check call succeeded. Exceptions being thrown will crash Acme...
                    if (statusCode == HttpStatusCode.OK)
                    {
                        //Create json parser
                        try
                        {
                            // A successful parse replaces the cache; an exception leaves it null.
                            _cloudContracts = JsonConvert.DeserializeObject<CloudContracts>(dataResult,
                                                                                            new JsonSerializerSettings
                                                                                            {
                                                                                                NullValueHandling = NullValueHandling.Ignore
                                                                                            });

  

                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }

        }
        /// <summary>
        ///  Users contract and service entitlement and metadata.
        /// </summary>
        /// <returns>List of  Contract and Service entitlements</returns>
        public UserEntitlementResult GetUserEntitlements()
        {
            // Returns null when there is no GUID, the header is empty, the status is not 200 or
            // the JSON does not parse. Nothing is cached, so every call makes a fresh request.
            UserEntitlementResult userEntitlementsResult = null;

            string oauthHeader = string.Empty;
            string userGuid = GetCurrentLoggedInUserId();

            if (!string.IsNullOrEmpty(userGuid))
            {
                
                Uri urlUserServices = new Uri(CloudConfig.AppSetting("identityUserEntitlements") +
                                              userGuid +
                                              "?format=json");

                //call to generate oauth header
                oauthHeader = OAuthUtil.GetOAuthHeader(urlUserServices,
                                                       CloudConfig.AppSetting("identityOAuthConsumerKey"),
                                                       CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                                                       RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                                "AccessToken"),
                                                       RegistryTokenMangerHelper.GetRegKeyValue("Software\\Autodesk\\Fabrication\\Cloud Services",
                                                                                                "Secret"),
                                                       "GET", string.Empty);

                //Create http caller
                NorleZa.WSHelpers.RestServiceCaller client = new NorleZa.WSHelpers.RestServiceCaller();
                client.Headers.Add("Authorization", oauthHeader);
                //Validate we have headers
                if (!string.IsNullOrEmpty(oauthHeader))
                {
                    HttpStatusCode statusCode;

                    string strJSONResult = client.Get(urlUserServices.ToString(), "json", out statusCode);
                    //Check call succeeded. Exceptions being thrown will crash Acme...
                    if (statusCode == HttpStatusCode.OK)
                    {
                        //Create json parser
                        try
                        {
                            // The body is expected to hold a Result object with an
                            // EntitlementList, matching the UserEntitlementResult and Entitlements
                            // classes.
                            userEntitlementsResult =
                                JsonConvert.DeserializeObject<UserEntitlementResult>(strJSONResult,
                                                                                    new JsonSerializerSettings
                                                                                    {
                                                                                        NullValueHandling = NullValueHandling.Ignore
                                                                                    });



                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            return userEntitlementsResult;
        }

        /// <summary>
        ///  Whether the user has an entitlement to the named service.
        /// </summary>
        /// <returns>Having the service entitlement</returns>
        private bool UserHasServiceEntitlement(string serviceName)
        {
            // Returns false for a null or empty name. Otherwise it returns true whenever
            // FindServiceEntitlement finds a match, and that lookup may first fetch the contract
            // entitlements.
            bool isEntitled = false;

            if (!string.IsNullOrEmpty(serviceName))
            {
                ServiceEntitlement serviceEntitlement = FindServiceEntitlement(serviceName);
                if (serviceEntitlement != null)
                {
                    isEntitled = true;
                }
            }
            return isEntitled;
        }

        /// <summary>
        ///  Find Service Entitlement
        /// </summary>
        /// <param name="serviceName">Service name to find</param>
        /// <returns>Found or not found</returns>
        private ServiceEntitlement FindServiceEntitlement(string serviceName)
        {
            ServiceEntitlement foundServiceEntitlement = null;
            // Loads on demand: the fetch happens only when the cache is null, so a cached result
            // is reused until GetContractEntitlements runs again.
            if (_cloudContracts == null)
            {
                GetContractEntitlements();
            }
            // When the fetch failed or returned no contract list, null is returned without
            // searching.
            if (_cloudContracts == null || _cloudContracts.ServiceContracts == null)
            {
                return null;
            }
            List<ServiceContract> serviceContracts = _cloudContracts.ServiceContracts;
            foreach (ServiceContract serviceContract in serviceContracts)
            {
                List<ServiceEntitlement> serviceEntitlements = serviceContract.ServiceEntitlements;
                // Contracts with no entitlement list are skipped.
                if (serviceEntitlements == null) continue;
                // The query is lower-cased and trimmed, while the stored name is only cut after
                // its last colon. So "svc:estimate" matches " Estimate ", but "svc:Estimate" does
                // not.
                foundServiceEntitlement = serviceEntitlements.Find(e => ParseServiceName(e.ServiceName) == serviceName.ToLower().Trim());
                // The first match in contract order wins, and later contracts are not searched.
                if (foundServiceEntitlement != null) break;
            }

            return foundServiceEntitlement;
        }

        private string ParseServiceName(string serviceName)
        {
            // Example: "a:b:estimate" gives "estimate". Without a colon, LastIndexOf returns -1,
            // so adding 1 gives 0 and the whole name is returned.
            return(  serviceName.Substring(serviceName.LastIndexOf(":") + 1));
        }

        private List<ServiceMetaData> GetServiceMetaData(string serviceName)
        {
            // Returns null when the name is empty, no entitlement matches, or the match has no
            // metadata list. Otherwise it returns the entitlement's own list object, not a copy.
            List<ServiceMetaData> serviceMetaData = null;
            if (!string.IsNullOrEmpty(serviceName))
            {
                ServiceEntitlement serviceEntitlement = FindServiceEntitlement(serviceName);
                if (serviceEntitlement != null)
                {
                    serviceMetaData = serviceEntitlement.ServiceMetaDataList;
                }
            }
            return serviceMetaData;
        }
        #endregion
    }
}
