// Stand-in for the AtlasConnect server's IHE XDS.b repository and registry, which these machines
// lack. It does not speak XDS.b: it answers the stand-in client library in
// stubs/Atlas.IHE.XDSTransfer over plain HTTP (web.config maps Xds.ashx here), keeping documents
// in the users' folders of the data folder like FileTransfer does. Basic authentication against
// the users file; the operation and its arguments come in the query string:
//   POST ?op=provide&folder=F&name=N    body: the document; answers its id (the stored name)
//   GET  ?op=query&folder=F&id=I&pattern=P&patient=X   answers the ids found, one a line
//   GET  ?op=retrieve&folder=F&id=I     answers the document
//   POST ?op=confirm&folder=F&id=I      archives a retrieved document
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Web;

namespace AtlasConnectServer
{
    public partial class FileTransfer
    {
        public class XdsHandler : IHttpHandler
        {
            public bool IsReusable => true;

            public void ProcessRequest(HttpContext context)
            {
                HttpRequest request = context.Request;
                try
                {
                    string[] credentials = Encoding.UTF8.GetString(Convert.FromBase64String((request.Headers["Authorization"] ?? "Basic ").Substring(6))).Split(new[] { ':' }, 2);
                    AcUser user = Authenticate(credentials[0], credentials.Length > 1 ? credentials[1] : null);
                    string op = request.QueryString["op"];
                    lock (Sync)
                    {
                        Folder folder = ResolveFolder(user, request.QueryString["folder"], op == "provide");
                        string id = request.QueryString["id"];
                        switch (op)
                        {
                            case "provide":
                                string incoming = IncomingPath(user, folder, request.QueryString["name"]);
                                using (var file = File.Create(incoming))
                                    request.InputStream.CopyTo(file);
                                Publish(incoming, folder, request.QueryString["name"]);
                                context.Response.Write(FileNameOf(request.QueryString["name"]));
                                break;
                            case "query":
                                string patient = request.QueryString["patient"];
                                var ids = string.IsNullOrEmpty(id) ? ListFiles(folder, request.QueryString["pattern"]) : new[] { id }.Where(i => FindFile(folder, i) != null).ToArray();
                                foreach (string found in ids.Where(i => string.IsNullOrEmpty(patient) || patient == "*" || File.ReadAllText(FindFile(folder, i)).Contains(patient)))
                                    context.Response.Write(found + "\n");
                                break;
                            case "retrieve":
                                byte[] document = File.ReadAllBytes(FindFile(folder, id) ?? throw new FileNotFoundException("Document " + id + " not found."));
                                // Mono's BinaryWrite refuses an empty array: an empty document is sent as no body.
                                if (document.Length > 0)
                                    context.Response.BinaryWrite(document);
                                break;
                            case "confirm":
                                Archive(FindFile(folder, id) ?? throw new FileNotFoundException("Document " + id + " not found."), folder);
                                break;
                            default:
                                throw new ArgumentException("Unknown operation \"" + op + "\".");
                        }
                    }
                }
                catch (Exception ex)
                {
                    context.Response.Clear();
                    context.Response.StatusCode = ex is System.Web.Services.Protocols.SoapException ? 401 : ex is FileNotFoundException ? 404 : 400;
                    context.Response.Write(ex.Message);
                }
            }
        }
    }
}
