// Stand-in for the maker's IHE XDS.b client library Atlas.IHE.XDSTransfer, which is not in the
// repository. A real XDS.b stack (ebXML registry queries, MTOM) would outgrow its callers, so this
// one talks plain HTTP to the repository and registry stand-in of stubs/AtlasConnectServer
// (Xds.cs): provide a document, query the registry for document ids, retrieve and confirm each.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Xsl;
using Atlas.IHE.XDSTransfer.Entity;
using CyveLor;

namespace Atlas.IHE.XDSTransfer
{
    public static class IheHelper
    {
        public enum IheMode { Push, Pull, ProvideAndRegister, RetrieveDocumentSet }

        public enum ValidX509 { MatchX509, NoX509ClientCertificate, ValidOrNoClientCertificate, X509ClientCertificateNotFound }

        /// <summary>
        /// Looks in this machine's certificate stores for the client certificate that the service
        /// config names (X509ClientCertificate, a subject name or thumbprint). None named counts as
        /// valid. The service's modes (Push, Pull) and the client's get their own answers.
        /// </summary>
        public static ValidX509 TestCertificate(string url, IheMode mode)
        {
            var config = new XmlDocument();
            config.Load(AppDomain.CurrentDomain.BaseDirectory + "\\AtlasConnectService.exe.config");
            string name = (config.SelectSingleNode("configuration/appSettings/add[@key='X509ClientCertificate']/@value")?.Value ?? string.Empty).Trim();
            bool found = name == string.Empty || new[] { StoreLocation.CurrentUser, StoreLocation.LocalMachine }.Any(location =>
            {
                var store = new X509Store(StoreName.My, location);
                store.Open(OpenFlags.ReadOnly);
                try
                {
                    return store.Certificates.Cast<X509Certificate2>().Any(c => c.Thumbprint.Equals(name, StringComparison.OrdinalIgnoreCase) || c.Subject.IndexOf(name, StringComparison.OrdinalIgnoreCase) >= 0);
                }
                finally
                {
                    store.Close();
                }
            });
            if (mode == IheMode.Push || mode == IheMode.Pull)
                return found ? ValidX509.MatchX509 : ValidX509.NoX509ClientCertificate;
            return found ? ValidX509.ValidOrNoClientCertificate : ValidX509.X509ClientCertificateNotFound;
        }

        internal static WebClient Client(string userName, string password, bool noProxy, bool defaultProxy, bool manualProxy, string proxyAddress, int proxyPort, string proxyUser, string proxyPassword)
        {
            var client = new WebClient();
            client.Headers[HttpRequestHeader.Authorization] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(userName + ":" + password));
            if (manualProxy && !string.IsNullOrEmpty(proxyAddress))
                client.Proxy = new WebProxy(proxyAddress, proxyPort) { Credentials = string.IsNullOrEmpty(proxyUser) ? null : new NetworkCredential(proxyUser, proxyPassword) };
            else if (!defaultProxy || noProxy)
                client.Proxy = null;
            return client;
        }

        internal static string Address(string url, string operation, string folder, string id, string extra = "")
        {
            return url + "?op=" + operation + "&folder=" + Uri.EscapeDataString(folder ?? string.Empty) + "&id=" + Uri.EscapeDataString(id ?? string.Empty) + extra;
        }

        /// <summary>Runs action up to holdDownLoop + 1 times, sleeping between failures; the last failure is thrown.</summary>
        internal static void Retry(int holdDownLoop, int loopWaitTime, Action action)
        {
            for (int attempt = 0; ; attempt++)
            {
                try
                {
                    action();
                    return;
                }
                catch (Exception) when (attempt < holdDownLoop)
                {
                    Thread.Sleep(loopWaitTime);
                }
            }
        }

        internal static string Rename(string fileName, string matchPattern, string renamePattern)
        {
            return string.IsNullOrEmpty(matchPattern) ? fileName : Utils.RenameFileEx(fileName, matchPattern, renamePattern ?? string.Empty);
        }
    }
}

namespace Atlas.IHE.XDSTransfer.Entity
{
    public enum Xds_PullMode { ValidatePatient, Xds, Mpq, Xca }

    public class ProvideAndRegisterEntity
    {
        public string Url { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string ProvideAndRegisterUrl { get; set; }
        public string XdsTemplate { get; set; }
        public string DocRepository { get; set; }
        public string DocFilePath { get; set; }
        public string DocArchiveDirectory { get; set; }
        public string MatchPattern { get; set; }
        public string RenamePattern { get; set; }
        public int ArchiveMode { get; set; }
        public bool NoProxy { get; set; }
        public bool DefaultProxy { get; set; }
        public bool ManualProxy { get; set; }
        public string ProxyAddress { get; set; }
        public int ProxyPort { get; set; }
        public string ProxyUser { get; set; }
        public string ProxyPassword { get; set; }
        public string ShuttleName { get; set; }
        public int ThresholdLimitToArchive { get; set; }
        public int HoldDownLoop { get; set; }
        public string ProcessName { get; set; }
        public string SiteID { get; set; }
        public bool ExceptionsMode { get; set; }
        public bool TransLogMode { get; set; }
        public bool DebugMode { get; set; }
        public int LoopWaitTime { get; set; }
    }

    public class RetrieveDocumentEntity
    {
        public string Url { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string RegistryStoredQueryUrl { get; set; }
        public string RetrieveDocumentSetUrl { get; set; }
        public string RepositoryUniqueID { get; set; }
        public string DocumentEntryUniqueId { get; set; }
        public string PatientId { get; set; }
        public Xds_PullMode XdsPullMode { get; set; }
        public string DocFileDirectory { get; set; }
        public string TempExtension { get; set; }
        public string RemotePullFolder { get; set; }
        public string MatchPattern { get; set; }
        public string RenamePattern { get; set; }
        public string SearchPattern { get; set; }
        public bool NoProxy { get; set; }
        public bool dProxy { get; set; }
        public bool mProxy { get; set; }
        public string mAddress { get; set; }
        public int mPort { get; set; }
        public string pUser { get; set; }
        public string pPassword { get; set; }
        public string ShuttleName { get; set; }
        public int HoldDownLoop { get; set; }
        public string ProcessName { get; set; }
        public string SiteID { get; set; }
        public bool ExceptionsMode { get; set; }
        public bool TransLogMode { get; set; }
        public bool DebugMode { get; set; }
    }
}

namespace Atlas.IHE.XDSTransfer.PnR
{
    public class ProvideAndRegister
    {
        /// <summary>
        /// Sends the document (rendered through the XdsTemplate stylesheet when one is given) to
        /// the repository, then archives or deletes it as ArchiveMode says. Throws when the
        /// repository refuses it HoldDownLoop + 1 times.
        /// </summary>
        public static void ProvideAndRegisterDocument(ProvideAndRegisterEntity entity)
        {
            byte[] document = File.ReadAllBytes(entity.DocFilePath);
            if (!string.IsNullOrWhiteSpace(entity.XdsTemplate))
            {
                var template = new XslCompiledTransform();
                template.Load(entity.XdsTemplate);
                using (var input = XmlReader.Create(new MemoryStream(document)))
                using (var output = new MemoryStream())
                {
                    template.Transform(input, null, output);
                    document = output.ToArray();
                }
            }
            string name = IheHelper.Rename(Path.GetFileName(entity.DocFilePath), entity.MatchPattern, entity.RenamePattern);
            IheHelper.Retry(entity.HoldDownLoop, entity.LoopWaitTime, () =>
            {
                using (WebClient client = IheHelper.Client(entity.UserName, entity.Password, entity.NoProxy, entity.DefaultProxy, entity.ManualProxy, entity.ProxyAddress, entity.ProxyPort, entity.ProxyUser, entity.ProxyPassword))
                    client.UploadData(IheHelper.Address(entity.ProvideAndRegisterUrl, "provide", entity.DocRepository, null, "&name=" + Uri.EscapeDataString(name)), document);
            });
            // Archive modes 3 and 4 archive each file as modes 0 and 1 do; zipping comes later.
            int mode = entity.ArchiveMode == 3 ? 0 : entity.ArchiveMode == 4 ? 1 : entity.ArchiveMode;
            Utils.ArchiveFile(entity.ShuttleName, entity.ProcessName, (entity.DocArchiveDirectory ?? string.Empty).TrimEnd('\\') + "\\" + Path.GetFileName(entity.DocFilePath), entity.DocFilePath, mode.ToString(), entity.ThresholdLimitToArchive, entity.HoldDownLoop, entity.LoopWaitTime);
        }
    }
}

namespace Atlas.IHE.XDSTransfer.Retrieve
{
    public class QueryRetrieve
    {
        public delegate void RetrieveDocEventHandler(long currentSize, string fileName, long fileSize);

        /// <summary>Raised for each document stored in DocFileDirectory.</summary>
        public static event RetrieveDocEventHandler RetrieveDocEvent;

        /// <summary>
        /// Asks the registry for the documents (the one DocumentEntryUniqueId names, else those of
        /// RemotePullFolder matching SearchPattern and PatientId), stores each in DocFileDirectory
        /// through TempExtension under its renamed name, and confirms it; count is the number stored.
        /// </summary>
        public static void RetrieveDocument(RetrieveDocumentEntity entity, ref int count)
        {
            count = 0;
            string[] ids = null;
            Func<WebClient> client = () => IheHelper.Client(entity.UserName, entity.Password, entity.NoProxy, entity.dProxy, entity.mProxy, entity.mAddress, entity.mPort, entity.pUser, entity.pPassword);
            IheHelper.Retry(entity.HoldDownLoop, 0, () =>
            {
                using (WebClient registry = client())
                    ids = registry.DownloadString(IheHelper.Address(entity.RegistryStoredQueryUrl, "query", entity.RemotePullFolder, entity.DocumentEntryUniqueId,
                        "&pattern=" + Uri.EscapeDataString(entity.SearchPattern ?? string.Empty) + "&patient=" + Uri.EscapeDataString(entity.PatientId ?? string.Empty)))
                        .Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            });
            foreach (string id in ids)
            {
                string target = entity.DocFileDirectory + "\\" + IheHelper.Rename(id, entity.MatchPattern, entity.RenamePattern);
                string temp = target + entity.TempExtension;
                byte[] document = null;
                IheHelper.Retry(entity.HoldDownLoop, 0, () =>
                {
                    using (WebClient repository = client())
                        document = repository.DownloadData(IheHelper.Address(entity.RetrieveDocumentSetUrl, "retrieve", entity.RemotePullFolder, id));
                    File.WriteAllBytes(temp, document);
                    if (File.Exists(target))
                        File.Delete(target);
                    File.Move(temp, target);
                    using (WebClient repository = client())
                        repository.UploadData(IheHelper.Address(entity.RetrieveDocumentSetUrl, "confirm", entity.RemotePullFolder, id), new byte[0]);
                });
                count++;
                RetrieveDocEvent?.Invoke(document.Length, Path.GetFileName(target), document.Length);
            }
        }
    }
}
