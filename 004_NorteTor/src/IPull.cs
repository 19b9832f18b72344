using CyveLor;
using NorteTor.Config;

namespace NorteTor
{
    /// <summary>
    /// The steps Pull takes for each file: PullMain talks to 4.x servers, PullAC1 to older ones.
    /// </summary>
    public interface IPull
    {
        event FileTransferEventHandler FilePulled;

        void InitializeParams(IServiceConfig serviceConf, ref IShuttleConfig shuttleConf, LogShuttleParams shuttleParams);
        bool GetChunk(string fileName, int chunkLoopCount, ref byte[] chunkArray, ref long remoteFileSize);
        bool VerifyHash(PullFileParams fileParams, int chunkLoopCount, byte[] chunkArray);
        bool PostPull(PullFileParams fileParams);
        bool CleanUp();
    }

    /// <summary>One file being pulled.</summary>
    public struct PullFileParams
    {
        public string fileName;
        public string origFilepath;
        public string tempFilePath;
        public long originalFileSize;
    }
}
