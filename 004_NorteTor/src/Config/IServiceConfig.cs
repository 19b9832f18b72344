/*
 * This is the read-only face of the settings that apply to the whole service rather than to one
 * shuttle: proxy choice, service names, loop timing, certificates, logging, disk alerts and
 * auto-update. Every member is a getter, so callers holding only this interface cannot change a
 * setting.
 */
using System;

namespace NorteTor.Config
{
    /// <summary>
    /// The settings every shuttle shares: ServiceConfig reads the service config, ClientConfig the client program's.
    /// </summary>
    public interface IServiceConfig
    {
        /// <summary>
        /// NoProxy, DefaultProxy and ManualProxy are three separate flags; nothing in this
        /// interface makes them exclusive, so an implementation or caller has to decide which one
        /// wins.
        /// </summary>
        bool NoProxy { get; }
        bool DefaultProxy { get; }
        bool ManualProxy { get; }
        string ProxyAddress { get; }
        int ProxyPort { get; }
        string ProxyUserName { get; }
        string ProxyPassword { get; }
        string Shuttles { get; }
        Version ACClientVersion { get; }
        string AtlasServiceKey { get; }
        string ACClientServiceName { get; }
        string ACCompressServiceName { get; }
        string ACUpdateServiceName { get; }
        int LoopWaitTime { get; }
        bool ActivateIheITI { get; }
        string IheAttachmentFolder { get; }
        bool EncryptConfiguration { get; }
        string X509ServerCertificate { get; }
        string X509ClientCertificate { get; }
        bool EnableX509Message { get; }
        bool EnableAtnaLogging { get; }
        long DiskSpaceAlertMargin { get; }
        int LogBackupDays { get; }
        string LocalTimeZone { get; }
        bool DisableWriteClientSystemInfo { get; }
        string AutoUpdateURL { get; }
        string AutoUpdateUserName { get; }
        string AutoUpdatePassword { get; }
        bool EnableAutoUpdate { get; }
    }
}
