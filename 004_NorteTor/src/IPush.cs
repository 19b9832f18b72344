/*
 * This declares the push contract and PushFileParams, the per-file record handed to each step. The
 * interface only sets the steps' signatures; each implementation decides what its steps do.
 */
using CyveLor;
using NorteTor.Config;

namespace NorteTor
{
    /// <summary>
    /// The steps Push takes for each file: PushMain talks to 4.x servers, PushAC1 to older ones.
    /// </summary>
    public interface IPush
    {
        event FileTransferEventHandler FilePushed;
        event FileChunkTransferEventHandler FileChunkPushed;

        void InitializeParams(IServiceConfig serviceConf, ref IShuttleConfig shuttleConf, LogShuttleParams shuttleParams);
        bool GetRemotePushDirectory();
        bool PushHeartBeat();
        string EncryptDecryptFile(string filePath);
        int PushMainChunks(PushFileParams fileParams);
        bool PushRemainderChunk(PushFileParams fileParams, int chunkCount);
        bool VerifyFileHash(PushFileParams fileParams);
        bool ArchiveFile(PushFileParams fileParams);
        bool ArchiveZeroKbFile(string filePath);
        bool CleanUp(PushFileParams fileParams);
    }

    /// <summary>One file being pushed.</summary>
    public struct PushFileParams
    {
        /// <summary>
        /// PushFileParams is a struct, so every method receives a copy. Changes a step makes to its
        /// parameter are not seen by the caller, which has to carry results back through return
        /// values.
        /// </summary>
        public string origFilepath;
        public long originalFileSize;
        public string renamedFileName;
        public string tempFilePathForEncDec;
        public int chunkLoopCount;
        public int remainderChunk;
    }
}
