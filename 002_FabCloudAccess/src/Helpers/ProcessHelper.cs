/*
 * Exposes, to COM callers, a way to sign the user in and hand a model to a fabrication add-in
 * loaded by reflection, plus operations that submit, query, cancel, delete and download cloud nest
 * jobs over HTTP. Each cloud operation first calls GetHealthyEndPoint, which probes a primary
 * address and then a secondary address from CloudConfig, and keeps the first one whose
 * health-check page answers OK. Each operation then reads the user GUID and access token from the
 * same registry key, builds a per-user job URL, and sends the token in the ads-fab-token header.
 * The reply becomes a return value plus a message. The message comes from the JSON body read by
 * ParseResponseMessage when the body has one, and from ProcessGenericHttpCodes otherwise.
 */
using System;
using System.Reflection;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Xml.Linq;
using System.Windows.Forms;

namespace FabCloudAccess.Helpers
{
    using NorleZa.JALRANIXHelpers;
    using ConsumerHelpers.Config;
    using System.Net.Http;
    using System.Web;

    /// <summary>
    /// The class is visible to COM under a fixed class GUID with an AutoDual class interface. COM
    /// clients therefore bind to the public methods by their position in the class, so adding,
    /// removing or reordering public members changes the interface they see.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    [System.Runtime.InteropServices.Guid("A12C82AF-C511-4987-A6A1-DE287BB0A564")]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class ProcessHelper
    {
        /// <summary>
        /// These are the user-facing texts that ProcessGenericHttpCodes picks from. The \n splits a
        /// text into two lines when a caller displays it.
        /// </summary>
        private const string UnAuthorized = "You are not authorized to use this service.\nPlease contact your system administrator.";
        private const string NotFound = "The service is currently unavailable.\nPlease try again later.";
        private const string BadRequest = "The service could not process the request.";
        private const string ServerError = "The service has encountered an unexpected error.\nPlease try again later.";
        /// <summary>
        /// Fallback text for any status other than 401, 404, 400 and 500, including 200 itself.
        /// </summary>
        private const string GenericError = "The service has encountered an unexpected error.";

        #region Class Interface

        /// <summary>
        /// Public c'tor for this helper
        /// </summary>
        public ProcessHelper()
        {
        }

        /// <summary>
        /// Signs the user in if needed and passes a model to the Glue fabrication add-in
        /// </summary>
        /// <param name="modelPath"></param>
        public void GlueIt([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]string modelPath)
        {
            // A new AuthHelper is made on every call. Initialise must run on it before the user
            // lookup or the login dialog.
            AuthHelper authHelper = new AuthHelper();
            // The folder of the assembly that called GlueIt, which is the value
            // AuthHelper.Initialise receives.
            string assemblyPath = Path.GetDirectoryName(Assembly.GetCallingAssembly().Location);

            authHelper.Initialise(assemblyPath);
            string uid = authHelper.GetCurrentLoggedInUserId();
            // An empty user id means nobody is signed in, so the login dialog is shown. If the
            // dialog ends without a completed login, the method returns before the add-in is
            // touched. A non-empty id skips the dialog entirely.
            if (string.IsNullOrEmpty(uid))
            {
                authHelper.ShowLoginDialog();
                if (!authHelper.IsLoginComplete()) return;
            }
            // The add-in manifest is looked for under this relative folder, first in the per-user
            // application data folder and then in the machine-wide one.
            const string xmlFileName = @"BIM360GlueFabrication2015Addin.addin";
            string pathToAddin = Path.Combine(@"Autodesk\Fabrication\Addins\2015\", xmlFileName);
            string searchPath = string.Empty;
            // This full class name selects the manifest entry and also fetches the Type from the
            // loaded assembly. The two names below are the methods invoked on that type,
            // SetUserInfo first and GlueIt second.
            string addinType = @"BIM360GlueFabricationAddin.GlueFabricationAddin";
            string methodname = @"GlueIt";
            string tokenmethodname = @"SetUserInfo";
            string assemblyName = string.Empty;
            bool found = false;
            // The per-user copy wins when both copies exist. With files in both places, searchPath
            // points to the one under ApplicationData and the machine-wide one is ignored.
            if (File.Exists(Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), pathToAddin)))
            {
                searchPath = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), pathToAddin);
            }
            else if (File.Exists(Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), pathToAddin)))
            {
                searchPath = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), pathToAddin);
            }
            if (!string.IsNullOrEmpty(searchPath))
            {
                // Any exception while loading or walking the manifest is swallowed and leaves
                // found unchanged. A malformed manifest, or a matching entry without an Assembly
                // element, therefore ends in the assembly-not-found message rather than the
                // add-in-not-found one.
                try
                {
                    // Every AddIn element is examined, not just the first. If several match
                    // addinType, the last match sets assemblyName, while found stays true once any
                    // match's file has existed.
                    XDocument xmlFile = XDocument.Load(searchPath);
                    var query = from c in xmlFile.Descendants("AddIn") select c;
                    List<XElement> addins = query.ToList<XElement>();
                    foreach (XElement item in addins)
                    {
                        XElement fullClassName = item.Descendants("FullClassName").FirstOrDefault();
                        if (fullClassName != null)
                        {
                            if (fullClassName.Value == addinType)
                            {
                                // The Assembly value is used as a file path exactly as written.
                                // File.Exists resolves a relative value against the process's
                                // current directory.
                                assemblyName = item.Descendants("Assembly").FirstOrDefault().Value;
                                if (File.Exists(assemblyName)) found = true;
                            }
                        }
                    }
                }
                catch (System.Exception) 
                {
                }
            }
            else 
            {
                // Shown only when neither manifest file exists. A manifest that exists but fails
                // to parse falls through to the message further down instead.
                MessageBox.Show("Failed to locate BIM 360 Glue Fabrication 2015 Addin", "Addin not found", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            if (found)
            {
                try
                {
                    // LoadFrom loads the add-in assembly into this process by path. CreateInstance
                    // then needs a public parameterless constructor. A null type from GetType
                    // makes CreateInstance throw, and that ends in the catch below.
                    Assembly assembly = Assembly.LoadFrom(assemblyName);
                    Type type = assembly.GetType(addinType);
                    object instance = Activator.CreateInstance(type);
                    // SetUserInfo is optional. If the add-in type has no public method by that
                    // name, the model is passed on without any user details.
                    var method = type.GetMethod(tokenmethodname);
                    if (method != null)
                    {
                        // The arguments are, in order: the registry user name, the consumer key
                        // and secret from CloudConfig, then the registry access token and secret.
                        // The target method must take five parameters that accept these values,
                        // otherwise Invoke throws and the catch below shows the error.
                        object[] parameters = new object[] {  RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "UserName"),
                                                              CloudConfig.AppSetting("identityOAuthConsumerKey"),
                                                              CloudConfig.AppSetting("identityOAuthConsumerSecret"),
                                                              RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "AccessToken"),
                                                              RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "Secret") };
                        method.Invoke(instance, parameters);
                    }
                    var glueItMethod = type.GetMethod(methodname);
                    object[] glueItParameters = new object[] { modelPath };
                    // The same instance receives the model path. A missing GlueIt method or an
                    // exception inside it is shown to the user.
                    glueItMethod.Invoke(instance, glueItParameters);
                }
                catch (System.Exception ex)
                {
                    // Exceptions raised inside an invoked method arrive wrapped in a
                    // TargetInvocationException. Showing the inner exception's message gives the
                    // add-in's own text instead of the wrapper's.
                    MessageBox.Show((ex.InnerException ?? ex).Message, "Addin failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                // Reached when no matching entry pointed to an existing file. assemblyName may be
                // empty here, which shows a message with a blank path.
                MessageBox.Show(string.Format("Failed to initialize Addin because the assembly\n {0} \ndoes not exist", assemblyName), "Assembly not Found", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Downloads the nest results from the cloud, using the job id, to a given directory
        /// </summary>
        /// <param name="downloadDirectory">Directory to save the returned NSJ files to</param>
        /// <param name="jobId">Id of the job</param>
        /// <param name="returnMessage">[OUT] Success/Failure message</param>
        /// <returns>True if successful, false otherwise</returns>
        public bool DownloadCloudNest([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]  string downloadDirectory,
                                      [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]  string jobId,
                                      [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]    out string returnMessage)
        {
            // result stays false unless the file has been written.
            bool result = false;
            System.Net.HttpStatusCode code;
            // The endpoint probe runs before the directory and job id are checked, so an
            // unavailable service is reported even when those arguments are invalid.
            string endPoint = GetHealthyEndPoint(out code);
            returnMessage = string.Empty;
            if (string.IsNullOrEmpty(endPoint))
            {
                returnMessage = ProcessGenericHttpCodes(code);
                return false; //No end point available
            }

            // A missing directory or an empty job id returns false with returnMessage left empty,
            // because nothing on this path sets a message.
            if (Directory.Exists(downloadDirectory) && (!string.IsNullOrEmpty(jobId)))
            {
                string usersGuid = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "UserGUID");
                string accessToken = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "AccessToken");
                // This relative path is resolved against BaseAddress. With user GUID u1 and job 42
                // it becomes api/v1/user/u1/job/42/download. Under standard Uri resolution, the
                // configured address needs a trailing slash, or its last path segment is replaced.
                string requestUrl = @"api/v1/user/" + usersGuid + "/job/" + jobId + @"/download";
                HttpClient _client = new HttpClient();
                HttpResponseMessage response = null;
                Uri uri = new Uri(endPoint);
                _client.BaseAddress = uri;
                // The token is URL-encoded before it goes into the custom header. A plus sign in
                // the token, for example, is sent as %2b.
                _client.DefaultRequestHeaders.Add("ads-fab-token", HttpUtility.UrlEncode(accessToken));
                // .Result blocks the calling thread until the request completes. Any transport
                // failure, a timeout included, is reported with the service-unavailable text.
                try { response = _client.GetAsync(requestUrl).Result; }
                catch (System.Exception) { returnMessage = ProcessGenericHttpCodes(System.Net.HttpStatusCode.NotFound); return false; }
                if (response.StatusCode == System.Net.HttpStatusCode.OK)
                {
                    try
                    {
                        // The whole body is held in memory before it is written to disk.
                        byte[] bytes = response.Content.ReadAsByteArrayAsync().Result;
                        if (bytes != null)
                        {
                            // The file is named after the job id with an .nsj extension and joined
                            // with a forward slash, which Windows path APIs accept. For example,
                            // C:\out with job 42 gives C:\out/42.nsj, and an existing file of that
                            // name is replaced.
                            string filePath = downloadDirectory + "/" + jobId + ".nsj";
                            //See if file already exists, delete if it does
                            if (File.Exists(filePath)) { File.Delete(filePath); }
                            File.WriteAllBytes(downloadDirectory + "/" + jobId + ".nsj", bytes);
                        }
                        // Reached only after the write succeeds. A read, delete or write exception
                        // skips this line, leaving result false with the exception's message.
                        result = true;
                        returnMessage = "File downloaded successfully";
                    }
                    catch (System.Exception ex)
                    {
                        returnMessage = ex.Message;
                    }
                }
                else
                {
                    try
                    {
                        // For any status other than OK, the server's JSON message is preferred.
                        // The generic text for the status is used only when the body supplies
                        // none.
                        CloudNestResponse cloudMessage = ParseResponseMessage(response);
                        if (cloudMessage != null)
                        {
                            returnMessage = cloudMessage.ResponseMessage;
                        }
                        if (string.IsNullOrEmpty(returnMessage))
                        {
                            returnMessage = ProcessGenericHttpCodes(response.StatusCode);
                        }
                    }
                    catch (System.Exception)
                    {
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Cancels a job that is currently in process
        /// </summary>
        /// <param name="jobId">Cancel the job with this id</param>
        /// <param name="returnMessage">[OUT] Success/Failure message</param>
        /// <returns>True if successful otherwise false</returns>
        public bool CancelCloudNest([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]  string jobId, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]    out string returnMessage)
        {
            // Returns true only for a 200 reply, whatever the body contains.
            bool result = false;
            System.Net.HttpStatusCode code;
            string endPoint = GetHealthyEndPoint(out code);
            returnMessage = string.Empty;
            if (string.IsNullOrEmpty(endPoint))
            {
                returnMessage = ProcessGenericHttpCodes(code);
                return false; //No end point available
            }

            string usersGuid = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "UserGUID");
            string accessToken = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "AccessToken");
            // With user GUID u1 and job 42 this becomes api/v1/user/u1/job/42/cancel. Unlike in
            // the download method, an empty job id is not rejected first.
            string requestUrl = @"api/v1/user/" + usersGuid + "/job/" + jobId + @"/cancel";
            HttpClient _client = new HttpClient();
            HttpResponseMessage response = null;
            Uri uri = new Uri(endPoint);
            CloudNestResponse cloudMessage = null;
            _client.BaseAddress = uri;
            _client.DefaultRequestHeaders.Add("ads-fab-token", HttpUtility.UrlEncode(accessToken));

            // The request is a PUT with no body, so the action is named only by the path.
            try { response = _client.PutAsync(requestUrl, null).Result; }
            catch (System.Exception) { returnMessage = ProcessGenericHttpCodes(System.Net.HttpStatusCode.NotFound); return false; }
            switch (response.StatusCode)
            {
                case System.Net.HttpStatusCode.OK:
                    // On OK the message may stay empty when the body is not a CloudNestResponse,
                    // but result is still set to true.
                    cloudMessage = ParseResponseMessage(response);
                    if (cloudMessage != null)
                    {
                        returnMessage = cloudMessage.ResponseMessage;
                    }
                    result = true;
                    break;
                // A 304 reply to cancel is taken to mean the job has already finished. The method
                // returns false with a fixed message and does not read the body.
                case System.Net.HttpStatusCode.NotModified:
                    returnMessage = "The Cloud Nest job has already finished processing.";
                    break;
                default:
                    try
                    {
                        cloudMessage = ParseResponseMessage(response);
                        if (cloudMessage != null)
                        {
                            returnMessage = cloudMessage.ResponseMessage;
                        }
                        if (string.IsNullOrEmpty(returnMessage))
                        {
                            returnMessage = ProcessGenericHttpCodes(response.StatusCode);
                        }
                    }
                    catch (System.Exception)
                    {
                    }
                    break;
            }
            return result;
        }

        /// <summary>
        /// Marks a job to be deleted
        /// </summary>
        /// <param name="jobId">The Id of the job to delete</param>
        /// <param name="returnMessage">[OUT] Success/Failure message</param>
        /// <returns>True if successful otherwise false</returns>
        public bool MarkCloudNestForDelete([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]  string jobId, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]    out string returnMessage)
        {
            // Same flow as CancelCloudNest, but with the /delete path and no 304 case. A 304 here
            // falls into the default branch and, without a body message, gets the generic error
            // text.
            bool result = false;
            System.Net.HttpStatusCode code;
            string endPoint = GetHealthyEndPoint(out code);
            returnMessage = string.Empty;
            if (string.IsNullOrEmpty(endPoint))
            {
                returnMessage = ProcessGenericHttpCodes(code);
                return false; //No end point available
            }

            string usersGuid = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "UserGUID");
            string accessToken = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "AccessToken");
            string requestUrl = @"api/v1/user/" + usersGuid + "/job/" + jobId + @"/delete";
            HttpClient _client = new HttpClient();
            HttpResponseMessage response = null;
            Uri uri = new Uri(endPoint);
            CloudNestResponse cloudMessage = null;
            _client.BaseAddress = uri;
            _client.DefaultRequestHeaders.Add("ads-fab-token", HttpUtility.UrlEncode(accessToken));

            try { response = _client.PutAsync(requestUrl, null).Result; }
            catch (System.Exception) { returnMessage = ProcessGenericHttpCodes(System.Net.HttpStatusCode.NotFound); return false; }
            switch (response.StatusCode)
            {
                case System.Net.HttpStatusCode.OK:
                    // As with cancel, success does not depend on the body. An unparseable body
                    // leaves returnMessage empty while the method still returns true.
                    cloudMessage = ParseResponseMessage(response);
                    if (cloudMessage != null)
                    {
                        returnMessage = cloudMessage.ResponseMessage;
                    }
                    result = true;
                    break;
                default:
                    try
                    {
                        cloudMessage = ParseResponseMessage(response);
                        if (cloudMessage != null)
                        {
                            returnMessage = cloudMessage.ResponseMessage;
                        }
                        if (string.IsNullOrEmpty(returnMessage))
                        {
                            returnMessage = ProcessGenericHttpCodes(response.StatusCode);
                        }
                    }
                    catch (System.Exception)
                    {
                    }
                    break;
            }
            return result;
        }

        /// <summary>
        /// Given a file path, post the file to the cloud and return a job Id
        /// </summary>
        /// <param name="fPath">Path to NSJ/ESJ file</param>
        /// <param name="jobId">The Id of the job added</param>
        /// <param name="returnMessage">[OUT] Success/Failure message</param>
        /// <returns>True if successful otherwise false</returns>
        public bool SubmitCloudNestJob(  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]  string fPath,
                                    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]    out string jobId,
                                    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]    out string returnMessage)
        {
            bool result = false;
            System.Net.HttpStatusCode code;
            string endPoint = GetHealthyEndPoint(out code);

            returnMessage = string.Empty;
            // jobId stays empty unless the server answers OK with a body that parses.
            jobId = string.Empty;
            if (string.IsNullOrEmpty(endPoint))
            {
                returnMessage = ProcessGenericHttpCodes(code);
                return false; //No end point available
            }

            // A missing file, or an extension other than .esj or .nsj, returns false with jobId
            // and returnMessage both empty. The comparison ignores case, so Job.NSJ is accepted.
            if (File.Exists(fPath))
            {
                if ((Path.GetExtension(fPath).ToLower() == ".esj") || (Path.GetExtension(fPath).ToLower() == ".nsj"))
                {
                    string usersGuid = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "UserGUID");
                    string accessToken = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "AccessToken");

                    // The POST goes to the user's jobs collection rather than to a single job
                    // path.
                    string requestUrl = @"api/v1/user/" + usersGuid + "/jobs";
                    HttpClient _client = new HttpClient();
                    HttpResponseMessage response = null;
                    Uri uri = new Uri(endPoint);
                    CloudNestResponse cloudMessage = null;
                    var content = new MultipartFormDataContent();
                    // The file is read fully into memory and sent as a multipart field named file,
                    // carrying its file name. This read is outside any try, so an I/O error here
                    // goes straight to the caller.
                    content.Add(new ByteArrayContent(File.ReadAllBytes(fPath)), "file", Path.GetFileName(fPath));
                    _client.BaseAddress = uri;
                    _client.DefaultRequestHeaders.Add("ads-fab-token", HttpUtility.UrlEncode(accessToken));
                    // Sets a 20-minute timeout for this request only. Every other request here
                    // keeps the 100-second HttpClient default, and an expired timeout still ends
                    // in the service-unavailable text.
                    _client.Timeout = new TimeSpan(0, 20, 0);
                    try { response = _client.PostAsync(requestUrl, content).Result; }
                    catch (System.Exception) { returnMessage = ProcessGenericHttpCodes(System.Net.HttpStatusCode.NotFound); return false; }
                    switch (response.StatusCode)
                    {
                        case System.Net.HttpStatusCode.OK:
                            {
                                cloudMessage = ParseResponseMessage(response);
                                if (cloudMessage != null)
                                {
                                    returnMessage = cloudMessage.ResponseMessage;
                                    // On success AdditionalData carries the new job's id. If the
                                    // body lacks it, jobId becomes null while result is still
                                    // true.
                                    jobId = cloudMessage.AdditionalData;
                                }
                                result = true;
                                break;
                            }
                        default:
                            try
                            {
                                cloudMessage = ParseResponseMessage(response);
                                if (cloudMessage != null)
                                {
                                    returnMessage = cloudMessage.ResponseMessage;
                                }
                                if (string.IsNullOrEmpty(returnMessage))
                                {
                                    returnMessage = ProcessGenericHttpCodes(response.StatusCode);
                                }
                            }
                            catch (System.Exception)
                            {
                            }
                            break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Gets the current state of a cloud nest job
        /// </summary>
        /// <param name="jobId">The id of the job to query</param>
        /// <param name="returnMessage">[OUT] Success/Failure message</param>
        /// <returns>An integer representing the job state</returns>
        public int GetJobState(  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]  string jobId,
                            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]    out string returnMessage)
        {
            // 0 is returned for every failure, including an unreachable endpoint, a transport
            // error, a non-OK reply and an unparseable body.
            int status = 0;
            System.Net.HttpStatusCode code;
            string endPoint = GetHealthyEndPoint(out code);
            returnMessage = string.Empty;
            if (string.IsNullOrEmpty(endPoint))
            {
                returnMessage = ProcessGenericHttpCodes(code);
                return 0; //No end point available
            }

            string usersGuid = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "UserGUID");
            string accessToken = RegistryTokenMangerHelper.GetRegKeyValue(@"Software\Autodesk\Fabrication\Cloud Services", "AccessToken");
            
            string requestUrl = @"api/v1/user/" + usersGuid + "/job/"+jobId + @"/state";
            HttpClient _client = new HttpClient();
            HttpResponseMessage response = null;
            Uri uri = new Uri(endPoint);
            CloudNestResponse cloudMessage = null;
            _client.BaseAddress = uri;
            _client.DefaultRequestHeaders.Add("ads-fab-token", HttpUtility.UrlEncode(accessToken));
            
            try { response = _client.GetAsync(requestUrl).Result; }
            catch (System.Exception) { returnMessage = ProcessGenericHttpCodes(System.Net.HttpStatusCode.NotFound); return 0; }
            switch (response.StatusCode)
            {
                case System.Net.HttpStatusCode.OK:
                    cloudMessage = ParseResponseMessage(response);
                    if (cloudMessage != null)
                    {
                        returnMessage = cloudMessage.ResponseMessage;
                        // AdditionalData is parsed as the job state, so "3" gives 3. This Parse is
                        // outside any try, and a null or non-numeric value throws to the caller.
                        status = int.Parse(cloudMessage.AdditionalData);
                    }
                    break;
                default:
                    try
                    {
                        cloudMessage = ParseResponseMessage(response);
                        if (cloudMessage != null)
                        {
                            returnMessage = cloudMessage.ResponseMessage;
                        }
                        if (string.IsNullOrEmpty(returnMessage))
                        {
                            returnMessage = ProcessGenericHttpCodes(response.StatusCode);
                        }
                    }
                    catch (System.Exception)
                    {
                    }
                    break;
            }
            return status;
        }

        #endregion

        #region Class Helper Methods

        /// <summary>
        /// Generic to process the http code and return a user friendly message
        /// </summary>
        /// <param name="status"></param>
        /// <returns></returns>
        private string ProcessGenericHttpCodes(System.Net.HttpStatusCode status)
        {
            // The switch maps only four codes. For example, 403 or 503 both return GenericError.
            string returnMessage = GenericError;
            switch (status)
            {
                case System.Net.HttpStatusCode.Unauthorized: returnMessage = UnAuthorized; break;
                case System.Net.HttpStatusCode.NotFound: returnMessage = NotFound; break;
                case System.Net.HttpStatusCode.BadRequest: returnMessage = BadRequest; break;
                case System.Net.HttpStatusCode.InternalServerError: returnMessage = ServerError; break;
            }
            return returnMessage;
        }

        /// <summary>
        /// Gets an available healthy endpoint, if none available, returns a string.empty and sets the return
        /// code to the error code from the last operation
        /// </summary>
        /// <param name="returnCode">[OUT] Return code from trying to get a healthy endpoint</param>
        /// <returns>A healthy endpoint, or string.Empty if none available</returns>
        private string GetHealthyEndPoint(out System.Net.HttpStatusCode returnCode)
        {
            // Both addresses are read on every call, and each public operation calls this method
            // again. Every operation therefore adds one or two health-check requests before its
            // real request.
            string primaryEndPoint = ConsumerHelpers.Config.CloudConfig.AppSetting("landingPage");
            string secondaryEndPoint = ConsumerHelpers.Config.CloudConfig.AppSetting("elbAddress");
            string resource = @"health/health-check.aspx";
            // When the primary address fails, returnCode is overwritten with the secondary's
            // result, and that second code is what callers turn into a message.
            returnCode = TestEndPoint(primaryEndPoint, resource);
            if (returnCode != System.Net.HttpStatusCode.OK)
            {
                //try the backup elb
                returnCode = TestEndPoint(secondaryEndPoint, resource);
                if (returnCode != System.Net.HttpStatusCode.OK)
                {
                    return string.Empty;
                }
                // The secondary address is used only for this one operation. The next call probes
                // the primary address again first.
                return secondaryEndPoint;
            }
            return primaryEndPoint;
        }

        /// <summary>
        /// Tests an end point by attempting to send a request to it and return the http code
        /// </summary>
        /// <param name="url">Endpoint to test</param>
        /// <param name="resource">Resource to hit</param>
        /// <returns>Http Code</returns>
        private System.Net.HttpStatusCode TestEndPoint(string url, string resource)
        {
            // new Uri(url) sits outside the try, so a null or malformed configured address throws
            // to the caller instead of counting as 404.
            HttpClient _client = new HttpClient();
            HttpResponseMessage response = null;
            Uri uri = new Uri(url);
            _client.BaseAddress = uri;

            try
            {
                response = _client.GetAsync(resource).Result;
            }
            catch (System.Exception)
            {
                // Any send failure, such as a name lookup, connection or timeout error, counts as
                // 404. Callers show that as the service-unavailable text.
                return System.Net.HttpStatusCode.NotFound;
            }
            // Any status other than 200, including other success codes such as 204, marks the
            // endpoint as unhealthy.
            return response.StatusCode;
        }

        /// <summary>
        /// Parse an Http response message that is expected to return a Cloud Nest Response object
        /// </summary>
        /// <param name="response">The http response to parse</param>
        /// <returns>A Cloud Nest Response object</returns>
        public CloudNestResponse ParseResponseMessage(HttpResponseMessage response)
        {
            // Returns null when the body can't be read or isn't valid JSON. JSON lacking the two
            // fields yields an object whose properties are null, which callers treat as an empty
            // message.
            CloudNestResponse cloudMessage = null;
            try
            {
                string responseString = response.Content.ReadAsStringAsync().Result;
                cloudMessage = Newtonsoft.Json.JsonConvert.DeserializeObject<CloudNestResponse>(responseString);
            }
            catch (System.Exception)
            {
            }
            return cloudMessage;
        }

        #endregion

        #region Inner Classes

        /// <summary>
        /// Shape of the JSON body the service returns. Newtonsoft matches property names
        /// case-insensitively by default.
        /// </summary>
        public class CloudNestResponse
        {
            /// <summary>
            /// Text handed back to callers as returnMessage.
            /// </summary>
            public string ResponseMessage { get; set; }
            /// <summary>
            /// Holds the new job id after a submit and the numeric job state after a state query.
            /// </summary>
            public string AdditionalData { get; set; }
        }

        #endregion
    }

}
