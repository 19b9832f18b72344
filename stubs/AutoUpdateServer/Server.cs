// Stand-in for the update server, which these machines lack: answers on 127.0.0.1 the token
// endpoint and the REST calls api/AutoUpdate/* that AtlasMaintenanceHost's UpdateApi makes.
//   mono bin/AutoUpdateServer.exe [--port N] [--data DATA_FOLDER]
// The data folder holds settings.json (read again for each request):
//   { "UserName": "updateuser", "Password": "updatepass",
//     "ScheduledUpdateTime": "yyyyMMddTHHmm" or "", "FrameworkPrerequisite": "4.6",
//     "UpdateType": "Full", "UpdateFile": "ACUpdate.zip" (a file of the data folder),
//     "UpdateVersionName": "1.1", "FileHash": the hash on record (computed from the file if absent) }
// and received/, where every call's JSON body is stored as <call>_<time>_<n>.json.
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Web;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace AutoUpdateServer
{
    /// <summary>
    /// Serves the update calls over a loopback HttpListener: Main reads --port and --data in pairs,
    /// then hands each request to the thread pool, where Serve rereads settings.json, takes the
    /// last path segment as the call name and answers JSON. A client must first POST the token call
    /// with the password grant, and the GUID it gets stays in the shared Tokens dictionary for the
    /// life of the process. Every other call must carry that GUID as a bearer header. Any method
    /// but POST gets 405, and any exception becomes a 500 carrying the exception's message, type
    /// and stack trace.
    /// </summary>
    public static class Program
    {
        private static readonly ConcurrentDictionary<string, bool> Tokens = new ConcurrentDictionary<string, bool>();
        private static string dataFolder;
        private static int received;

        public static void Main(string[] args)
        {
            int port = 8091;
            dataFolder = "/tmp/AutoUpdateServer";
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                if (args[i] == "--data") dataFolder = Path.GetFullPath(args[i + 1]);
            }
            Directory.CreateDirectory(Path.Combine(dataFolder, "received"));
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("Update server stand-in on http://127.0.0.1:" + port + "/, data in " + dataFolder);
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Serve(context));
            }
        }

        private static void Serve(HttpListenerContext context)
        {
            int status = 200;
            string reply;
            try
            {
                JObject settings = JObject.Parse(File.ReadAllText(Path.Combine(dataFolder, "settings.json")));
                string body = new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd();
                string call = context.Request.Url.AbsolutePath.TrimEnd('/');
                call = call.Substring(call.LastIndexOf('/') + 1);
                if (context.Request.HttpMethod != "POST")
                {
                    status = 405;
                    reply = Error("The requested resource does not support http method '" + context.Request.HttpMethod + "'.");
                }
                else if (call == "token")
                {
                    var form = HttpUtility.ParseQueryString(body);
                    if (form["grant_type"] == "password" && form["username"] == (string)settings["UserName"] && form["password"] == (string)settings["Password"])
                    {
                        string token = Guid.NewGuid().ToString("N");
                        Tokens[token] = true;
                        reply = JsonConvert.SerializeObject(new { access_token = token, token_type = "bearer", expires_in = 86399 });
                    }
                    else
                    {
                        status = 400;
                        reply = JsonConvert.SerializeObject(new { error = "invalid_grant", error_description = "The user name or password is incorrect." });
                    }
                }
                else if (!Authorized(context.Request))
                {
                    status = 401;
                    reply = Error("Authorization has been denied for this request.");
                }
                else
                {
                    File.WriteAllText(Path.Combine(dataFolder, "received", call + "_" + DateTime.Now.ToString("yyyyMMddHHmmssfff") + "_" + Interlocked.Increment(ref received) + ".json"), body);
                    switch (call)
                    {
                        case "SendClientSystemInfo":
                        case "SendAutoUpdateLogs":
                            reply = "true";
                            break;
                        case "CheckUpdateSchedule":
                            reply = JsonConvert.SerializeObject(new { ScheduledUpdateTime = (string)settings["ScheduledUpdateTime"] ?? "", FrameworkPrerequisite = (string)settings["FrameworkPrerequisite"] ?? "" });
                            break;
                        case "GetUpdateFile":
                            string file = Path.Combine(dataFolder, (string)settings["UpdateFile"] ?? "");
                            if (!File.Exists(file))
                            {
                                status = 404;
                                reply = Error("No update file is available for this client.");
                                break;
                            }
                            byte[] content = File.ReadAllBytes(file);
                            reply = JsonConvert.SerializeObject(new
                            {
                                updateType = (string)settings["UpdateType"],
                                updateFileName = Path.GetFileName(file),
                                updateVersionName = (string)settings["UpdateVersionName"],
                                FileHash = (string)settings["FileHash"] ?? Hash(content),
                                UpdateContentAsBase64 = Convert.ToBase64String(content),
                                currentClientVersion = (string)JObject.Parse(body)["ACClientVersion"]
                            });
                            break;
                        default:
                            status = 404;
                            reply = Error("No HTTP resource was found that matches the request URI '" + context.Request.Url + "'.");
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                status = 500;
                reply = JsonConvert.SerializeObject(new { Message = "An error has occurred.", ExceptionMessage = ex.Message, ExceptionType = ex.GetType().FullName, ex.StackTrace });
            }
            byte[] bytes = Encoding.UTF8.GetBytes(reply);
            context.Response.StatusCode = status;
            context.Response.ContentType = "application/json; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private static bool Authorized(HttpListenerRequest request)
        {
            string header = request.Headers["Authorization"] ?? "";
            return header.StartsWith("bearer ", StringComparison.OrdinalIgnoreCase) && Tokens.ContainsKey(header.Substring(7).Trim());
        }

        private static string Error(string message)
        {
            return JsonConvert.SerializeObject(new { Message = message });
        }

        /// <summary>The file's SHA-512 as the client compares it: the hash bytes read as UTF-8 text.</summary>
        private static string Hash(byte[] content)
        {
            using (SHA512 sha512 = new SHA512Managed())
                return Encoding.UTF8.GetString(sha512.ComputeHash(content));
        }
    }
}
