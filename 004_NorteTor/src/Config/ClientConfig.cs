/*
 * Provides client service settings through properties that are mostly read lazily. Most of them
 * are backed by a nullable or reference field that keeps the value after the first lookup that
 * gives one, so later reads skip the configuration source. The constructor first fills the proxy
 * fields from a separate config file beside the executable. The proxy getters fall back to the
 * process's own app settings only for keys that file lacked. Other settings come from
 * ConfigurationManager.AppSettings on first read, while the service key is read from yet another
 * config file and prefixed to form the service names.
 */
using System;
using System.Configuration;
using System.Reflection;
using System.Xml;
using NorteTor.Config;

namespace NorteTor.Config
{
    /// <summary>
    /// Each lazy getter tests its protected backing field before looking anything up, so a derived
    /// class that assigns a field first replaces what the getter would read. A lookup that yields
    /// null (a missing key) leaves the field empty, so that lookup repeats on every read until it
    /// yields a value.
    /// </summary>
    public class ClientConfig : IServiceConfig
    {
        public ClientConfig()
        {
            // Proxy values are pre-filled from ZalveTor.exe.config beside the
            // executable, so the proxy getters return those values instead of the running
            // process's own app settings.
            LoadProxyValues();

        }

        /// <summary>
        /// Reads appSettings from ZalveTor.exe.config directly. A missing file or a
        /// missing appSettings element throws here, so the constructor fails. Keys not listed below
        /// are ignored, and a repeated key keeps its last value.
        /// </summary>
        private void LoadProxyValues()
        {
            // The path is BaseDirectory followed by a backslash and the file name, and the file is
            // loaded from disk on every construction.
            string appConfigFile = AppDomain.CurrentDomain.BaseDirectory + "\\ZalveTor.exe.config";
            var xDoc = new XmlDocument();
            xDoc.Load(appConfigFile);
            // Only the first appSettings element in the document is scanned, and only its direct
            // children.
            var nodes = xDoc.GetElementsByTagName("appSettings")[0].ChildNodes;
            foreach (XmlNode node in nodes)
            {
                // Comment and whitespace nodes are skipped by this test. An element with no key
                // attribute makes the indexer return null, so the .Value access throws.
                if (node.NodeType == XmlNodeType.Element)
                {
                    if (node.Attributes["key"].Value == "NO_PROXY")
                    {
                        // Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                        // other text throws FormatException and construction fails.
                        this.noProxy= Convert.ToBoolean(node.Attributes["value"].Value);
                    }
                    else if (node.Attributes["key"].Value =="DEFAULT_PROXY")
                    {
                        this.defaultProxy = Convert.ToBoolean(node.Attributes["value"].Value);
                    }
                    else if (node.Attributes["key"].Value == "MANUAL_PROXY")
                    {
                        this.manualProxy = Convert.ToBoolean(node.Attributes["value"].Value);
                    }
                    else if (node.Attributes["key"].Value == "PROXYADDRESS")
                    {
                        // Unlike the port, the address, user name and password are stored
                        // untrimmed. An empty value is kept as an empty string, which is non-null,
                        // so the getter never falls back to app settings for it.
                        this.proxyAddress = node.Attributes["value"].Value;
                    }
                    else if (node.Attributes["key"].Value == "PROXY_PORT")
                    {
                        // The value is trimmed and a blank one becomes "0", so " 8080 " gives 8080
                        // and "" gives 0. Non-numeric text throws FormatException.
                        this.proxyPort = Convert.ToInt32(node.Attributes["value"].Value.Trim() == string.Empty ? "0" : node.Attributes["value"].Value.Trim());
                    }
                    else if (node.Attributes["key"].Value == "PROXY_USERNAME")
                    {
                        this.proxyUserName= node.Attributes["value"].Value;
                    }
                    else if (node.Attributes["key"].Value == "PROXY_PASSWORD")
                    {
                        this.proxyPassword = node.Attributes["value"].Value;
                    }
                }
            }
        }

        protected bool? noProxy;
        public bool NoProxy
        {
            get
            {
                // Reached only when the constructor found no NO_PROXY key. Convert.ToBoolean
                // returns false for a missing setting, and that false is then cached.
                if (!this.noProxy.HasValue)
                {
                    this.noProxy =Convert.ToBoolean(ConfigurationManager.AppSettings["NO_PROXY"]);
                }
                return this.noProxy.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? defaultProxy;
        public bool DefaultProxy
        {
            get
            {
                // Works like NoProxy: a missing key caches false, while unrecognised text throws,
                // and since nothing is cached it throws again on every read.
                if (!this.defaultProxy.HasValue)
                {
                    this.defaultProxy = Convert.ToBoolean(ConfigurationManager.AppSettings["DEFAULT_PROXY"]);
                }
                return this.defaultProxy.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? manualProxy;
        public bool ManualProxy
        {
            get
            {
                if (!this.manualProxy.HasValue)
                {
                    this.manualProxy = Convert.ToBoolean(ConfigurationManager.AppSettings["MANUAL_PROXY"]);
                }
                return this.manualProxy.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string proxyAddress;
        public string ProxyAddress
        {
            get
            {
                // A null test is used here, so a key missing from both sources is looked up again
                // on each read, while an empty string is cached.
                if (this.proxyAddress ==null )
                {
                    this.proxyAddress = ConfigurationManager.AppSettings["PROXYADDRESS"];
                }
                return this.proxyAddress;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected int? proxyPort;
        public int ProxyPort
        {
            get
            {
                if (!this.proxyPort.HasValue)
                {
                    // A missing or blank value becomes 0, as in the constructor.
                    var portSetting= ConfigurationManager.AppSettings["PROXY_PORT"];
                    // A missing key gives null, and null does not equal string.Empty, so null
                    // reaches Convert.ToInt32, which returns 0. Spaces around a non-blank number
                    // are accepted by the parse.
                    this.proxyPort=Convert.ToInt32(portSetting?.Trim()==string.Empty?"0":portSetting);
                }

                return this.proxyPort.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string proxyUserName;
        public string ProxyUserName
        {
            get
            {
                if (this.proxyUserName ==null)
                {
                    this.proxyUserName= ConfigurationManager.AppSettings["PROXY_USERNAME"];
                }
                return this.proxyUserName;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string proxyPassword;
        public string ProxyPassword
        {
            get
            {
                if (this.proxyPassword==null)
                {
                    this.proxyPassword = ConfigurationManager.AppSettings["PROXY_PASSWORD"];
                }
                return this.proxyPassword;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public string Shuttles
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected Version acClientVersion;
        public Version ACClientVersion
        {
            get
            {
                if (this.acClientVersion == null)
                {
                    // The version comes from the assembly that contains this class, not from any
                    // config value, and it is read once.
                    this.acClientVersion = Assembly.GetExecutingAssembly().GetName().Version;
                }
                return this.acClientVersion;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string atlasServiceKey;
        public string AtlasServiceKey
        {
            get
            {
                if (this.atlasServiceKey == null)
                {
                    // Reads appSettings from a second config file beside the executable. The file
                    // is reread on each call until a key is found, and a missing file or
                    // appSettings element throws from this getter.
                    string appConfigFile = AppDomain.CurrentDomain.BaseDirectory + "\\AtlasConnectService.exe.config"; ;
                    XmlDocument xDoc = new XmlDocument();
                    xDoc.Load(appConfigFile);
                    var nodes = xDoc.GetElementsByTagName("appSettings")[0].ChildNodes;
                    foreach (XmlNode node in nodes)
                    {
                        // Matching "add" by lowercased local name skips comment and text nodes. If
                        // several elements carry this key the last one wins, and if none does the
                        // field stays null.
                        if (node.LocalName.ToLower() == "add")
                        {
                            if (node.Attributes["key"].Value == "AtlasServiceKey")
                            {
                                atlasServiceKey = node.Attributes["value"].Value;
                            }
                        }
                    }
                }
                return this.atlasServiceKey;

            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string acClientServiceName;
        public string ACClientServiceName
        {
            get
            {
                if (acClientServiceName == null)
                {
                    // String concatenation treats a null key as empty, so with no key found the
                    // name is cached as just the prefix and stays that way. A key of "7" gives
                    // "AtlasConnect7".
                    acClientServiceName = "AtlasConnect" + this.AtlasServiceKey;
                }
                return this.acClientServiceName;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string acCompressServiceName;
        public string ACCompressServiceName
        {
            get
            {
                if (acCompressServiceName==null)
                {
                    // Built the same way as ACClientServiceName, so for a given key the client,
                    // compress and update names are the same string.
                    acCompressServiceName ="AtlasConnect"+this.AtlasServiceKey;
                }
                return this.acCompressServiceName;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string acUpdateServiceName;
        public string ACUpdateServiceName
        {
            get
            {
                if (acUpdateServiceName==null)
                {
                    acUpdateServiceName = "AtlasConnect" + this.AtlasServiceKey;
                }
                return this.acUpdateServiceName;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected int? loopWaitTime;
        public int LoopWaitTime
        {
            get
            {
                
                if (!this.loopWaitTime.HasValue)
                {
                    
                    try
                    {
                        // The setting is in seconds and is stored in milliseconds, so "5" gives
                        // 5000. A missing key converts to 0, which gives a 0 ms wait, not the
                        // default.
                        this.loopWaitTime= Convert.ToInt32(ConfigurationManager.AppSettings["LOOP_WAIT_TIME"]) * 1000;
                    }
                    catch
                    {
                        // Non-numeric or out-of-range text lands here and gives 2000 ms.
                        this.loopWaitTime = 2  *1000;
                    }
                }

                return this.loopWaitTime.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? activateIheITI;
        public bool ActivateIheITI
        {
            get
            {
                if (!this.activateIheITI.HasValue)
                {
                    bool val = false;
                    // TryParse accepts "true" or "false" in any case, with surrounding spaces. It
                    // leaves val false for a missing or unparsable setting, so this getter never
                    // throws.
                    bool.TryParse(ConfigurationManager.AppSettings["Activate_IHE_ITI"], out val);
                    this.activateIheITI = val;

                }
                return this.activateIheITI.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public string IheAttachmentFolder
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? encryptConfiguration;
        public bool EncryptConfiguration
        {
            get
            {
                if (!this.encryptConfiguration.HasValue)
                {
                    bool val = false;
                    // Same TryParse pattern as ActivateIheITI: anything but a recognised boolean
                    // reads as false and is cached.
                    bool.TryParse(ConfigurationManager.AppSettings["ENCRYPT_CONFIGURATION"], out val);
                    this.encryptConfiguration = val;

                }
                return this.encryptConfiguration.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string x509ServerCertificate;
        public string X509ServerCertificate
        {
            get
            {
                if (x509ServerCertificate==null)
                {
                    // Cached only when the key exists; a missing key is looked up again on each
                    // read.
                    x509ServerCertificate= ConfigurationManager.AppSettings["X509ServerCertificate"];
                }
                return x509ServerCertificate;
            }
            set
            {
                throw new NotImplementedException();
            }
        }


        protected string x509ClientCertificate;
        public string X509ClientCertificate
        {
            get
            {
                if (x509ClientCertificate==null)
                {
                    x509ClientCertificate = ConfigurationManager.AppSettings["X509ClientCertificate"];
                }
                return x509ClientCertificate;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? enableX509Message;
        public bool EnableX509Message
        {
            get
            {
                if (!this.enableX509Message.HasValue)
                {
                    bool val = false;
                    bool.TryParse(ConfigurationManager.AppSettings["EnableX509Message"], out val);
                    this.enableX509Message = val;

                }
                return this.enableX509Message.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? enableAtnaLogging;
        public bool EnableAtnaLogging
        {
            get
            {
                if (!this.enableAtnaLogging.HasValue)
                {
                    bool val = false;
                    bool.TryParse(ConfigurationManager.AppSettings["ENABLE_ATNA_LOGGING"], out val);
                    this.enableAtnaLogging = val;

                }
                return this.enableAtnaLogging.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected long? diskspaceAlertMargin;
        public long DiskSpaceAlertMargin
        {
            get
            {
                if (!this.diskspaceAlertMargin.HasValue)
                {
                    // A missing key gives 0. Text that isn't an integer throws FormatException,
                    // and since nothing is cached, the same exception repeats on every read.
                    this.diskspaceAlertMargin =Convert.ToInt64(ConfigurationManager.AppSettings["DISKSPACE_ALERTMARGIN"]);
                }
                return this.diskspaceAlertMargin.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected int? logBackupDays;
        public int LogBackupDays
        {
            get
            {
                if (!this.logBackupDays.HasValue)
                {

                    int val = 0;
                    // A missing, non-numeric or out-of-range value leaves val at 0, and that 0 is
                    // cached.
                    int.TryParse(ConfigurationManager.AppSettings["LOG_BKP_DAYS"], out val);
                    this.logBackupDays = val;

                }
                return this.logBackupDays.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? disableServerLog;
        public bool DisableServerLog
        {
            get
            {
                return true;
            }
            set
            {
                this.disableServerLog = value;
            }
        }

        protected string localTimeZone;
        public string LocalTimeZone
        {
            get
            {
                if (localTimeZone ==null)
                {
                    // Captures the current offset from UTC as a TimeSpan string, such as
                    // "01:00:00" or "-05:00:00". Because it is cached, a daylight saving change
                    // after the first read is not reflected.
                    this.localTimeZone =TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now).ToString();
                }
                return this.localTimeZone;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected bool? disableWriteClientSystemInfo;

        public bool DisableWriteClientSystemInfo
        {
            get
            {
                if (!this.disableWriteClientSystemInfo.HasValue)
                {
                    bool val = false;
                    // Same TryParse pattern: any value other than a recognised boolean gives
                    // false.
                    bool.TryParse(ConfigurationManager.AppSettings["DISABLE_WRITE_CLIENT_SYSTEM_INFO"], out val);
                    this.disableWriteClientSystemInfo = val;

                }
                return this.disableWriteClientSystemInfo.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string autoUpdateUrl;
        public string AutoUpdateURL
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public string AutoUpdateUserName
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public string AutoUpdatePassword
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public bool EnableAutoUpdate
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }
    }
}
