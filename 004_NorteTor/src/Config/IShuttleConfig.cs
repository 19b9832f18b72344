/*
 * This describes one shuttle's connection and transfer settings, split into a push group and a
 * matching pull group. Each group has a directory, search, match and rename patterns, an interval,
 * encryption, a remote folder, a hold-down loop and a trace source. Almost every member has a
 * setter, so values can be filled in or changed after loading. ClientShuttleInstallId and
 * TempArchiveMode are the only get-only members.
 */
using System;
using System.Diagnostics;
using CyveLor;

namespace NorteTor.Config
{
    /// <summary>
    /// One shuttle's settings: ShuttleConfig reads them from the service config, UserConfig holds them for the client programs.
    /// </summary>
    public interface IShuttleConfig
    {
        string ClientInstallId { get; set; }
        Version ACServerVersion { get; set; }
        string SectionName { get; set; }
        string UserName { get; set; }
        string Password { get; set; }
        long FileChunkSize { get; set; }
        string URL { get; set; }
        string ProvideAndRegisterUrl { get; set; }
        string RegistryStoredQueryUrl { get; set; }
        string RetrieveDocumentSetUrl { get; set; }
        bool AlwaysSequential { get; set; }
        string PatientId { get; set; }
        bool DebugMode { get; set; }
        bool ExceptionsMode { get; set; }
        bool TransExcepMode { get; set; }
        string SiteID { get; set; }
        /// <summary>
        /// ClientShuttleInstallId has no setter, unlike ClientInstallId, so an implementation has
        /// to produce it itself rather than receive it.
        /// </summary>
        string ClientShuttleInstallId { get; }
        bool ServerLoggingOfFileTransfer { get; set; }
        bool Is408AndAboveServer { get; set; }
        bool PushFiles { get; set; }
        string PushDirectory { get; set; }
        string PushSearchPattern { get; set; }
        int IntervalPush { get; set; }
        string PushMatchPattern { get; set; }
        string PushRenPattern { get; set; }
        Utils.EncryptDecrypt PushEncryptDecrypt { get; set; }
        string PushEncryptionLevel { get; set; }
        int ArchiveMode { get; set; }
        int TempArchiveMode { get; }
        string PushArchiveDirectory { get; set; }
        int ThresholdLimitToArchive { get; set; }
        bool CompressBeforePush { get; set; }
        int MaxFilesToCompress { get; set; }
        bool EnableXdsPush { get; set; }
        string XdsTemplate { get; set; }
        string RemotePushFolder { get; set; }
        int PushHoldDownLoop { get; set; }
        /// <summary>
        /// Push and pull each carry their own TraceSource, so tracing for one direction can be
        /// configured apart from the other.
        /// </summary>
        TraceSource PushTraceSource { get; set; }
        bool PullFiles { get; set; }
        string PullDirectory { get; set; }
        string PullErrorDirectory { get; set; }
        string PullSearchPattern { get; set; }
        string PullTempExt { get; set; }
        bool TempExtensionAppend { get; set; }
        int IntervalPull { get; set; }
        string PullMatchPattern { get; set; }
        string PullRenPattern { get; set; }
        Utils.EncryptDecrypt PullEncryptDecrypt { get; set; }
        string PullEncryptionLevel { get; set; }
        bool DecompressAfterPull { get; set; }
        bool EnableXDSPull { get; set; }
        string RemotePullFolder { get; set; }
        int PullHoldDownLoop { get; set; }
        TraceSource PullTraceSource { get; set; }
    }
}
