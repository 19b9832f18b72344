namespace NorteTor.Config
{
    using System;
    using System.Configuration;
    using System.Reflection;
    using System.Xml;
    using AtlasConnectEncryption;

    /// <summary>
    /// This class provides configuration settings stored in service config files.
    /// Each value is cached after it is first read.
    /// You need to restart the service to update the configurations.
    /// </summary>
    public class ServiceConfig : IServiceConfig
    {
        /// <summary>
        /// The shuttles.
        /// </summary>
        private string shuttles;

        /// <summary>
        /// The Client version
        /// </summary>
        private Version m_ACClientVersion;

        /// <summary>
        /// The atlas service key.
        /// </summary>
        private string atlasServiceKey;

        /// <summary>
        /// The AC client service name.
        /// </summary>
        private string acClientServiceName;

        /// <summary>
        /// The AC compress service name.
        /// </summary>
        private string acCompressServiceName;

        /// <summary>
        /// The ac update service name.
        /// </summary>
        private string acUpdateServiceName;

        /// <summary>
        /// The service loop wait time.
        /// </summary>
        private int? loopWaitTime;

        /// <summary>
        /// The is ihe iti activated.
        /// </summary>
        private bool? activateIheITI;

        /// <summary>
        /// The ihe attachment folder.
        /// </summary>
        private string iheAttachmentFolder;

        /// <summary>
        /// The encrypt configuration.
        /// </summary>
        private bool? encryptConfiguration;

        /// <summary>
        /// The X509 service certificate name.
        /// </summary>
        private string x509ServerCertificate;

        /// <summary>
        /// The X509 client certificate name.
        /// </summary>
        private string x509ClientCertificate;

        /// <summary>
        /// The enable X509 message.
        /// </summary>
        private bool? enableX509Message;

        /// <summary>
        /// The enable atna logging.
        /// </summary>
        private bool? enableAtnaLogging;

        /// <summary>
        /// The diskspace alert margin
        /// </summary>
        private long? diskspaceAlertMargin;

        /// <summary>
        /// The number of days to keep logs
        /// </summary>
        private int? logBackupDays;

        /// <summary>
        /// The local time zone.
        /// </summary>
        private string localTimeZone;

        /// <summary>
        /// The Disable Writing of Client System Info at Startup
        /// </summary>
        private bool? disableWriteClientSystemInfo;

        /// <summary>
        /// The auto update URL for downloading the newer client version.
        /// </summary>
        private string autoUpdateUrl;

        /// <summary>
        /// The name of the auto update user to login to the server containnign the update client.
        /// </summary>
        private string autoUpdateUserName;

        /// <summary>
        /// The password of the auto update user to login to the server containing the update client.
        /// </summary>
        private string autoUpdatePassword;

        /// <summary>
        /// Whether to activate auto update feature backed in Atlas Connect.
        /// </summary>
        private bool? enableAutoUpdate;
        #region

        /// <summary>
        /// The no proxy.
        /// </summary>
        private bool? noProxy;

        /// <summary>
        /// The default proxy.
        /// </summary>
        private bool? defaultProxy;

        /// <summary>
        /// The manual proxy.
        /// </summary>
        private bool? manualProxy;

        /// <summary>
        /// The proxy address.
        /// </summary>
        private string proxyAddress;

        /// <summary>
        /// The proxy port.
        /// </summary>
        private int? proxyPort;

        /// <summary>
        /// The proxy user name.
        /// </summary>
        private string proxyUserName;

        /// <summary>
        /// The proxy password.
        /// </summary>
        private string proxyPassword;
        #endregion

        /// <summary>
        /// Creates a new instance of <see cref="ServiceConfig"/> class.
        /// </summary>
        public ServiceConfig()
        {
            // The proxy fields are filled here from the file read directly, before any getter
            // runs, so the getters only fall back to ConfigurationManager for proxy keys absent
            // from that file.
            this.LoadProxyValues();
        }

        /// <summary>
        /// Loads the proxy values.
        /// </summary>
        private void LoadProxyValues()
        {
            // The path is built from the AppDomain base directory, not from ConfigurationManager,
            // so this always reads AtlasConnectService.exe.config beside the running assembly even
            // when the process uses another config file.
            string appConfigPath = AppDomain.CurrentDomain.BaseDirectory + "\\AtlasConnectService.exe.config";
            XmlDocument xDoc = new XmlDocument();
            // Throws if the file is missing or is not well-formed XML, so a bad config file stops
            // construction of this class.
            xDoc.Load(appConfigPath);

            // Only the first appSettings element is scanned; if there is none, indexing yields
            // null and the loop throws.
            foreach (XmlNode xNode in xDoc.GetElementsByTagName("appSettings")[0].ChildNodes)
            {
                // Comments and whitespace nodes are skipped, but every element child must carry a
                // "key" attribute or the lookup below throws.
                if (xNode.NodeType == XmlNodeType.Element)
                {
                    // Keys are compared case-sensitively, so "no_proxy" is ignored here and left
                    // to the ConfigurationManager lookup.
                    if (xNode.Attributes["key"].Value == "NO_PROXY")
                    {
                        // Convert.ToBoolean accepts only "True" or "False" in any case; any other
                        // text, including an empty value, throws a FormatException.
                        this.noProxy = Convert.ToBoolean(xNode.Attributes["value"].Value);
                    }
                    else if (xNode.Attributes["key"].Value == "DEFAULT_PROXY")
                    {
                        this.defaultProxy = Convert.ToBoolean(xNode.Attributes["value"].Value);
                    }
                    else if (xNode.Attributes["key"].Value == "MANUAL_PROXY")
                    {
                        this.manualProxy = Convert.ToBoolean(xNode.Attributes["value"].Value);
                    }
                    else if (xNode.Attributes["key"].Value == "PROXYADDRESS")
                    {
                        // An empty value is stored as an empty string, which is not null, so the
                        // getter keeps it rather than applying its default.
                        this.proxyAddress = xNode.Attributes["value"].Value;
                    }
                    else if (xNode.Attributes["key"].Value == "PROXY_PORT")
                    {
                        // A blank or all-space port becomes 0; any other non-numeric text throws.
                        // Surrounding spaces are trimmed before parsing, e.g. " 8080 " gives 8080.
                        this.proxyPort = Convert.ToInt32(xNode.Attributes["value"].Value.Trim() == string.Empty ? "0" : xNode.Attributes["value"].Value.Trim());
                    }
                    else if (xNode.Attributes["key"].Value == "PROXY_USERNAME")
                    {
                        this.proxyUserName = xNode.Attributes["value"].Value;
                    }
                    else if (xNode.Attributes["key"].Value == "PROXY_PASSWORD")
                    {
                        this.proxyPassword = xNode.Attributes["value"].Value;
                    }
                }
            }
        }

        /// <summary>
        /// Gets a value whether no proxy is confiogured.
        /// </summary>
        public bool NoProxy
        {
            get
            {
                // Null means not yet read; once set from the file or from here the value is kept
                // until the service restarts.
                if (this.noProxy == null)
                {
                    var setting = ConfigurationManager.AppSettings["NO_PROXY"];
                    // Missing key means no proxy bypass; a value other than True/False throws on
                    // first access, not at startup.
                    this.noProxy = Convert.ToBoolean(setting == null ? "False" : setting);
                }

                return (bool)this.noProxy;
            }
        }

        /// <summary>
        /// Gets a value whether Default Proxy is configured.
        /// </summary>
        public bool DefaultProxy
        {
            get
            {
                if (this.defaultProxy == null)
                {
                    var setting = ConfigurationManager.AppSettings["DEFAULT_PROXY"];
                    // Unlike the other two proxy flags, DEFAULT_PROXY defaults to True when
                    // absent.
                    this.defaultProxy = Convert.ToBoolean(setting == null ? "True" : setting);
                }

                return (bool) this.defaultProxy;
            }
        }

        /// <summary>
        /// Gets a value whether Manual Proxy is configured.
        /// </summary>
        public bool ManualProxy
        {
            get
            {
                if (this.manualProxy == null)
                {
                    var setting = ConfigurationManager.AppSettings["MANUAL_PROXY"];
                    this.manualProxy = Convert.ToBoolean(setting == null ? "False" : setting);
                }

                return (bool) this.manualProxy;
            }
        }

        /// <summary>
        /// Gets a string of proxy address.
        /// </summary>
        public string ProxyAddress
        {
            get
            {
                if (this.proxyAddress == null)
                {
                    var setting = ConfigurationManager.AppSettings["PROXYADDRESS"];
                    this.proxyAddress = setting == null ? "http://server" : setting;
                }

                return this.proxyAddress;
            }
        }

        /// <summary>
        /// Gets an integer proxy port.
        /// </summary>
        public int ProxyPort
        {
            get
            {
                if (this.proxyPort == null)
                {
                    var setting = ConfigurationManager.AppSettings["PROXY_PORT"];
                    // Both a missing and an empty key give port 0; non-numeric text throws a
                    // FormatException.
                    this.proxyPort = Convert.ToInt32(setting == null || setting == string.Empty ? "0" : setting);
                }

                return (int) this.proxyPort;
            }
        }

        /// <summary>
        /// Gets a string of proxy user name.
        /// </summary>
        public string ProxyUserName
        {
            get
            {
                if (this.proxyUserName == null)
                {
                    var setting = ConfigurationManager.AppSettings["PROXY_USERNAME"];
                    // Missing key gives an empty string, so callers cannot tell an absent user
                    // name from an empty one.
                    this.proxyUserName = setting == null ? string.Empty : setting;
                }

                return this.proxyUserName;
            }
        }

        /// <summary>
        /// Gets a string of proxy password.
        /// </summary>
        public string ProxyPassword
        {
            get
            {
                if (this.proxyPassword == null)
                {
                    var setting = ConfigurationManager.AppSettings["PROXY_PASSWORD"];
                    // Missing key gives an empty string; the value is used as read, with no
                    // decryption unlike AutoUpdatePassword.
                    this.proxyPassword = setting == null ? string.Empty : setting;
                }

                return this.proxyPassword;
            }
        }

        /// <summary>
        /// Gets a comma separated string containing a list of shuttle names. Each shuttle represents
        /// tracing agent and reporting partner. Its value is read from service config file.
        /// </summary>
        /// <value>
        /// The shuttles.
        /// </value>
        public string Shuttles
        {
            get
            {
                if (this.shuttles == null)
                {
                    var setting = ConfigurationManager.AppSettings["SHUTTLES"];
                    // SHUTTLES has no default; a missing key throws on every access, since nothing
                    // is cached until a value is found.
                    if (setting == null)
                    {
                        throw new ConfigurationErrorsException("Shuttle key not found in the configuration file.");
                    }

                    // An empty value is accepted and cached as is; splitting on commas is left to
                    // callers.
                    this.shuttles = setting;
                }

                return this.shuttles;
            }
        }

        /// <summary>
        /// Gets the Client Version. Its value is the version of the executing assembly.
        /// </summary>
        public Version ACClientVersion
        {
            get
            {
                if (m_ACClientVersion == null)
                {
                    // Taken from the assembly that contains this class, so it reports that
                    // assembly's version, not the version in any config file.
                    m_ACClientVersion = Assembly.GetExecutingAssembly().GetName().Version;
                }
                return m_ACClientVersion;
            }
        }

        /// <summary>
        /// Gets an atlas key that determines the names of the main service.
        /// Its value is read from AtlasConnectService.exe.config.
        /// </summary>
        public string AtlasServiceKey
        {
            get
            {
                if (this.atlasServiceKey == null)
                {
                    var setting = ConfigurationManager.AppSettings["AtlasServiceKey"];
                    // A missing key gives an empty string, which makes the service names below
                    // just their prefixes, e.g. "AtlasConnect".
                    this.atlasServiceKey = setting == null ? string.Empty : setting;
                }

                return this.atlasServiceKey;
            }
        }

        /// <summary>
        /// Gets a name of the main client service installed on client machine.
        /// This name is formed by concatenating "AtlasConnect" and license key.
        /// For eg. "AtlasConnnect12345".
        /// </summary>
        public string ACClientServiceName
        {
            get
            {
                if (this.acClientServiceName == null)
                {
                    // With AtlasServiceKey "12345" this gives "AtlasConnect12345".
                    this.acClientServiceName = "AtlasConnect" + this.AtlasServiceKey;
                }

                return this.acClientServiceName;
            }
        }

        /// <summary>
        /// Gets a name of the compression service installed on the target machine. Its value
        /// is same as <see cref="ACClientServiceName"/>.
        /// This name is formed by concatenating "AtlasConnect" and license key.
        /// For eg. "AtlasConnnect12345".
        /// </summary>
        public string ACCompressServiceName
        {
            get
            {
                if (this.acCompressServiceName == null)
                {
                    // Built the same way as ACClientServiceName, so both always return the same
                    // name.
                    this.acCompressServiceName = "AtlasConnect" + this.AtlasServiceKey;
                }

                return this.acCompressServiceName;
            }
        }

        /// <summary>
        /// Gets a service name of the update service installed on client machine apart from the compression and client service.
        /// This name is formed by concatenating "ACUpdateService" and license key.
        /// For eg. "ACUpdateServiceAMD12345".
        /// </summary>
        public string ACUpdateServiceName
        {
            get
            {
                if (this.acUpdateServiceName == null)
                {
                    // With AtlasServiceKey "AMD12345" this gives "ACUpdateServiceAMD12345".
                    this.acUpdateServiceName = "ACUpdateService" + this.AtlasServiceKey;
                }

                return this.acUpdateServiceName;
            }
        }

        /// <summary>
        /// Gets the time in millisecond to wait in service loop.
        /// Its value is read from service config file.
        /// </summary>
        public int LoopWaitTime
        {
            get
            {
                if (this.loopWaitTime == null)
                {
                    var setting = ConfigurationManager.AppSettings["LOOP_WAIT_TIME"];
                    // The setting is in seconds and is turned into milliseconds, e.g. 5 gives
                    // 5000; missing gives 2000. Values above 2147483 seconds overflow int silently
                    // in unchecked code.
                    this.loopWaitTime = Convert.ToInt32(setting == null ? "2" : setting) * 1000;  // In millisecond
                }

                return (int)this.loopWaitTime;
            }
        }

        /// <summary>
        /// Gets a value whether IHE IT Infrastructure integration profiles are activate or not 
        /// using the exe.config setting Activate_IHE_ITI. 
        ///  Returns flase if not found. 
        /// </summary>
        public bool ActivateIheITI
        {
            get
            {
                if (this.activateIheITI == null)
                {
                    bool value = false;
                    // TryParse leaves false for a missing key or any text other than True/False,
                    // so a typo disables the feature instead of throwing.
                    bool.TryParse(ConfigurationManager.AppSettings["Activate_IHE_ITI"], out value);
                    this.activateIheITI = value;
                }

                return (bool) this.activateIheITI;
            }
        }

        /// <summary>
        /// Gets a directory path to store IHE attachments. Its value is read 
        /// from service config file. It returns "Attachment" if not found. 
        /// </summary>
        public string IheAttachmentFolder
        {
            get
            {
                if (this.iheAttachmentFolder == null)
                {
                    var setting = ConfigurationManager.AppSettings["IHE_AttachmentFolder"];
                    // Missing key gives the relative folder "Attachment"; an empty value stays
                    // empty.
                    this.iheAttachmentFolder = setting == null ? "Attachment" : setting;
                }

                return this.iheAttachmentFolder;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the configuration settings are encrypted or not.
        /// It returns false if not found in the settings.
        /// </summary>
        public bool EncryptConfiguration
        {
            get
            {
                if (this.encryptConfiguration == null)
                {
                    bool isEnabled;
                    // A missing or unparsable value yields false rather than an exception.
                    bool.TryParse(
                        ConfigurationManager.AppSettings["ENCRYPT_CONFIGURATION"],
                        out isEnabled);
                    this.encryptConfiguration = isEnabled;
                }

                return (bool) this.encryptConfiguration;
            }
        }

        /// <summary>
        /// Gets name of the X509 certificate applied on Atlas server web services. The certificate's 
        /// name is read from the Atlas Connect service config file.
        /// </summary>
        public string X509ServerCertificate
        {
            get
            {
                if (this.x509ServerCertificate == null)
                {
                    var setting = ConfigurationManager.AppSettings["X509ServerCertificate"];
                    // The default certificate name applies only when the key is absent; an empty
                    // value is kept.
                    this.x509ServerCertificate = setting == null ? "AC Server Cert" : setting;
                }

                return this.x509ServerCertificate;
            }
        }

        /// <summary>
        /// Gets name of the X509 certificate applied on Atlas client machine. The certificate's name is 
        /// read from the Atlas Connect service config file.
        /// </summary>
        public string X509ClientCertificate
        {
            get
            {
                if (this.x509ClientCertificate == null)
                {
                    var setting = ConfigurationManager.AppSettings["X509ClientCertificate"];
                    // The default certificate name applies only when the key is absent; an empty
                    // value is kept.
                    this.x509ClientCertificate = setting == null ? "AC Client Cert" : setting;
                }

                return this.x509ClientCertificate;
            }
        }

        /// <summary>
        /// Gets a value indicating whether to using X509 certificate for node authentication.
        /// It is read from service config file.
        /// </summary>
        public bool EnableX509Message
        {
            get
            {
                if (this.enableX509Message == null)
                {
                    bool isEnabled;
                    // A missing or unparsable value yields false, so X509 messaging is off by
                    // default.
                    bool.TryParse(
                        ConfigurationManager.AppSettings["EnableX509Message"],
                        out isEnabled);

                    this.enableX509Message = isEnabled;
                }

                return (bool)this.enableX509Message;
            }
        }

        /// <summary>
        /// Gets a value indicating whether to save ATNA logging.
        /// It is read from service config file.
        /// </summary>
        public bool EnableAtnaLogging
        {
            get
            {
                if (this.enableAtnaLogging == null)
                {
                    bool isEnabled;
                    // A missing or unparsable value yields false, so ATNA logging is off by
                    // default.
                    bool.TryParse(
                        ConfigurationManager.AppSettings["ENABLE_ATNA_LOGGING"],
                        out isEnabled);

                    this.enableAtnaLogging = isEnabled;
                }

                return (bool)this.enableAtnaLogging;
            }
        }

        /// <summary>
        /// Get the disk space margin for generating a disk space alert
        /// </summary>
        public long DiskSpaceAlertMargin
        {
            get
            {
                if (this.diskspaceAlertMargin == null)
                {
                    var setting = ConfigurationManager.AppSettings["DISKSPACE_ALERTMARGIN"];
                    // Missing key gives 200; non-numeric text throws. The unit is whatever the
                    // caller compares this with.
                    this.diskspaceAlertMargin = Convert.ToInt64(setting == null ? "200" : setting);
                }

                return (long)this.diskspaceAlertMargin;
            }
        }

        /// <summary>
        /// Get the Number of days to keep Log files for ACService
        /// </summary>
        public int LogBackupDays
        {
            get
            {
                if (this.logBackupDays == null)
                {
                    var setting = ConfigurationManager.AppSettings["LOG_BKP_DAYS"];
                    int days;
                    // A missing or non-numeric value leaves 0, and negative numbers are kept as
                    // parsed.
                    Int32.TryParse(setting, out days);
                    this.logBackupDays = days;
                }

                return (int)this.logBackupDays;
            }
        }

        /// <summary>
        /// Gets the UTC offset of the machine local time zone.
        /// </summary>
        public string LocalTimeZone
        {
            get
            {
                if (this.localTimeZone == null)
                {
                    // The offset is taken once, at first access; a later daylight-saving change is
                    // not reflected until restart. A format example is "05:30:00" or "-05:00:00".
                    this.localTimeZone = TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now).ToString();
                }

                return this.localTimeZone;
            }
        }

        /// <summary>
        /// Enables/Disables the Writing of Client System Info at Startup
        /// </summary>
        public bool DisableWriteClientSystemInfo
        {
            get
            {
                if (this.disableWriteClientSystemInfo == null)
                {
                    // If key is not present in config file, it takes default value.
                    bool isDisabled;
                    // A missing or unparsable value yields false, so system info is written unless
                    // the key is set to True.
                    bool.TryParse(
                        ConfigurationManager.AppSettings["DISABLE_WRITE_CLIENT_SYSTEM_INFO"], 
                        out isDisabled);
                    this.disableWriteClientSystemInfo = isDisabled;
                }

                return (bool)this.disableWriteClientSystemInfo;
            }
        }

        /// <summary>
        /// Gets a URL to download the newer client update from server. A default URL is used
        /// if it is not found in the settings.
        /// </summary>
        public string AutoUpdateURL
        {
            get
            {
                if (this.autoUpdateUrl == null)
                {
                    var setting = ConfigurationManager.AppSettings["AUTOUPDATE_URL"];
                    this.autoUpdateUrl = setting == null ? "https://updates.example/ACAutoUpdate" : setting;
                    if (!this.autoUpdateUrl.EndsWith("/"))
                    {
                        this.autoUpdateUrl += "/";
                    }
                }

                return this.autoUpdateUrl;
            }
        }

        /// <summary>
        /// Gets the user name to login server to download the update client. Its value is read 
        /// from the Atlas Connect service config file. It sets to "updateuser" if not found. 
        /// </summary>
        public string AutoUpdateUserName
        {
            get
            {
                if (this.autoUpdateUserName == null)
                {
                    var setting = ConfigurationManager.AppSettings["AUTOUPDATE_USERNAME"];
                    this.autoUpdateUserName = setting == null ? "updateuser" : setting;
                }

                return this.autoUpdateUserName;
            }
        }

        /// <summary>
        /// Gets the password of the auto update user. Its value is read 
        /// from the Atlas Connect service config file. It sets to default password if not found. 
        /// </summary>
        public string AutoUpdatePassword
        {
            get
            {
                if (this.autoUpdatePassword == null)
                {
                    var setting = ConfigurationManager.AppSettings["AUTOUPDATE_PASSWORD"];
                    // The value is stored encrypted; a configured value must also be in encrypted
                    // form because it is always passed to Decrypt.
                    var decryptValue = setting == null ? "<ENCRYPTED_DEFAULT_PASSWORD>" : setting;
                    // Any failure of decryption surfaces here on first access, and nothing is
                    // cached in that case.
                    this.autoUpdatePassword = Encryption.Decrypt(decryptValue);
                }

                return this.autoUpdatePassword;
            }
        }

        /// <summary>
        /// Gets a value whether to activate the AutoUpdate feature
        /// in Atlas Connect for downloading a newer client.
        /// </summary>
        public bool EnableAutoUpdate
        {
            get
            {
                if (this.enableAutoUpdate == null)
                {
                    var setting = ConfigurationManager.AppSettings["ENABLE_AUTOUPDATE"];
                    // Auto update is on when the key is absent; a value other than True/False
                    // throws.
                    this.enableAutoUpdate = Convert.ToBoolean(setting == null ? "True" : setting);
                }

                return (bool)this.enableAutoUpdate;
            }
        }
    }
}
