/*
 * Holds the settings for one named transfer section. Most values are plain properties that a
 * caller fills in, such as push and pull directories, patterns, intervals and archive options.
 * Derived values are computed on first read and cached: the install id from a drive serial, the
 * section-qualified install id, per-direction trace sources named after SectionName, and the XDS
 * endpoint URLs from the process's app settings. SectionName must be set before
 * ClientShuttleInstallId or either trace source is read, because those cache strings built from
 * it.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using NorteTor.Config;

namespace NorteTor.Config
{
    public class UserConfig : IShuttleConfig
    {
        public string SectionName { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }

        protected string clientInstallId;
        public string ClientInstallId
        {
            get
            {
                if (this.clientInstallId == null)
                {
                    // The serial is fetched once and reused. If the call returns null, it runs
                    // again on the next read.
                    this.clientInstallId = CyveLor.Utils.DriveSerial();
                }

                return this.clientInstallId;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public Version ACServerVersion { get; set; }

        #region Xds request
        public long FileChunkSize { get; set; }

        public string URL { get; set; }

        protected string provideAndRegisterUrl;
        public string ProvideAndRegisterUrl
        {
            get
            {
                if (this.provideAndRegisterUrl == null)
                {
                    // A missing key gives null, so the lookup runs again
                    // until the key exists.
                    this.provideAndRegisterUrl = ConfigurationManager.AppSettings["PROVIDE_AND_REGISTER_DOCUMENTSET"];
                }
                return this.provideAndRegisterUrl;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string registryStoredQueryUrl;
        public string RegistryStoredQueryUrl
        {
            get
            {
                if (this.registryStoredQueryUrl == null)
                {
                    // Like ProvideAndRegisterUrl, this URL comes from process-wide app settings
                    // rather than from this section, so every instance reads the same key.
                    this.registryStoredQueryUrl = ConfigurationManager.AppSettings["REGISTRY_STORED_QUERY"];
                }
                return this.registryStoredQueryUrl;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string retrieveDocumentSetUrl;
        public string RetrieveDocumentSetUrl
        {
            get
            {
                if (this.retrieveDocumentSetUrl == null)
                {
                    this.retrieveDocumentSetUrl = ConfigurationManager.AppSettings["RETRIEVE_DOCUMENTSET"];
                }
                return this.retrieveDocumentSetUrl;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// AlwaysSequential, DebugMode, ExceptionsMode, TransExcepMode and SiteID read no
        /// configuration and return true, false, true, false and an empty string.
        /// </summary>
        public bool AlwaysSequential
        {
            get
            {
                return true;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
        public string PatientId { get; set; }
        public bool DebugMode
        {
            get
            {
                return false;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
        public bool ExceptionsMode
        {
            get
            {
                return true;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
        public bool TransExcepMode
        {
            get
            {
                return false;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
        public string SiteID
        {
            get
            {
                return string.Empty;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected string clientShuttleInstallId;
        public string ClientShuttleInstallId
        {
            get
            {
                if (this.clientShuttleInstallId == null)
                {
                    // Joins the install id and the section name with "^", so serial "ABC123" and
                    // section "Lab1" give "ABC123^Lab1". A null SectionName at first read caches
                    // "ABC123^", and there is no setter to replace it.
                    this.clientShuttleInstallId = this.ClientInstallId + "^" + this.SectionName;
                }
                return this.clientShuttleInstallId;
            }
        }
        #endregion

        public bool ServerLoggingOfFileTransfer { get; set; }

        public bool Is408AndAboveServer { get; set; }

        #region Push
        public bool PushFiles { get; set; }
        public string PushDirectory { get; set; }

        public string PushSearchPattern { get; set; }

        public int IntervalPush { get; set; }

        public string PushMatchPattern { get; set; }

        public string PushRenPattern { get; set; }

        public CyveLor.Utils.EncryptDecrypt PushEncryptDecrypt { get; set; }
        protected bool? pushEncryptNone;
        protected bool? pushEncryptFile;

        protected bool? pushDecryptFile;

        public string PushEncryptionLevel { get; set; }

        public int ArchiveMode { get; set; }

        protected int? tempArchiveMode;
        public int TempArchiveMode
        {
            get
            {
                if (!this.tempArchiveMode.HasValue)
                {
                    // Maps archive mode 3 to 0 and 4 to 1 and passes every other mode through, so
                    // ArchiveMode 4 yields 1 and 2 yields 2. The result is cached, so changing
                    // ArchiveMode after the first read has no effect here.
                    if (this.ArchiveMode == 3)
                    {
                        this.tempArchiveMode = 0;
                    }
                    else if (this.ArchiveMode == 4)
                    {
                        this.tempArchiveMode = 1;
                    }
                    else
                    {
                        this.tempArchiveMode = this.ArchiveMode;
                    }
                }
                return this.tempArchiveMode.Value;
            }
        }
        public string PushArchiveDirectory { get; set; }

        public int ThresholdLimitToArchive { get; set; }

        public bool CompressBeforePush { get; set; }

        public int MaxFilesToCompress { get; set; }

        public bool EnableXdsPush { get; set; }

        public string XdsTemplate { get; set; }

        public string RemotePushFolder { get; set; }
        protected int? pushHoldDownLoop;
        public int PushHoldDownLoop
        {
            get
            {
                // It is always 1, because the setters throw.
                if (!this.pushHoldDownLoop.HasValue)
                {
                    pushHoldDownLoop = 1;
                }
                return this.pushHoldDownLoop.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected TraceSource pushTraceSource;
        public TraceSource PushTraceSource
        {
            get
            {
                if (this.pushTraceSource == null)
                {
                    // The source name is the section name plus "_Push", for example "Lab1_Push". A
                    // sources entry under system.diagnostics in the config file must use that name
                    // to attach a switch and listeners to it.
                    this.pushTraceSource = new System.Diagnostics.TraceSource(this.SectionName + "_Push");
                }
                return this.pushTraceSource;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        #endregion

        #region Pull
        public bool PullFiles { get; set; }
        public string PullDirectory { get; set; }

        public string PullErrorDirectory { get; set; }

        public string PullSearchPattern { get; set; }

        public string PullTempExt
        {
            get
            {
                return ".creating";
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public bool TempExtensionAppend
        {
            get
            {
                return true;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public int IntervalPull { get; set; }

        public string PullMatchPattern { get; set; }

        public string PullRenPattern { get; set; }

        public CyveLor.Utils.EncryptDecrypt PullEncryptDecrypt { get; set; }
        protected bool? pullEncryptNone;
        protected bool? pullEncryptFile;


        protected bool? pullDecryptFile;

        public string PullEncryptionLevel { get; set; }

        public bool DecompressAfterPull { get; set; }

        public bool EnableXDSPull { get; set; }

        public string RemotePullFolder { get; set; }

        protected int? pullHoldDownLoop;
        public int PullHoldDownLoop
        {
            get
            {
                if (!this.pullHoldDownLoop.HasValue)
                {
                    pullHoldDownLoop = 1;
                }
                return this.pullHoldDownLoop.Value;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        protected TraceSource pullTraceSource;
        public TraceSource PullTraceSource
        {
            get
            {
                if (this.pullTraceSource == null)
                {
                    // Named with "_Pull" instead, so push and pull tracing for one section can be
                    // configured separately.
                    this.pullTraceSource = new TraceSource(this.SectionName + "_Pull");
                }
                return this.pullTraceSource;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        #endregion


    }
}
