using System;
using System.Collections.Specialized;
using System.Net;
using System.Text;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using ConsumerHelpers.Config;

namespace NorleZa.WSHelpers
{
    /// <summary>
    /// Base class used to perform rest services.  This class will be utilized by the
    /// controller to perform remote services
    /// </summary>
    public class RestServiceCaller
    {

        /// <summary>
        /// Header name value pairs
        /// </summary>
        public System.Collections.Specialized.NameValueCollection Headers { get; set; }

        /// <summary>
        /// Boolean indicating whether or not to trust SSL
        /// </summary>
        public bool TrustSSL { get; set; }

        /// <summary>
        /// Boolean indicating whether or not we are using a Web Request
        /// </summary>
        public bool IsWebMethod { get; set; }

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public RestServiceCaller()
        {
            // Headers starts empty so that every request method's Count check has a collection to
            // read. Setting it to null through the property would make each call throw.
            Headers = new NameValueCollection();
        }

        #endregion

        #region GET

        /// <summary>
        /// The Get method returns the output based on a request.
        /// </summary>
        /// <param name="uri">URI for the Webservice</param>
        /// <param name="format">Response format Output.  This would be
        /// one of two values XML or JSON.</param>
        /// <returns></returns>
        public string Get(string uri, string format, out HttpStatusCode returnCode)
        {
            string responseOutput = string.Empty;
            // This throws before any request is created if uri is null, relative or malformed.
            Uri requestURI = new Uri(uri);

            HttpWebRequest webRequest = null;
            HttpWebResponse webResponse = null;

            //Set to OK by default
            returnCode = HttpStatusCode.OK;

            System.IO.StreamReader reader = null;

            try
            {
                webRequest = (HttpWebRequest)WebRequest.Create(requestURI);

                // format must not be null. Any value other than "xml" or "json", in any letter
                // case, leaves Accept unset.
                switch (format.ToLower())
                {
                    case "xml":
                        webRequest.Accept = "application/xml";
                        break;
                    case "json":
                        webRequest.Accept = "application/json";
                        break;

                }
                //Set any applicable Headers
                if (Headers.Count > 0)
                {
                    // Every pair in Headers is copied onto each request this instance sends, after
                    // Accept has been set.
                    webRequest.Headers.Add(Headers);
                }

                //Get the response
                try
                {
                    webResponse = (HttpWebResponse)webRequest.GetResponse();
                }
                catch (WebException webEx)
                {
                    // Error statuses such as 404 or 500 arrive as a WebException that carries the
                    // response. They are returned as body text and status code instead of thrown.
                    // Timeouts, name-resolution failures and connection failures have no response
                    // and are rethrown.
                    if (webEx.Response != null && webEx.Status == WebExceptionStatus.ProtocolError)
                    {
                        webResponse = (HttpWebResponse)webEx.Response;
                    }
                    else
                    {
                        throw;
                    }
                }
            }
            finally
            {
                // This runs on both the success path and the error-status path. After a rethrow
                // webResponse is still null, so nothing is read and the exception propagates.
                if (webResponse != null)
                {
                    returnCode = webResponse.StatusCode;
                    //Get the Resulting stream
                    reader = new System.IO.StreamReader(webResponse.GetResponseStream());

                    //Pull out the Response Output
                    responseOutput = reader.ReadToEnd();

                    // The body has been fully read before the response is closed. Closing first
                    // would discard the stream.
                    webResponse.Close();
                    reader.Close();
                }
            }

            return responseOutput;

        }

        #endregion

        #region POST

        /// <summary>
        /// This method posts data to the supplied URI
        /// </summary>
        /// <param name="uri">Post URI to use</param>
        /// <param name="postData">Post Data to use in format: key1=value1&key2=value2,key3=value3</param>
        /// <param name="format">format of the resulting response</param>
        /// <returns></returns>
        public string Post(string uri, string postData, string format, out HttpStatusCode returnCode)
        {
            string responseOutput = string.Empty;
            Uri requestURI = new Uri(uri);

            HttpWebRequest webRequest = null;
            HttpWebResponse webResponse = null;
            System.IO.StreamReader reader = null;
            System.IO.Stream stream = null;

            //Set to OK by default
            returnCode = HttpStatusCode.OK;

            bool hasBytes = false;
            byte[] byteArray = null;

            try
            {
                try
                {
                    webRequest = (HttpWebRequest)WebRequest.Create(requestURI);

                    if (TrustSSL == true)
                    {
                        // Only Post attaches this callback. Get, PostNoData, Put and Delete keep
                        // the default certificate check.
                        webRequest.ServerCertificateValidationCallback = ValidateServerCertificate;
                    }

                    webRequest.Method = "POST";

                    //If we are posting to the cloud metering service we need to handle things differently.
                    string meteringURI = ConsumerHelpers.Config.CloudConfig.AppSetting("meteringBaseURL") + "/api/report/";

                    if (uri.StartsWith(meteringURI) || IsWebMethod == true)
                    {
                        webRequest.ContentType = "application/json";
                    }
                    else
                    {
                        webRequest.ContentType = "application/x-www-form-urlencoded";
                    }

                    // A null or empty postData sends no body and leaves ContentLength unset.
                    if (!string.IsNullOrEmpty(postData))
                    {
                        // This also sets ContentLength, which has to happen before the request
                        // stream is opened.
                        byteArray = EncodePostData(postData, ref webRequest);
                        hasBytes = true;
                    }

                    switch (format.ToLower())
                    {
                        case "xml":
                            webRequest.Accept = "application/xml";
                            break;
                        case "json":
                            webRequest.Accept = "application/json";
                            break;

                    }

                    //Set any applicable Headers
                    if (Headers.Count > 0)
                    {
                        webRequest.Headers.Add(Headers);
                    }


                    // The body is written only after Accept, ContentType and Headers are set.
                    // HttpWebRequest rejects header changes once the request stream has been
                    // opened.
                    if (hasBytes)
                    {
                        WritePostDataToStream(ref stream, ref webRequest, ref byteArray);
                    }


                    //Get the response
                    webResponse = (HttpWebResponse)webRequest.GetResponse();
                }
                catch (WebException webEx)
                {
                    // Unlike Get, this catch also covers failures while opening or writing the
                    // request stream, because the write sits inside the same try.
                    if (webEx.Response != null && webEx.Status == WebExceptionStatus.ProtocolError)
                    {
                        webResponse = (HttpWebResponse)webEx.Response;
                    }
                    else
                    {
                        throw;
                    }
                }
            }
            finally
            {
                if (webResponse != null)
                {
                    returnCode = webResponse.StatusCode;
                    //Get the Resulting stream
                    reader = new System.IO.StreamReader(webResponse.GetResponseStream());

                    //Pull out the Response Output
                    responseOutput = reader.ReadToEnd();

                    webResponse.Close();
                    reader.Close();
                }
            }

            return responseOutput;
            
        }

        public string PostNoData(string uri, string format, out HttpStatusCode returnCode)
        {
            string responseOutput = string.Empty;
            Uri requestURI = new Uri(uri);

            HttpWebRequest webRequest = null;
            HttpWebResponse webResponse = null;
            System.IO.StreamReader reader = null;

            //Set to OK by default
            returnCode = HttpStatusCode.OK;

            try
            {
                webRequest = (HttpWebRequest)WebRequest.Create(requestURI);

                webRequest.Method = "POST";

                //If we are posting to the cloud metering service we need to handle things differently.
                string meteringURI = ConsumerHelpers.Config.CloudConfig.AppSetting("meteringBaseURL") + "/api/report/";

                // IsWebMethod is not checked here, so only metering URIs get a JSON content type.
                if (uri.StartsWith(meteringURI))
                {
                    webRequest.ContentType = "application/json";
                }
                else
                {
                    webRequest.ContentType = "application/x-www-form-urlencoded";
                }

                switch (format.ToLower())
                {
                    case "xml":
                        webRequest.Accept = "application/xml";
                        break;
                    case "json":
                        webRequest.Accept = "application/json";
                        break;

                }

                //Set any applicable Headers
                if (Headers.Count > 0)
                {
                    webRequest.Headers.Add(Headers);
                }

                //Attempt to set the ContntLength to zero so that the REST consumer
                //will not expect any data.

                webRequest.ContentLength = 0;


                //Get the response
                try
                {
                    webResponse = (HttpWebResponse)webRequest.GetResponse();
                }
                catch (WebException webEx)
                {
                    if (webEx.Response != null && webEx.Status == WebExceptionStatus.ProtocolError)
                    {
                        webResponse = (HttpWebResponse)webEx.Response;
                    }
                    else
                    {
                        throw;
                    }
                }
            }
            finally
            {
                if (webResponse != null)
                {
                    returnCode = webResponse.StatusCode;
                    //Get the Resulting stream

                    reader = new System.IO.StreamReader(webResponse.GetResponseStream());

                    //Pull out the Response Output
                    responseOutput = reader.ReadToEnd();

                    webResponse.Close();
                    reader.Close();
                }
            }

            return responseOutput;
        }

        #endregion

        #region PUT

        /// <summary>
        /// This is used to accomplish a partial update of a resource
        /// </summary>
        /// <param name="uri">Resource URI</param>
        /// <param name="postData">Post data being passed to the server</param>
        /// <param name="format">Response format</param>
        /// <param name="returnCode">HTTPReturn code from the server</param>
        /// <returns></returns>
        public string Put(string uri, string postData, string format, out HttpStatusCode returnCode)
        {
            string responseOutput = string.Empty;
            Uri requestURI = new Uri(uri);

            HttpWebRequest webRequest = null;
            HttpWebResponse webResponse = null;
            System.IO.StreamReader reader = null;
            System.IO.Stream stream = null;

            //Set to OK by default
            returnCode = HttpStatusCode.OK;

            bool hasBytes = false;
            byte[] byteArray = null;

            try
            {
                try
                {
                    webRequest = (HttpWebRequest)WebRequest.Create(requestURI);

                    webRequest.Method = "PUT";
                    // Put always sends form-encoded content, whatever IsWebMethod is and whatever
                    // the target uri.
                    webRequest.ContentType = "application/x-www-form-urlencoded";

                    if (!string.IsNullOrEmpty(postData))
                    {
                        byteArray = EncodePostData(postData, ref webRequest);
                        hasBytes = true;
                    }

                    switch (format.ToLower())
                    {
                        case "xml":
                            webRequest.Accept = "application/xml";
                            break;
                        case "json":
                            webRequest.Accept = "application/json";
                            break;

                    }

                    //Set any applicable Headers
                    if (Headers.Count > 0)
                    {
                        webRequest.Headers.Add(Headers);
                    }

                    if (hasBytes)
                    {
                        WritePostDataToStream(ref stream, ref webRequest, ref byteArray);
                    }


                    //Get the response
                    webResponse = (HttpWebResponse)webRequest.GetResponse();
                }
                catch (WebException webEx)
                {
                    // Handled as in Post: error statuses are returned with their body, and
                    // failures without a response are rethrown.
                    if (webEx.Response != null && webEx.Status == WebExceptionStatus.ProtocolError)
                    {
                        webResponse = (HttpWebResponse)webEx.Response;
                    }
                    else
                    {
                        throw;
                    }
                }
            }
            finally
            {
                if (webResponse != null)
                {
                    returnCode = webResponse.StatusCode;

                    //Get the Resulting stream

                    reader = new System.IO.StreamReader(webResponse.GetResponseStream());

                    //Pull out the Response Output
                    responseOutput = reader.ReadToEnd();

                    webResponse.Close();
                    reader.Close();
                }
            }

            return responseOutput;
            
        }

        #endregion

        #region DELETE

        /// <summary>
        /// The WebService Delete method for Resource manipulation on a Rest service
        /// </summary>
        /// <param name="uri">Resource URI</param>
        /// <param name="format">Return format of the response</param>
        /// <param name="returnCode">Return code of the entire method</param>
        /// <returns></returns>
        public string Delete(string uri, string format, out HttpStatusCode returnCode)
        {
             string responseOutput = string.Empty;
            Uri requestURI = new Uri(uri);

            HttpWebRequest webRequest = null;
            HttpWebResponse webResponse = null;
            System.IO.StreamReader reader = null;

            //Set to OK by default
            returnCode = HttpStatusCode.OK;

            try
            {
                webRequest = (HttpWebRequest)WebRequest.Create(requestURI);

                webRequest.Method = "DELETE";
                webRequest.ContentType = "application/x-www-form-urlencoded";

                switch (format.ToLower())
                {
                    case "xml":
                        webRequest.Accept = "application/xml";
                        break;
                    case "json":
                        webRequest.Accept = "application/json";
                        break;

                }

                //Set any applicable Headers
                if (Headers.Count > 0)
                {
                    webRequest.Headers.Add(Headers);
                }


                //Get the response
                try
                {
                    webResponse = (HttpWebResponse)webRequest.GetResponse();
                }
                catch (WebException webEx)
                {
                    // Handled as in Get: error statuses are returned with their body, and failures
                    // without a response are rethrown.
                    if (webEx.Response != null && webEx.Status == WebExceptionStatus.ProtocolError)
                    {
                        webResponse = (HttpWebResponse)webEx.Response;
                    }
                    else
                    {
                        throw;
                    }
                }
            }
            finally
            {
                if (webResponse != null)
                {
                    returnCode = webResponse.StatusCode;

                    //Get the Resulting stream
                    reader = new System.IO.StreamReader(webResponse.GetResponseStream());

                    //Pull out the Response Output
                    responseOutput = reader.ReadToEnd();

                    webResponse.Close();
                    reader.Close();
                }
            }

            return responseOutput;
        }

        #endregion

        #region POST helpers

        /// <summary>
        /// This method encodes the data in a POST so that it can be written to the headers
        /// of the Web service.
        /// </summary>
        /// <param name="postData">Actual post data</param>
        /// <param name="webRequest">Request being sent to the web service.</param>
        /// <returns></returns>
        private byte[] EncodePostData(string postData, ref HttpWebRequest webRequest)
        {
            byte[] byteArray = null;

            //Encode the data so that it can be posted acurately
            UTF8Encoding encoding = new UTF8Encoding();
            // ContentLength counts UTF-8 bytes, not characters. For example, "a=é" is 3 characters
            // but 4 bytes. This encoder writes no byte order mark.
            byteArray = encoding.GetBytes(postData);

            //Set the length in the header
            webRequest.ContentLength = byteArray.Length;

            return byteArray;
        }

        /// <summary>
        /// Write the Post data to the Request Stream
        /// </summary>
        /// <param name="stream"></param>
        /// <param name="webRequest"></param>
        /// <param name="bytes"></param>
        private void WritePostDataToStream(ref System.IO.Stream stream, ref HttpWebRequest webRequest, ref byte[] bytes)
        {
            //Write POST data
            stream = webRequest.GetRequestStream();
            // Exactly ContentLength bytes must be written. HttpWebRequest throws if the count
            // written differs from the length declared earlier.
            stream.Write(bytes, 0, bytes.Length);

            // Closing the stream completes the body before GetResponse is called. The caller's
            // stream variable is left holding this closed stream.
            stream.Close();
        }

        #endregion

        #region Trust SSL

        /// <summary>
        /// The <see cref="ValidateServerCertificate(object, X509Certificate, X509Chain, SslPolicyErrors)" />  
        /// method validates the SSL certificate presented for secure REST calls, accepting it only when
        /// the platform reports no policy errors.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="certificate"></param>
        /// <param name="chain"></param>
        /// <param name="sslPolicyErrors"></param>
        /// <returns></returns>
        public static bool ValidateServerCertificate(
            object sender,
            X509Certificate certificate,
            X509Chain chain,
            SslPolicyErrors sslPolicyErrors)
            {
                // The server certificate is accepted only when the platform reports no errors. A
                // name mismatch or an untrusted chain fails the request with a WebException whose
                // status is not ProtocolError, so the calling method rethrows it.
                return sslPolicyErrors == SslPolicyErrors.None;
            }
        #endregion
    }
}
