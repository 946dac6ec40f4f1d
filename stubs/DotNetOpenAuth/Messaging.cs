// Stand-in for the DotNetOpenAuth library (not served by the package registry here): only the members the parts call.
using System;
using System.IO;
using System.Net;

namespace DotNetOpenAuth.Messaging
{
    [Flags]
    public enum HttpDeliveryMethods
    {
        None = 0,
        AuthorizationHeaderRequest = 1,
        GetRequest = 2,
        PostRequest = 4,
        PutRequest = 8,
        DeleteRequest = 16,
        HeadRequest = 32,
    }

    /// <summary>A URL with the HTTP method and the way the OAuth parameters travel.</summary>
    public class MessageReceivingEndpoint
    {
        public MessageReceivingEndpoint(string locationUri, HttpDeliveryMethods method)
            : this(new Uri(locationUri), method)
        {
        }

        public MessageReceivingEndpoint(Uri location, HttpDeliveryMethods method)
        {
            Location = location;
            AllowedMethods = method;
        }

        public Uri Location { get; private set; }
        public HttpDeliveryMethods AllowedMethods { get; private set; }

        /// <summary>The HTTP verb named by the flags.</summary>
        public string HttpMethod
        {
            get
            {
                if ((AllowedMethods & HttpDeliveryMethods.PostRequest) != 0) return "POST";
                if ((AllowedMethods & HttpDeliveryMethods.PutRequest) != 0) return "PUT";
                if ((AllowedMethods & HttpDeliveryMethods.DeleteRequest) != 0) return "DELETE";
                if ((AllowedMethods & HttpDeliveryMethods.HeadRequest) != 0) return "HEAD";
                return "GET";
            }
        }
    }

    /// <summary>A received HTTP response, error statuses included; the body is read at once, so
    /// the connection goes back to the pool whether or not the caller closes the stream.</summary>
    public class IncomingWebResponse
    {
        private StreamReader _reader;

        public IncomingWebResponse(HttpWebResponse response)
        {
            Status = response.StatusCode;
            Headers = response.Headers;
            var body = new MemoryStream();
            using (response)
            {
                response.GetResponseStream().CopyTo(body);
            }
            body.Position = 0;
            ResponseStream = body;
        }

        public HttpStatusCode Status { get; private set; }
        public WebHeaderCollection Headers { get; private set; }
        public Stream ResponseStream { get; private set; }

        /// <summary>One reader over the body, the same on every call.</summary>
        public StreamReader GetResponseReader()
        {
            return _reader ?? (_reader = new StreamReader(ResponseStream));
        }
    }

    /// <summary>Marks a property that travels in a message.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class MessagePartAttribute : Attribute
    {
    }
}
