/*
 * Implements IPull with calls to the Transfer web methods and Helper routines. Pull drives it:
 * InitializeParams stores the configuration and logging parameters, then for each file GetChunk
 * and VerifyHash run once per chunk, followed by PostPull and CleanUp. PostPull chains the
 * encrypt-or-decrypt step, the rename to the target path and ConfirmPull, and the FilePulled event
 * reports files the server confirmed. A hash mismatch deletes the temporary file and throws, which
 * Pull turns into a retry of the whole file.
 */
using System;
using System.Diagnostics;
using System.IO;
using CyveLor;
using AtlasConnectEncryption;
using NorteTor.Config;

namespace NorteTor
{
    /// <summary>
    /// Default pull client. Configuration comes only from InitializeParams, so every other member
    /// needs that call first.
    /// </summary>
    public class PullMain : IPull
    {
        /// <summary>
        /// AtlasConnect Shuttle Configuration instance
        /// </summary>
        private IShuttleConfig acShuttleConfig;
        /// <summary>
        /// AtlasConnect Service Configuration instance
        /// </summary>
        private IServiceConfig acServiceConfig;
        /// <summary>
        /// AtlasConnect Logging parameters instnace
        /// </summary>
        private LogShuttleParams acShuttleParams;
        /// <summary>
        /// AtlasConnect Local Logging parameters instnace
        /// </summary>
        private LogLocalParams acLocalParams;

        #region Event Declaration
        /// <summary>
        /// Raised by PostPull with the target path, only when ConfirmPull returns true.
        /// </summary>
        public event FileTransferEventHandler FilePulled;
        #endregion Event Declaration

        /// <summary>
        /// Stores references only. shuttleConf is passed by ref but is not reassigned here, so the
        /// caller keeps the same configuration object. Later calls read whatever state that object
        /// has at the time, including a RemotePullFolder cleared by Pull.
        /// </summary>
        public void InitializeParams(IServiceConfig serviceConf, ref IShuttleConfig shuttleConf, LogShuttleParams shuttleParams)
        {
            acServiceConfig = serviceConf;
            acShuttleConfig = shuttleConf;
            acShuttleParams = shuttleParams;
        }           
        /// <summary>
        /// Fetches chunk number chunkLoopCount of fileName through Transfer.GetFile, which fills
        /// chunkArray and remoteFileSize by ref and returns whether this is the last chunk.
        /// chunkArray may come back null, so its length is read only after a null check, and 0 is
        /// traced otherwise.
        /// </summary>
        public bool GetChunk(string fileName, int chunkLoopCount,ref byte[] chunkArray,ref long remoteFileSize)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14060101, "Enter : GetChunk ");
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14060102, "Begin Calling web method GetFile");

            bool eof = Transfer.GetFile(acServiceConfig,acShuttleConfig,fileName,chunkLoopCount, ref chunkArray,ref remoteFileSize);
            
            long chunkArrayLength = 0;
            if (chunkArray!=null)
                chunkArrayLength = chunkArray.Length;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14060103,
                "End Calling web method GetFile" +
                "; RemoteFileSize:" + remoteFileSize +
                ";Chunk Count:" + chunkLoopCount +
                "; Pulled Chunk size:" + chunkArrayLength +
                " EOF :" + eof);

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14060104, "Exit : GetChunk");
            return eof;
        }          
        /// <summary>
        /// Hashes the chunk locally with Encryption.ComputeHash and has the server compare it for
        /// the given chunk index. On a mismatch it deletes the temporary file, logs a failed
        /// transfer and throws, so it never returns false. The exception reaches Pull.PullFile,
        /// which restarts the file from chunk 0.
        /// </summary>
        public bool VerifyHash(PullFileParams fileParams, int chunkLoopCount,byte[] chunkArray)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14060201, "Enter : VerifyHash");

            bool hashValid = false;
            string localHash = Encryption.ComputeHash(chunkArray);

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14060202, "Begin Calling web method GetFileHashCheckWithoutArchive ");
            hashValid = Transfer.GetFileHashCheckWithoutArchive(acServiceConfig, acShuttleConfig, fileParams, chunkLoopCount, localHash);
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14060203, "End Calling web method GetFileHashCheckWithoutArchive. Hash Verified: " + hashValid);

            if (!hashValid)
            {
                if (File.Exists(fileParams.tempFilePath))
                {
                    File.Delete(fileParams.tempFilePath);
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14060204, "Hash check failed. Deleted temporary File: " + fileParams.tempFilePath);
                }
                Helper.PullLogFileTransferStatus(acShuttleConfig,acShuttleParams, fileParams , false);
                throw new Exception("Hash verification failed for file: " + fileParams.fileName);
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14060205, "Exit : VerifyHash");
            return hashValid;
        }
        /// <summary>
        /// Runs after every chunk has been written and verified. The encrypt-or-decrypt step
        /// returns a path that RenameFile uses together with the temporary path to produce the
        /// target, and then the server is asked to confirm. A false confirmation is only logged as
        /// a failed transfer. Exceptions from any step propagate to PullFile; otherwise the method
        /// returns true.
        /// </summary>
        public bool PostPull(PullFileParams fileParams)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14060301, "Enter : PostPull ");
            //save decrypted file path
            string encDecTempFile = this.EncryptDecryptFile(fileParams);
            this.RenameFile(fileParams,encDecTempFile);
            //confirm pull with web service
            if (this.ConfirmPull(fileParams))
            {
                Helper.PullLogFileTransferStatus(acShuttleConfig, acShuttleParams, fileParams, true);
                if (this.FilePulled != null)
                    this.FilePulled(fileParams.origFilepath);
            }
            else
                Helper.PullLogFileTransferStatus(acShuttleConfig,acShuttleParams, fileParams, false);

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14060302, "Exit : PostPull ");
            return true;
        }                         
        /// <summary>
        /// Calls Transfer.ConfirmPull up to PullHoldDownLoop + 1 times. Failures are logged as
        /// PullDecryptionError at Warning level with a LoopWaitTime wait between tries, and the
        /// last failure is rethrown. Returns the server's archived flag, which stays false until a
        /// call succeeds.
        /// </summary>
        public bool ConfirmPull(PullFileParams fileParams)
        {
            bool fileArchived = false;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14060401, "Enter : ConfirmPull ");

            //Loop until Pull Transfer completes
            for (int loopCount = 0; loopCount <= acShuttleConfig.PullHoldDownLoop; loopCount++)
            {
                try
                {
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14060402, "Begin Calling web method ConfirmPull ");
                    fileArchived = Transfer.ConfirmPull(acServiceConfig,acShuttleConfig, fileParams, null, false);
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14060403, "End Calling web method ConfirmPull. File archived at Server: " + fileArchived);
                    break;
                }
                catch (Exception ex)
                {
                    if (loopCount == acShuttleConfig.PullHoldDownLoop)
                        throw;

                    acShuttleConfig.PullTraceSource.TraceData(TraceEventType.Error, 14060404, ex);
                    Utils.WriteToALog(new LogLocalParams("", ex, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.PullDecryptionError, Utils.Severity_Level.Warning), acShuttleParams, 2000);
                    System.Threading.Thread.Sleep(acServiceConfig.LoopWaitTime);
                }
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14060405, "Exit : ConfirmPull ");
            return fileArchived;
        }
        /// <summary>
        /// Helper receives the configuration and the temporary path, and returns the path that
        /// PostPull passes on to RenameFile.
        /// </summary>
        public string EncryptDecryptFile(PullFileParams fileParams)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14060501, "Enter : EncryptDecrypt ");
            string encDecTempFile = Helper.EncryptDecryptFileWhilePull(acShuttleConfig, fileParams.tempFilePath);
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14060502, "Exit : EncryptDecrypt ");
            return encDecTempFile;
        }
        /// <summary>
        /// Hands the target, temporary and processed paths to Helper and returns its status.
        /// </summary>
        public bool RenameFile(PullFileParams fileParams,string encDecTempFile)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14060601, "Enter : RenameFile ");
            bool status = Helper.RenamePulledEncDecTempFileToOrigFile(acShuttleConfig, fileParams.origFilepath, fileParams.tempFilePath, encDecTempFile);
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14060602, "Exit : RenameFile ");
            return status;
        }
        /// <summary>
        /// Pull calls this only after a successful pull. Helper is given only the configuration,
        /// not the file's parameters.
        /// </summary>
        public bool CleanUp()
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14060701, "Enter : CleanUp ");
            bool status = Helper.CleanUpPullTempFiles(acShuttleConfig);
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14060702, "Exit : CleanUp ");
            return status;
        }
    }
}
