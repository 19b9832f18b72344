// Stand-in for the AtlasConnect server, which these machines lack: a small web server for it.
// Debian's xsp4 (mono-xsp4 4.2) does not start under Debian's Mono 6.8: its Mono.WebServer.XSP
// types use Mono.Security.Protocol.Tls, which Mono 6 no longer has (TypeLoadException). This host
// does what xsp4 would: it makes an ASP.NET application of the site folder (System.Web's
// ApplicationHost, so FileTransfer.asmx, web.config and bin/ work as under xsp4) and passes it
// the requests an HttpListener receives on 127.0.0.1.
//   mono bin/AtlasConnectServer.dll [--port N] [--root SITE_FOLDER]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace AtlasConnectServer
{
    public static class Program
    {
        private static readonly object HostLock = new object();
        private static AspNetHost host;
        private static string root;

        public static int Main(string[] args)
        {
            int port = 8090;
            root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."));
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                else if (args[i] == "--root") root = Path.GetFullPath(args[i + 1]);
                else { Console.Error.WriteLine("usage: mono AtlasConnectServer.dll [--port N] [--root SITE_FOLDER]"); return 2; }
            }

            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Prefixes.Add("http://localhost:" + port + "/");
            listener.Start();
            GetHost();
            Console.WriteLine("AtlasConnect server stand-in: http://127.0.0.1:" + port + "/FileTransfer.asmx (site " + root + ")");

            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Serve(context));
            }
        }

        private static AspNetHost GetHost()
        {
            lock (HostLock)
            {
                if (host == null)
                    host = (AspNetHost)ApplicationHost.CreateApplicationHost(typeof(AspNetHost), "/", root);
                return host;
            }
        }

        private static void Serve(HttpListenerContext context)
        {
            try
            {
                HttpListenerRequest request = context.Request;
                var req = new HostRequest
                {
                    Method = request.HttpMethod,
                    RawUrl = request.RawUrl,
                    Protocol = "HTTP/" + request.ProtocolVersion,
                    RemoteAddress = request.RemoteEndPoint.Address.ToString(),
                    RemotePort = request.RemoteEndPoint.Port,
                    LocalAddress = request.LocalEndPoint.Address.ToString(),
                    LocalPort = request.LocalEndPoint.Port,
                };
                foreach (string name in request.Headers.AllKeys)
                {
                    req.HeaderNames.Add(name);
                    req.HeaderValues.Add(request.Headers[name]);
                }
                using (var body = new MemoryStream())
                {
                    request.InputStream.CopyTo(body);
                    req.Body = body.ToArray();
                }

                HostResponse resp;
                try
                {
                    resp = GetHost().Process(req);
                }
                catch (Exception ex) when (ex is AppDomainUnloadedException || ex is System.Runtime.Remoting.RemotingException)
                {
                    // ASP.NET unloaded its application domain (e.g. web.config or bin/ changed): start it again.
                    lock (HostLock) host = null;
                    // The request is retried once on a fresh host. If that also fails, the outer
                    // catch logs the error and answers 500.
                    resp = GetHost().Process(req);
                }

                HttpListenerResponse response = context.Response;
                response.StatusCode = resp.Status;
                if (!string.IsNullOrEmpty(resp.StatusText))
                    response.StatusDescription = resp.StatusText;
                for (int i = 0; i < resp.HeaderNames.Count; i++)
                {
                    string name = resp.HeaderNames[i], value = resp.HeaderValues[i];
                    // ASP.NET's framing headers are not copied. HttpListener writes its own
                    // Content-Length from ContentLength64 and handles connection headers itself,
                    // and any header that HttpListener refuses to add is dropped without notice.
                    if (name.Equals("Content-Length", StringComparison.OrdinalIgnoreCase) || name.Equals("Transfer-Encoding", StringComparison.OrdinalIgnoreCase)
                        || name.Equals("Connection", StringComparison.OrdinalIgnoreCase) || name.Equals("Keep-Alive", StringComparison.OrdinalIgnoreCase))
                        continue;
                    if (name.Equals("Content-Type", StringComparison.OrdinalIgnoreCase))
                        response.ContentType = value;
                    else
                        try { response.Headers.Add(name, value); } catch (ArgumentException) { }
                }
                response.ContentLength64 = resp.Body.Length;
                response.OutputStream.Write(resp.Body, 0, resp.Body.Length);
                response.Close();
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(DateTime.Now.ToString("s") + " request failed: " + ex);
                try { context.Response.StatusCode = 500; context.Response.Close(); } catch { }
            }
        }
    }

    [Serializable]
    public class HostRequest
    {
        public string Method, RawUrl, Protocol, RemoteAddress, LocalAddress;
        public int RemotePort, LocalPort;
        public List<string> HeaderNames = new List<string>(), HeaderValues = new List<string>();
        public byte[] Body;
    }

    [Serializable]
    public class HostResponse
    {
        public int Status = 200;
        public string StatusText;
        public List<string> HeaderNames = new List<string>(), HeaderValues = new List<string>();
        public byte[] Body = new byte[0];
    }

    /// <summary>Lives in the ASP.NET application domain; runs one request through HttpRuntime.</summary>
    public class AspNetHost : MarshalByRefObject
    {
        /// <summary>
        /// A null lease keeps the remoting proxy cached in Program valid for the life of the
        /// process, so it does not expire after idle time.
        /// </summary>
        public override object InitializeLifetimeService() { return null; }

        public HostResponse Process(HostRequest req)
        {
            var wr = new WorkerRequest(req);
            HttpRuntime.ProcessRequest(wr);
            // ProcessRequest can return before the response is complete. Waiting for EndOfRequest
            // makes sure Output holds the whole body before it is copied and returned across the
            // application domain boundary.
            wr.Done.WaitOne();
            wr.Response.Body = wr.Output.ToArray();
            return wr.Response;
        }
    }

    internal class WorkerRequest : SimpleWorkerRequest
    {
        private readonly HostRequest req;
        private readonly string path, query;
        public readonly HostResponse Response = new HostResponse();
        public readonly MemoryStream Output = new MemoryStream();
        public readonly ManualResetEvent Done = new ManualResetEvent(false);

        public WorkerRequest(HostRequest req) : base(PagePart(req.RawUrl), QueryPart(req.RawUrl), TextWriter.Null)
        {
            this.req = req;
            path = Uri.UnescapeDataString(PathPart(req.RawUrl));
            query = QueryPart(req.RawUrl);
        }

        private static string PathPart(string rawUrl) { int q = rawUrl.IndexOf('?'); return q < 0 ? rawUrl : rawUrl.Substring(0, q); }
        private static string QueryPart(string rawUrl) { int q = rawUrl.IndexOf('?'); return q < 0 ? string.Empty : rawUrl.Substring(q + 1); }
        private static string PagePart(string rawUrl) { return Uri.UnescapeDataString(PathPart(rawUrl)).TrimStart('/'); }

        public override string GetUriPath() { return path; }
        public override string GetQueryString() { return query; }
        public override string GetRawUrl() { return req.RawUrl; }
        public override string GetHttpVerbName() { return req.Method; }
        public override string GetHttpVersion() { return req.Protocol; }
        public override string GetRemoteAddress() { return req.RemoteAddress; }
        public override int GetRemotePort() { return req.RemotePort; }
        public override string GetLocalAddress() { return req.LocalAddress; }
        public override int GetLocalPort() { return req.LocalPort; }

        public override string GetKnownRequestHeader(int index)
        {
            return Header(GetKnownRequestHeaderName(index));
        }

        public override string GetUnknownRequestHeader(string name) { return Header(name); }

        public override string[][] GetUnknownRequestHeaders()
        {
            var list = new List<string[]>();
            for (int i = 0; i < req.HeaderNames.Count; i++)
                if (GetKnownRequestHeaderIndex(req.HeaderNames[i]) < 0)
                    list.Add(new[] { req.HeaderNames[i], req.HeaderValues[i] });
            return list.ToArray();
        }

        private string Header(string name)
        {
            for (int i = 0; i < req.HeaderNames.Count; i++)
                if (string.Equals(req.HeaderNames[i], name, StringComparison.OrdinalIgnoreCase))
                    return req.HeaderValues[i];
            return null;
        }

        public override byte[] GetPreloadedEntityBody() { return req.Body; }
        /// <summary>
        /// Serve has already read the whole request body into memory, so ASP.NET takes it from
        /// GetPreloadedEntityBody and ReadEntityBody has nothing more to give.
        /// </summary>
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }
        public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

        public override void SendStatus(int statusCode, string statusDescription)
        {
            Response.Status = statusCode;
            Response.StatusText = statusDescription;
        }

        public override void SendKnownResponseHeader(int index, string value)
        {
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
        }

        public override void SendUnknownResponseHeader(string name, string value)
        {
            Response.HeaderNames.Add(name);
            Response.HeaderValues.Add(value);
        }

        public override void SendResponseFromMemory(byte[] data, int length) { Output.Write(data, 0, length); }

        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            using (var fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                fs.Seek(offset, SeekOrigin.Begin);
                var buffer = new byte[length < 0 ? fs.Length - offset : length];
                int n = fs.Read(buffer, 0, buffer.Length);
                Output.Write(buffer, 0, n);
            }
        }

        public override void FlushResponse(bool finalFlush) { }
        public override void EndOfRequest() { Done.Set(); }
    }
}
