/*
 * Reads one named shuttle section of the service's XML config file into a key/value collection
 * when constructed, then exposes each setting as a lazily computed property. Most config-backed
 * getters follow one pattern: on first read they try to decrypt the stored text with
 * Encryption.Decrypt, fall back to the raw text if anything in that attempt throws, convert it to
 * the property's type, and cache the result in a backing field so later reads skip the lookup.
 * Derived values such as the combined install id, the pull error folder, the encrypt/decrypt
 * choice and the temporary archive mode are built from other keys or properties in the same lazy
 * way. A few values, such as the server version, the logging flag, the 408 flag and the two remote
 * folders, are state that callers can assign. The constructor fills the collection that every
 * config-backed getter reads, so nothing is parsed or checked until the matching property is first
 * used.
 */
using AtlasConnectEncryption;
using CyveLor;
using static CyveLor.Utils;
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Linq;
using System.Xml.Linq;

namespace NorteTor.Config
{
    /// <summary>
    /// Each instance is bound to the one section name given to its constructor, so separate
    /// shuttles need separate instances, and every cached value lives per instance.
    /// </summary>
    public class ShuttleConfig : IShuttleConfig
    {
        #region Declarations
        /// <summary>
        /// Raw key/value strings copied from the section's add elements; filled only in the
        /// constructor and read by the getters. If a key appears twice, NameValueCollection keeps
        /// both values and its indexer returns them joined by a comma, and that joined string is
        /// what the decrypt and parse steps then see.
        /// </summary>
        NameValueCollection settings;
        /// <summary>
        /// Section name from the constructor; it is the prefix of every trace source name and the
        /// suffix of ClientShuttleInstallId.
        /// </summary>
        string section;
        string clientInstallId;
        /// <summary>
        /// Held state with no config key behind it; stays null until a caller assigns it.
        /// </summary>
        Version acServerVersion;
        /// <summary>
        /// String backing fields use null as the not-yet-read marker, so a setting that resolves to
        /// null is looked up and decrypted again on every read.
        /// </summary>
        string userName;
        string password;
        /// <summary>
        /// Nullable value fields use HasValue as the not-yet-read marker; once any number is
        /// stored, even the 0 that a missing key produces, the getter stops consulting settings.
        /// </summary>
        long? fileChunkSize;
        string url;
        string provideAndRegisterUrl;
        string registryStoredQueryUrl;
        string retrieveDocumentSetUrl;
        bool? alwaysSequential;
        string patientId;
        bool? debugMode;
        bool? exceptionsMode;
        bool? transExcepMode;
        string siteID;
        string clientShuttleInstallId;
        /// <summary>
        /// Plain bool with no config key; false until a caller sets it.
        /// </summary>
        bool serverLoggingOfFileTransfer;

        #region Push
        bool? pushFiles;
        string pushDirectory;
        string pushSearchPattern;
        int? intervalPush;
        string pushMatchPattern;
        string pushRenPattern;
        /// <summary>
        /// Cached result of the push encrypt flags below; those three flag fields are filled as a
        /// side effect of the first PushEncryptDecrypt read.
        /// </summary>
        EncryptDecrypt? pushEncryptDecrypt;
        bool? pushEncryptNone;
        bool? pushEncryptFile;
        bool? pushDecryptFile;
        string pushEncryptionLevel;
        /// <summary>
        /// Holds the configured number; tempArchiveMode below holds the remapped form computed by
        /// TempArchiveMode.
        /// </summary>
        int? archiveMode;
        int? tempArchiveMode;
        string pushArchiveDirectory;
        int? thresholdLimitToArchive;
        bool? compressBeforePush;
        int? maxFilesToCompress;
        bool? enableXdsPush;
        string xdsTemplate;
        string remotePushFolder;
        int? pushHoldDownLoop;
        #endregion
        /// <summary>
        /// Trace sources are created on first read and reused for the life of this instance.
        /// </summary>
        TraceSource pushTraceSource;
        TraceSource compressTraceSource;
        #region Pull
        bool? pullFiles;
        string pullDirectory;
        string pullErrorDirectory;
        string pullSearchPattern;
        string pullTempExt;
        /// <summary>
        /// Unlike the other flags, a missing key leaves this true rather than false; see
        /// TempExtensionAppend.
        /// </summary>
        bool? tempExtensionAppend;
        int? intervalPull;
        string pullMatchPattern;
        string pullRenPattern;
        /// <summary>
        /// Cached result of the pull encrypt flags below, filled together with them on the first
        /// PullEncryptDecrypt read.
        /// </summary>
        EncryptDecrypt? pullEncryptDecrypt;
        bool? pullEncryptNone;
        bool? pullEncryptFile;
        bool? pullDecryptFile;
        string pullEncryptionLevel;
        bool? decompressAfterPull;
        bool? enableXDSPull;
        string remotePullFolder;
        int? pullHoldDownLoop;
        #endregion
        TraceSource pullTraceSource;
        TraceSource deCompressTraceSource;

        #endregion
        /// <summary>
        /// Loads the config file, keeps only the add elements under configuration/SectionName, and
        /// copies their key and value attributes into settings. Nothing is decrypted or converted
        /// here, so a malformed value only surfaces when its property is first read.
        /// </summary>
        public ShuttleConfig(string SectionName)
        {
            this.section = SectionName;

            // The file path is the application base directory plus a fixed file name, so the file
            // must sit in that directory; XDocument.Load throws if it is missing or not
            // well-formed XML.
            var xml = XDocument.Load(AppDomain.CurrentDomain.BaseDirectory + "\\AtlasConnectService.exe.config");

            settings = new NameValueCollection();

            // Matches the root element named configuration, then child elements whose name equals
            // SectionName exactly (XML names are case-sensitive), then their add children. A
            // section that exists but has no add entries yields the same empty list as a missing
            // section.
            var lstProfiles = xml.Elements("configuration")?.Elements(SectionName)?.Elements("add")?.ToList();

            // An empty list means the name did not pick out a usable section; throwing
            // ACHandledException here stops construction instead of producing an object whose
            // string getters would all read null.
            if (lstProfiles.Count == 0)
                throw new ACHandledException("Shuttle does not exist. Please provide valid shuttle name.");

            // Each add element needs both a key and a value attribute: Attribute returns null for
            // a missing one and reading Value on it throws NullReferenceException, ending
            // construction with settings partly filled.
            foreach (var element in lstProfiles)

                settings.Add(element.Attribute("key").Value, element.Attribute("value").Value);
        }
        #region Properties

        /// <summary>
        /// Taken once from Utils.DriveSerial and cached; it does not come from the config section,
        /// and ClientShuttleInstallId is built on it.
        /// </summary>
        public string ClientInstallId
        {
            get
            {
                if (this.clientInstallId == null)
                {
                    this.clientInstallId = Utils.DriveSerial();
                }
                return this.clientInstallId;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Plain stored value with no config key, null until a caller assigns it, so readers must
        /// allow for null.
        /// </summary>
        public Version ACServerVersion
        {
            get
            {
                return this.acServerVersion;
            }
            set
            {
                this.acServerVersion = value;
            }
        }

        /// <summary>
        /// Returns the name given to the constructor; the setter throws.
        /// </summary>
        public string SectionName
        {
            get
            {
                return this.section;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// First read tries to decrypt USER_NAME; if Decrypt throws for any reason the raw text is
        /// kept instead, so the key may hold either protected or plain text. The result is cached
        /// unless it is null, in which case the lookup repeats on the next read.
        /// </summary>
        public string UserName
        {
            get
            {
                if (this.userName == null)
                {
                    try
                    {
                        this.userName = Encryption.Decrypt(this.settings["USER_NAME"]);
                    }
                    catch
                    {
                        this.userName = this.settings["USER_NAME"];
                    }
                }
                return this.userName;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Same decrypt-or-raw rule as UserName, applied to USER_PASSWORD and cached after the
        /// first non-null result.
        /// </summary>
        public string Password
        {
            get
            {
                if (this.password == null)
                {
                    try
                    {
                        this.password = Encryption.Decrypt(this.settings["USER_PASSWORD"]);
                    }
                    catch
                    {
                        this.password = this.settings["USER_PASSWORD"];
                    }
                }
                return this.password;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Convert.ToInt64 runs inside the try, so decrypted text that is not a whole number also
        /// drops to the catch, which parses the raw text. A null string converts to 0, so a missing
        /// FILE_CHUNK_SIZE yields 0 and is cached. Raw text that is not a valid Int64 throws
        /// FormatException or OverflowException out of the getter and leaves the field unset.
        /// </summary>
        public long FileChunkSize
        {
            get
            {
                if (!this.fileChunkSize.HasValue)
                {
                    try
                    {
                        this.fileChunkSize = Convert.ToInt64(Encryption.Decrypt(this.settings["FILE_CHUNK_SIZE"]));
                    }
                    catch
                    {
                        this.fileChunkSize = Convert.ToInt64(this.settings["FILE_CHUNK_SIZE"]);
                    }
                }
                return this.fileChunkSize.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of the URL key, cached once non-null.
        /// </summary>
        public string URL
        {
            get
            {
                if (this.url == null)
                {

                    try
                    {
                        this.url = Encryption.Decrypt(this.settings["URL"]);
                    }
                    catch
                    {
                        this.url = this.settings["URL"];
                    }
                }
                return this.url;

            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PROVIDE_AND_REGISTER_DOCUMENTSET, cached once non-null.
        /// </summary>
        public string ProvideAndRegisterUrl
        {
            get
            {
                if (this.provideAndRegisterUrl == null)
                {
                    try
                    {
                        this.provideAndRegisterUrl = Encryption.Decrypt(this.settings["PROVIDE_AND_REGISTER_DOCUMENTSET"]);
                    }
                    catch
                    {
                        this.provideAndRegisterUrl = this.settings["PROVIDE_AND_REGISTER_DOCUMENTSET"];
                    }
                }
                return this.provideAndRegisterUrl;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of REGISTRY_STORED_QUERY, cached once non-null.
        /// </summary>
        public string RegistryStoredQueryUrl
        {
            get
            {
                if (this.registryStoredQueryUrl == null)
                {
                    try
                    {
                        this.registryStoredQueryUrl = Encryption.Decrypt(this.settings["REGISTRY_STORED_QUERY"]);
                    }
                    catch
                    {
                        this.registryStoredQueryUrl = this.settings["REGISTRY_STORED_QUERY"];
                    }
                }
                return this.registryStoredQueryUrl;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of RETRIEVE_DOCUMENTSET, cached once non-null.
        /// </summary>
        public string RetrieveDocumentSetUrl
        {
            get
            {
                if (this.retrieveDocumentSetUrl == null)
                {
                    try
                    {
                        this.retrieveDocumentSetUrl = Encryption.Decrypt(this.settings["RETRIEVE_DOCUMENTSET"]);
                    }
                    catch
                    {
                        this.retrieveDocumentSetUrl = this.settings["RETRIEVE_DOCUMENTSET"];
                    }
                }
                return this.retrieveDocumentSetUrl;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Convert.ToBoolean accepts True or False in any letter case, ignoring surrounding
        /// whitespace, and maps a null string to false, so a missing ALWAYS_SEQUENTIAL reads as
        /// false. Other text, such as 1 or yes, fails the parse in the try and again in the catch,
        /// and that second FormatException reaches the caller with the field still unset.
        /// </summary>
        public bool AlwaysSequential
        {
            get
            {
                if (!this.alwaysSequential.HasValue)
                {
                    try
                    {
                        this.alwaysSequential = Convert.ToBoolean(Encryption.Decrypt(this.settings["ALWAYS_SEQUENTIAL"]));
                    }
                    catch
                    {
                        this.alwaysSequential = Convert.ToBoolean(this.settings["ALWAYS_SEQUENTIAL"]);
                    }
                }
                return this.alwaysSequential.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PATIENTID, cached once non-null.
        /// </summary>
        public string PatientId
        {
            get
            {
                if (this.patientId == null)
                {
                    try
                    {
                        this.patientId = Encryption.Decrypt(this.settings["PATIENTID"]);
                    }
                    catch
                    {
                        this.patientId = this.settings["PATIENTID"];
                    }
                }
                return this.patientId;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Boolean read of DEBUG_MODE with the same two-step parse as AlwaysSequential; a missing
        /// key gives false.
        /// </summary>
        public bool DebugMode
        {
            get
            {
                if (!this.debugMode.HasValue)
                {
                    try
                    {
                        this.debugMode = Convert.ToBoolean(Encryption.Decrypt(this.settings["DEBUG_MODE"]));
                    }
                    catch
                    {
                        this.debugMode = Convert.ToBoolean(this.settings["DEBUG_MODE"]);
                    }
                }
                return this.debugMode.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Boolean read of EXCEPTIONS_MODE; a missing key gives false, and text that parses neither
        /// decrypted nor raw throws.
        /// </summary>
        public bool ExceptionsMode
        {
            get
            {
                if (!this.exceptionsMode.HasValue)
                {
                    try
                    {
                        this.exceptionsMode = Convert.ToBoolean(Encryption.Decrypt(this.settings["EXCEPTIONS_MODE"]));
                    }
                    catch
                    {
                        this.exceptionsMode = Convert.ToBoolean(this.settings["EXCEPTIONS_MODE"]);
                    }
                }
                return this.exceptionsMode.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Boolean read of the TRANSLOG_MODE key, whose name differs from the property's; a missing
        /// key gives false.
        /// </summary>
        public bool TransExcepMode
        {
            get
            {
                if (!this.transExcepMode.HasValue)
                {
                    try
                    {
                        this.transExcepMode = Convert.ToBoolean(Encryption.Decrypt(this.settings["TRANSLOG_MODE"]));
                    }
                    catch
                    {
                        this.transExcepMode = Convert.ToBoolean(this.settings["TRANSLOG_MODE"]);
                    }
                }
                return this.transExcepMode.Value;
            }
            set { throw new NotImplementedException(); }
        }
        /// <summary>
        /// Decrypt-or-raw read of SITE_ID, cached once non-null.
        /// </summary>
        public string SiteID
        {
            get
            {
                if (this.siteID == null)
                {
                    try
                    {
                        this.siteID = Encryption.Decrypt(this.settings["SITE_ID"]);
                    }
                    catch
                    {
                        this.siteID = this.settings["SITE_ID"];
                    }
                }
                return this.siteID;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Joins the install id and section name with a caret, e.g. install id X1 and section
        /// ShuttleA give X1^ShuttleA. Reading it forces ClientInstallId to be computed first, and
        /// the values differ between shuttles only when their section names do.
        /// </summary>
        public string ClientShuttleInstallId
        {
            get
            {
                if (this.clientShuttleInstallId == null)
                {
                    this.clientShuttleInstallId = this.ClientInstallId + "^" + this.SectionName;
                }
                return this.clientShuttleInstallId;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Plain flag that callers set and read; it does not come from the config section.
        /// </summary>
        public bool ServerLoggingOfFileTransfer
        {
            get
            {
                return this.serverLoggingOfFileTransfer;
            }

            set
            {
                this.serverLoggingOfFileTransfer = value;
            }
        }

        /// <summary>
        /// Auto-property with no config key; false until assigned.
        /// </summary>
        public bool Is408AndAboveServer { get; set; }
        #endregion

        #region Push
        /// <summary>
        /// Boolean read of PUSH_FILES with the decrypt-then-raw parse; a missing key gives false.
        /// </summary>
        public bool PushFiles
        {
            get
            {
                if (!this.pushFiles.HasValue)
                {
                    try
                    {
                        this.pushFiles = Convert.ToBoolean(Encryption.Decrypt(this.settings["PUSH_FILES"]));
                    }
                    catch
                    {
                        this.pushFiles = Convert.ToBoolean(this.settings["PUSH_FILES"]);
                    }
                }
                return this.pushFiles.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PUSH_DIRECTORY, cached once non-null.
        /// </summary>
        public string PushDirectory
        {
            get
            {
                if (this.pushDirectory == null)
                {
                    try
                    {
                        this.pushDirectory = Encryption.Decrypt(this.settings["PUSH_DIRECTORY"]);
                    }
                    catch
                    {
                        this.pushDirectory = this.settings["PUSH_DIRECTORY"];
                    }
                }
                return this.pushDirectory;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PUSH_SEARCH_PATTERN, cached once non-null.
        /// </summary>
        public string PushSearchPattern
        {
            get
            {
                if (this.pushSearchPattern == null)
                {
                    try
                    {
                        this.pushSearchPattern = Encryption.Decrypt(this.settings["PUSH_SEARCH_PATTERN"]);
                    }
                    catch
                    {
                        this.pushSearchPattern = this.settings["PUSH_SEARCH_PATTERN"];
                    }
                }
                return this.pushSearchPattern;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Integer read of PUSH_PROCESS_INTERVAL; Convert.ToInt32 maps a missing key's null to 0
        /// and that 0 is cached, while text outside the Int32 range throws OverflowException from
        /// the catch.
        /// </summary>
        public int IntervalPush
        {
            get
            {
                if (!this.intervalPush.HasValue)
                {
                    try
                    {
                        this.intervalPush = Convert.ToInt32(Encryption.Decrypt(this.settings["PUSH_PROCESS_INTERVAL"]));
                    }
                    catch
                    {
                        this.intervalPush = Convert.ToInt32(this.settings["PUSH_PROCESS_INTERVAL"]);
                    }
                }
                return this.intervalPush.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PUSH_MATCH_EXPR, cached once non-null.
        /// </summary>
        public string PushMatchPattern
        {
            get
            {
                if (this.pushMatchPattern == null)
                {
                    try
                    {
                        this.pushMatchPattern = Encryption.Decrypt(this.settings["PUSH_MATCH_EXPR"]);
                    }
                    catch
                    {
                        this.pushMatchPattern = this.settings["PUSH_MATCH_EXPR"];
                    }
                }
                return this.pushMatchPattern;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of the PUSH_FILE_EXPR key, cached once non-null.
        /// </summary>
        public string PushRenPattern
        {
            get
            {
                if (this.pushRenPattern == null)
                {
                    try
                    {
                        this.pushRenPattern = Encryption.Decrypt(this.settings["PUSH_FILE_EXPR"]);
                    }
                    catch
                    {
                        this.pushRenPattern = this.settings["PUSH_FILE_EXPR"];
                    }
                }
                return this.pushRenPattern;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Combines the push encrypt flags into one EncryptDecrypt value on first read and caches
        /// it.
        /// </summary>
        public EncryptDecrypt PushEncryptDecrypt
        {
            get
            {
                if (!this.pushEncryptDecrypt.HasValue)
                {

                    try
                    {
                        // Each flag gets its own decrypt-then-raw parse, so one unparsable flag
                        // throws before the choice below is made, leaving pushEncryptDecrypt unset
                        // and causing all three flags to be reread on the next access.
                        this.pushEncryptNone = Convert.ToBoolean(Encryption.Decrypt(this.settings["PUSH_ENCRYPTNONE"]));
                    }
                    catch
                    {
                        this.pushEncryptNone = Convert.ToBoolean(this.settings["PUSH_ENCRYPTNONE"]);
                    }

                    try
                    {
                        this.pushEncryptFile = Convert.ToBoolean(Encryption.Decrypt(this.settings["PUSH_ENCRYPTFILE"]));
                    }
                    catch
                    {
                        this.pushEncryptFile = Convert.ToBoolean(this.settings["PUSH_ENCRYPTFILE"]);
                    }

                    try
                    {
                        this.pushDecryptFile = Convert.ToBoolean(Encryption.Decrypt(this.settings["PUSH_DECRYPTFILE"]));
                    }
                    catch
                    {
                        this.pushDecryptFile = Convert.ToBoolean(this.settings["PUSH_DECRYPTFILE"]);
                    }

                    // Encrypt takes precedence over Decrypt: PUSH_ENCRYPTFILE true with
                    // PUSH_DECRYPTFILE true gives Encrypt, false and true gives Decrypt, and both
                    // false, including both missing since null parses as false, gives None.
                    if (this.pushEncryptFile.Value)
                        this.pushEncryptDecrypt = EncryptDecrypt.Encrypt;
                    else if (this.pushDecryptFile.Value)
                        this.pushEncryptDecrypt = EncryptDecrypt.Decrypt;
                    else
                        this.pushEncryptDecrypt = EncryptDecrypt.None;
                }
                return this.pushEncryptDecrypt.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PUSH_ENCRYPTION_LEVEL, kept as text and cached once non-null.
        /// </summary>
        public string PushEncryptionLevel
        {
            get
            {
                if (this.pushEncryptionLevel == null)
                {
                    try
                    {
                        this.pushEncryptionLevel = Encryption.Decrypt(this.settings["PUSH_ENCRYPTION_LEVEL"]);
                    }
                    catch
                    {
                        this.pushEncryptionLevel = this.settings["PUSH_ENCRYPTION_LEVEL"];
                    }
                }
                return this.pushEncryptionLevel;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Integer read of ARCHIVE_MODE; a missing key gives 0, which is cached and also feeds
        /// TempArchiveMode.
        /// </summary>
        public int ArchiveMode
        {
            get
            {
                if (!this.archiveMode.HasValue)
                {
                    try
                    {
                        this.archiveMode = Convert.ToInt32(Encryption.Decrypt(this.settings["ARCHIVE_MODE"]));
                    }
                    catch
                    {
                        this.archiveMode = Convert.ToInt32(this.settings["ARCHIVE_MODE"]);
                    }
                }
                return this.archiveMode.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Remaps ArchiveMode: 3 becomes 0, 4 becomes 1, and any other value, e.g. 2 or 0, passes
        /// through unchanged. Reading it forces ArchiveMode to load, so a bad ARCHIVE_MODE throws
        /// from here as well.
        /// </summary>
        public int TempArchiveMode
        {
            get
            {
                if (!this.tempArchiveMode.HasValue)
                {
                    if (this.ArchiveMode == 3)
                        this.tempArchiveMode = 0;
                    else if (this.ArchiveMode == 4)
                        this.tempArchiveMode = 1;
                    else
                        this.tempArchiveMode = this.ArchiveMode;
                }
                return this.tempArchiveMode.Value;
            }
        }

        /// <summary>
        /// Reads the ARCHIVE_DIRECTORY key, which has no PUSH prefix, with the decrypt-or-raw rule.
        /// </summary>
        public string PushArchiveDirectory
        {
            get
            {
                if (this.pushArchiveDirectory == null)
                {
                    try
                    {
                        this.pushArchiveDirectory = Encryption.Decrypt(this.settings["ARCHIVE_DIRECTORY"]);
                    }
                    catch
                    {
                        this.pushArchiveDirectory = this.settings["ARCHIVE_DIRECTORY"];
                    }
                }
                return this.pushArchiveDirectory;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Integer read of THRESHOLD_LIMIT_TO_ARCHIVE; a missing key gives a cached 0.
        /// </summary>
        public int ThresholdLimitToArchive
        {
            get
            {
                if (!this.thresholdLimitToArchive.HasValue)
                {
                    try
                    {
                        this.thresholdLimitToArchive = Convert.ToInt32(Encryption.Decrypt(this.settings["THRESHOLD_LIMIT_TO_ARCHIVE"]));
                    }
                    catch
                    {
                        this.thresholdLimitToArchive = Convert.ToInt32(this.settings["THRESHOLD_LIMIT_TO_ARCHIVE"]);
                    }
                }
                return this.thresholdLimitToArchive.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Boolean read of COMPRESS_BEFORE_PUSH; a missing key gives false.
        /// </summary>
        public bool CompressBeforePush
        {
            get
            {
                if (!this.compressBeforePush.HasValue)
                {
                    try
                    {
                        this.compressBeforePush = Convert.ToBoolean(Encryption.Decrypt(this.settings["COMPRESS_BEFORE_PUSH"]));
                    }
                    catch
                    {
                        this.compressBeforePush = Convert.ToBoolean(this.settings["COMPRESS_BEFORE_PUSH"]);
                    }
                }
                return this.compressBeforePush.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Integer read of MAX_FILES_TO_COMPRESS; a missing key gives a cached 0.
        /// </summary>
        public int MaxFilesToCompress
        {
            get
            {
                if (!this.maxFilesToCompress.HasValue)
                {
                    try
                    {
                        this.maxFilesToCompress = Convert.ToInt32(Encryption.Decrypt(this.settings["MAX_FILES_TO_COMPRESS"]));
                    }
                    catch
                    {
                        this.maxFilesToCompress = Convert.ToInt32(this.settings["MAX_FILES_TO_COMPRESS"]);
                    }
                }
                return this.maxFilesToCompress.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Boolean read of ENABLE_XDS_PUSH; a missing key gives false.
        /// </summary>
        public bool EnableXdsPush
        {
            get
            {
                if (!this.enableXdsPush.HasValue)
                {
                    try
                    {
                        this.enableXdsPush = Convert.ToBoolean(Encryption.Decrypt(this.settings["ENABLE_XDS_PUSH"]));
                    }
                    catch
                    {
                        this.enableXdsPush = Convert.ToBoolean(this.settings["ENABLE_XDS_PUSH"]);
                    }
                }
                return this.enableXdsPush.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of XDS_TEMPLATE, cached once non-null.
        /// </summary>
        public string XdsTemplate
        {
            get
            {
                if (this.xdsTemplate == null)
                {
                    try
                    {
                        this.xdsTemplate = Encryption.Decrypt(this.settings["XDS_TEMPLATE"]);
                    }
                    catch
                    {
                        this.xdsTemplate = this.settings["XDS_TEMPLATE"];
                    }
                }
                return this.xdsTemplate;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Unlike most settings here, this one can be assigned: a non-null value replaces the
        /// config value for later reads, and assigning null makes the next read load
        /// REMOTE_PUSH_FOLDER again.
        /// </summary>
        public string RemotePushFolder
        {
            get
            {
                if (this.remotePushFolder == null)
                {
                    try
                    {
                        this.remotePushFolder = Encryption.Decrypt(this.settings["REMOTE_PUSH_FOLDER"]);
                    }
                    catch
                    {
                        this.remotePushFolder = this.settings["REMOTE_PUSH_FOLDER"];
                    }
                }
                return this.remotePushFolder;
            }
            set { this.remotePushFolder = value; }
        }

        /// <summary>
        /// Integer read of PUSH_HOLD_DOWN_LOOP; a missing key gives a cached 0.
        /// </summary>
        public int PushHoldDownLoop
        {
            get
            {
                if (!this.pushHoldDownLoop.HasValue)
                {
                    try
                    {
                        this.pushHoldDownLoop = Convert.ToInt32(Encryption.Decrypt(this.settings["PUSH_HOLD_DOWN_LOOP"]));
                    }
                    catch
                    {
                        this.pushHoldDownLoop = Convert.ToInt32(this.settings["PUSH_HOLD_DOWN_LOOP"]);
                    }
                }
                return this.pushHoldDownLoop.Value;

            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Created on first read with the name section_Push, e.g. ShuttleA_Push; TraceSource
        /// matches that name against the sources in the application's configuration, so each
        /// shuttle's push tracing can be routed on its own.
        /// </summary>
        public TraceSource PushTraceSource
        {
            get
            {
                if (this.pushTraceSource == null)
                {
                    this.pushTraceSource = new TraceSource($"{section}_Push");
                }
                return this.pushTraceSource;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Lazily created trace source named section_Compress, e.g. ShuttleA_Compress, reused for
        /// every later read.
        /// </summary>
        public TraceSource CompressTraceSource
        {
            get
            {
                if (this.compressTraceSource == null)
                {
                    this.compressTraceSource = new TraceSource($"{section}_Compress");
                }
                return this.compressTraceSource;
            }
            set { throw new NotImplementedException(); }
        }
        #endregion

        #region Pull
        /// <summary>
        /// Boolean read of PULL_FILES; a missing key gives false.
        /// </summary>
        public bool PullFiles
        {
            get
            {
                if (!this.pullFiles.HasValue)
                {

                    try
                    {
                        this.pullFiles = Convert.ToBoolean(Encryption.Decrypt(this.settings["PULL_FILES"]));
                    }
                    catch
                    {
                        this.pullFiles = Convert.ToBoolean(this.settings["PULL_FILES"]);
                    }
                }
                return this.pullFiles.Value;
            }
            set { throw new NotImplementedException(); }
        }
        /// <summary>
        /// Decrypt-or-raw read of PULL_DIRECTORY, cached once non-null.
        /// </summary>
        public string PullDirectory
        {
            get
            {
                if (this.pullDirectory == null)
                {

                    try
                    {
                        this.pullDirectory = Encryption.Decrypt(this.settings["PULL_DIRECTORY"]);
                    }
                    catch
                    {
                        this.pullDirectory = this.settings["PULL_DIRECTORY"];
                    }
                }
                return this.pullDirectory;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Appends the ACError subfolder to the decrypted or raw PULL_DIRECTORY, e.g. C:\In gives
        /// C:\In\ACError\ with a trailing separator. A missing key yields just \ACError\, since
        /// concatenating null adds nothing, and this getter caches that result.
        /// </summary>
        public string PullErrorDirectory
        {
            get
            {
                if (this.pullErrorDirectory == null)
                {
                    try
                    {
                        this.pullErrorDirectory = Encryption.Decrypt(this.settings["PULL_DIRECTORY"]) + "\\ACError\\";
                    }
                    catch
                    {
                        this.pullErrorDirectory = this.settings["PULL_DIRECTORY"] + "\\ACError\\";
                    }
                }
                return this.pullErrorDirectory;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PULL_SEARCH_PATTERN, cached once non-null.
        /// </summary>
        public string PullSearchPattern
        {
            get
            {
                if (this.pullSearchPattern == null)
                {

                    try
                    {
                        this.pullSearchPattern = Encryption.Decrypt(this.settings["PULL_SEARCH_PATTERN"]);
                    }
                    catch
                    {
                        this.pullSearchPattern = this.settings["PULL_SEARCH_PATTERN"];
                    }
                }
                return this.pullSearchPattern;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PULL_TEMP_EXT, cached once non-null.
        /// </summary>
        public string PullTempExt
        {
            get
            {
                if (this.pullTempExt == null)
                {

                    try
                    {
                        this.pullTempExt = Encryption.Decrypt(this.settings["PULL_TEMP_EXT"]);
                    }
                    catch
                    {
                        this.pullTempExt = this.settings["PULL_TEMP_EXT"];
                    }
                }
                return this.pullTempExt;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Unlike the other boolean reads, this one defaults to true when TEMP_EXTENSION_APPEND is
        /// absent.
        /// </summary>
        public bool TempExtensionAppend
        {
            get
            {
                if (!this.tempExtensionAppend.HasValue)
                {
                    string textValue = String.Empty;

                    try
                    {
                        textValue = this.settings["TEMP_EXTENSION_APPEND"];

                        // The null check comes before Decrypt so a missing key becomes true rather
                        // than the false that Convert.ToBoolean gives for null.
                        if (textValue != null)
                            this.tempExtensionAppend = Convert.ToBoolean(Encryption.Decrypt(textValue));
                        else
                            this.tempExtensionAppend = true;
                    }
                    catch
                    {
                        // textValue was set before Decrypt ran, so this branch parses the raw text
                        // that either failed to decrypt or decrypted to something that is not a
                        // boolean.
                        if (textValue != null)
                            this.tempExtensionAppend = Convert.ToBoolean(textValue);
                        else
                            this.tempExtensionAppend = true;
                    }
                }
                return this.tempExtensionAppend.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Integer read of PULL_PROCESS_INTERVAL; a missing key gives a cached 0.
        /// </summary>
        public int IntervalPull
        {
            get
            {
                if (!this.intervalPull.HasValue)
                {
                    try
                    {
                        this.intervalPull = Convert.ToInt32(Encryption.Decrypt(this.settings["PULL_PROCESS_INTERVAL"]));
                    }
                    catch
                    {
                        this.intervalPull = Convert.ToInt32(this.settings["PULL_PROCESS_INTERVAL"]);
                    }
                }
                return this.intervalPull.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PULL_MATCH_EXPR, cached once non-null.
        /// </summary>
        public string PullMatchPattern
        {
            get
            {
                if (this.pullMatchPattern == null)
                {
                    try
                    {
                        this.pullMatchPattern = Encryption.Decrypt(this.settings["PULL_MATCH_EXPR"]);
                    }
                    catch
                    {
                        this.pullMatchPattern = this.settings["PULL_MATCH_EXPR"];
                    }
                }
                return this.pullMatchPattern;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of the PULL_FILE_EXPR key, cached once non-null.
        /// </summary>
        public string PullRenPattern
        {
            get
            {
                if (this.pullRenPattern == null)
                {
                    try
                    {
                        this.pullRenPattern = Encryption.Decrypt(this.settings["PULL_FILE_EXPR"]);
                    }
                    catch
                    {
                        this.pullRenPattern = this.settings["PULL_FILE_EXPR"];
                    }
                }
                return this.pullRenPattern;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Pull-side counterpart of PushEncryptDecrypt, reading the three PULL_ flags with their
        /// own decrypt-then-raw parses; an unparsable flag throws and leaves the result unset for a
        /// retry.
        /// </summary>
        public EncryptDecrypt PullEncryptDecrypt
        {
            get
            {
                if (!this.pullEncryptDecrypt.HasValue)
                {
                    try
                    {
                        this.pullEncryptNone = Convert.ToBoolean(Encryption.Decrypt(this.settings["PULL_ENCRYPTNONE"]));
                    }
                    catch
                    {
                        this.pullEncryptNone = Convert.ToBoolean(this.settings["PULL_ENCRYPTNONE"]);
                    }

                    try
                    {
                        this.pullEncryptFile = Convert.ToBoolean(Encryption.Decrypt(this.settings["PULL_ENCRYPTFILE"]));
                    }
                    catch
                    {
                        this.pullEncryptFile = Convert.ToBoolean(this.settings["PULL_ENCRYPTFILE"]);
                    }

                    try
                    {
                        this.pullDecryptFile = Convert.ToBoolean(Encryption.Decrypt(this.settings["PULL_DECRYPTFILE"]));
                    }
                    catch
                    {
                        this.pullDecryptFile = Convert.ToBoolean(this.settings["PULL_DECRYPTFILE"]);
                    }

                    // Same precedence as the push side: PULL_ENCRYPTFILE true gives Encrypt
                    // whatever PULL_DECRYPTFILE says, otherwise PULL_DECRYPTFILE true gives
                    // Decrypt, otherwise None.
                    if (this.pullEncryptFile.Value)
                        this.pullEncryptDecrypt = EncryptDecrypt.Encrypt;
                    else if (this.pullDecryptFile.Value)
                        this.pullEncryptDecrypt = EncryptDecrypt.Decrypt;
                    else
                        this.pullEncryptDecrypt = EncryptDecrypt.None;
                }
                return this.pullEncryptDecrypt.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Decrypt-or-raw read of PULL_ENCRYPTION_LEVEL, kept as text and cached once non-null.
        /// </summary>
        public string PullEncryptionLevel
        {
            get
            {
                if (this.pullEncryptionLevel == null)
                {
                    try
                    {
                        this.pullEncryptionLevel = Encryption.Decrypt(this.settings["PULL_ENCRYPTION_LEVEL"]);
                    }
                    catch
                    {
                        this.pullEncryptionLevel = this.settings["PULL_ENCRYPTION_LEVEL"];
                    }
                }
                return this.pullEncryptionLevel;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Boolean read of DECOMPRESS_AFTER_PULL; a missing key gives false.
        /// </summary>
        public bool DecompressAfterPull
        {
            get
            {
                if (!this.decompressAfterPull.HasValue)
                {
                    try
                    {
                        this.decompressAfterPull = Convert.ToBoolean(Encryption.Decrypt(this.settings["DECOMPRESS_AFTER_PULL"]));
                    }
                    catch
                    {
                        this.decompressAfterPull = Convert.ToBoolean(this.settings["DECOMPRESS_AFTER_PULL"]);
                    }
                }
                return this.decompressAfterPull.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Boolean read of ENABLE_XDS_PULL; a missing key gives false.
        /// </summary>
        public bool EnableXDSPull
        {
            get
            {
                if (!this.enableXDSPull.HasValue)
                {
                    try
                    {
                        this.enableXDSPull = Convert.ToBoolean(Encryption.Decrypt(this.settings["ENABLE_XDS_PULL"]));
                    }
                    catch
                    {
                        this.enableXDSPull = Convert.ToBoolean(this.settings["ENABLE_XDS_PULL"]);
                    }
                }
                return this.enableXDSPull.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Assignable like RemotePushFolder: a non-null assigned value overrides
        /// REMOTE_PULL_FOLDER, and null makes the next read fall back to the config.
        /// </summary>
        public string RemotePullFolder
        {
            get
            {
                if (this.remotePullFolder == null)
                {
                    try
                    {
                        this.remotePullFolder = Encryption.Decrypt(this.settings["REMOTE_PULL_FOLDER"]);
                    }
                    catch
                    {
                        this.remotePullFolder = this.settings["REMOTE_PULL_FOLDER"];
                    }
                }
                return this.remotePullFolder;
            }
            set { this.remotePullFolder = value; }
        }

        /// <summary>
        /// Integer read of PULL_HOLD_DOWN_LOOP; a missing key gives a cached 0.
        /// </summary>
        public int PullHoldDownLoop
        {
            get
            {
                if (!this.pullHoldDownLoop.HasValue)
                {
                    try
                    {
                        this.pullHoldDownLoop = Convert.ToInt32(Encryption.Decrypt(this.settings["PULL_HOLD_DOWN_LOOP"]));
                    }
                    catch
                    {
                        this.pullHoldDownLoop = Convert.ToInt32(this.settings["PULL_HOLD_DOWN_LOOP"]);
                    }
                }
                return this.pullHoldDownLoop.Value;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Lazily created trace source named section_Pull, e.g. ShuttleA_Pull, so pull tracing is
        /// configured apart from push tracing.
        /// </summary>
        public TraceSource PullTraceSource
        {
            get
            {
                if (this.pullTraceSource == null)
                {
                    this.pullTraceSource = new TraceSource($"{section}_Pull");
                }
                return this.pullTraceSource;
            }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Lazily created trace source named section_Decompress, e.g. ShuttleA_Decompress, reused
        /// for every later read.
        /// </summary>
        public TraceSource DeCompressTraceSource
        {
            get
            {
                if (this.deCompressTraceSource == null)
                {
                    this.deCompressTraceSource = new TraceSource($"{section}_Decompress");
                }
                return this.deCompressTraceSource;
            }
            set { throw new NotImplementedException(); }
        }
        #endregion
    }
}
