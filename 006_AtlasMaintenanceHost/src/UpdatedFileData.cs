/*
 * Update package reply: base64 file content, target file name, update type, two version strings,
 * and the expected hash.
 */
namespace AtlasMaintenanceHost
{
    public class UpdatedFileData
    {
        public string updateType { get; set; }
        public string updateFileName { get; set; }
        public string updateVersionName { get; set; }
        public string FileHash { get; set; }
        public string UpdateContentAsBase64 { get; set; }
        public string currentClientVersion { get; set; }
    }
}
