// Stand-in for the ASP.NET host (xsp4), which cannot start on this machine: a plain host for the web-use handler.
using System;
using System.IO;
using System.Net;
using System.Web;
using System.Web.Hosting;

namespace WebUse
{
    /// <summary>
    /// Serves this folder through Mono's ASP.NET runtime on 127.0.0.1 (`mono bin/WebUse.exe PORT`):
    /// the part of xsp4 that Debian 12's xsp4 cannot start (it fails loading its TLS types from
    /// Mono.Security). Requests run through HttpRuntime as under xsp4: web.config, the .ashx, bin/.
    /// </summary>
    public class Host : MarshalByRefObject
    {
        public static void Main(string[] args)
        {
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."));
            var host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), "/", root);
            host.Listen(args.Length > 0 ? int.Parse(args[0]) : 8090);
        }

        public void Listen(int port)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("serving " + HttpRuntime.AppDomainAppPath + " on 127.0.0.1:" + port);
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                try
                {
                    HttpRuntime.ProcessRequest(new ListenerRequest(context));
                }
                catch (Exception e)
                {
                    Console.WriteLine(e);
                    context.Response.Abort();
                }
            }
        }

        /// <summary>One listener request as ASP.NET reads it, the reply written back to the listener.</summary>
        private class ListenerRequest : SimpleWorkerRequest
        {
            private readonly HttpListenerContext _context;
            private byte[] _body;

            public ListenerRequest(HttpListenerContext context)
                : base(context.Request.Url.AbsolutePath.TrimStart('/'), context.Request.Url.Query.TrimStart('?'), TextWriter.Null)
            {
                _context = context;
            }

            public override string GetHttpVerbName() { return _context.Request.HttpMethod; }
            public override string GetKnownRequestHeader(int index) { return _context.Request.Headers[GetKnownRequestHeaderName(index)]; }
            public override string GetUnknownRequestHeader(string name) { return _context.Request.Headers[name]; }
            public override bool IsEntireEntityBodyIsPreloaded() { return true; }

            public override byte[] GetPreloadedEntityBody()
            {
                if (_body == null)
                {
                    var memory = new MemoryStream();
                    _context.Request.InputStream.CopyTo(memory);
                    _body = memory.ToArray();
                }
                return _body;
            }

            public override void SendStatus(int statusCode, string statusDescription) { _context.Response.StatusCode = statusCode; }
            public override void SendKnownResponseHeader(int index, string value) { SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value); }

            public override void SendUnknownResponseHeader(string name, string value)
            {
                if (name == "Content-Length") _context.Response.ContentLength64 = long.Parse(value);
                else if (name == "Content-Type") _context.Response.ContentType = value;
                else if (name != "Transfer-Encoding" && name != "Connection") _context.Response.AddHeader(name, value);
            }

            public override void SendResponseFromMemory(byte[] data, int length) { _context.Response.OutputStream.Write(data, 0, length); }
            public override void EndOfRequest() { _context.Response.Close(); }
        }
    }
}
