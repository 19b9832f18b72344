namespace NorteTor.Properties
{
    /// <summary>
    /// The library's settings: the default address of the FileTransfer service, which every call
    /// replaces with the shuttle's URL.
    /// </summary>
    internal sealed class Settings
    {
        public static Settings Default { get; } = new Settings();

        public string NorteTor_AtlasConnect_FileTransfer
        {
            get { return "http://localhost/AtlasConnect/FileTransfer.asmx"; }
        }
    }
}
