/*
 * Sends local files to the server in fixed-size chunks, with the transport steps delegated to an
 * IPush implementation, of which PushMain is the one shown. Push decides which files go and in
 * what order. For each file it transforms the file into an encrypted temp copy, splits it into
 * whole chunks plus a remainder, pushes and hash-checks each piece, then archives the original and
 * deletes the temp copy. A failed attempt is retried up to PushHoldDownLoop times. When there is
 * nothing to send, a heartbeat can be pushed instead. PushMain keeps its configs from
 * InitializeParams, and GetRemotePushDirectory may clear RemotePushFolder on that same config
 * object before any file is sent.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using NorteTor.AtlasConnect;
using CyveLor;
using NorteTor.Config;
using AtlasConnectEncryption;

namespace NorteTor
{
    /// <summary>
    /// Coordinates a push run; it holds the configs and the log parameters that it hands to the
    /// IPush client.
    /// </summary>
    public class Push
    {
        private IShuttleConfig acShuttleConfig;
        private IServiceConfig acServiceConfig;
        private LogShuttleParams shuttleParams;

        public Push(IShuttleConfig shuttleConf, IServiceConfig serviceConf)
        {
            this.acShuttleConfig = shuttleConf;
            this.acServiceConfig = serviceConf;

            // One LogShuttleParams instance is built here and reused for every log entry and for
            // every client this instance drives.
            this.shuttleParams = new LogShuttleParams(shuttleConf.UserName, shuttleConf.SectionName, shuttleConf.SiteID, serviceConf.ACClientServiceName, false, string.Empty);
        }

        /// <summary>
        /// A full run: initialize the client, list matching files, send a heartbeat if the list is
        /// empty, otherwise resolve the remote folder once and push the files in the order
        /// GetFileList returns.
        /// </summary>
        public void PushFiles(IPush pushClient)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020201, "Enter:PushFiles");

            // Must come first, because every PushMain method reads the configs stored here.
            pushClient.InitializeParams(this.acServiceConfig, ref this.acShuttleConfig, this.shuttleParams);

            string searchPattern = GetFileSearchPattern();

            string[] filePathsForPush = GetFileList(searchPattern); // Searches the directory, sorts and gets list of files for push 

            // We would send heart beat to the server even if there are no files to push so that server knows 
            // that the client still up and running

            if (filePathsForPush.Length == 0)
            {
                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Verbose, 14020202, "No files to be pushed");

                // Heartbeats are sent only to servers that the config marks as version 408 or
                // later.
                if (this.acShuttleConfig.Is408AndAboveServer)
                {
                    pushClient.PushHeartBeat();
                }
                return;
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020203, ">>>>> User:" + this.acShuttleConfig.UserName + ";Url :" + this.acShuttleConfig.URL + "<<<<<");

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020204, "Total files to be pushed:" + filePathsForPush.Length);

            // Called once per run, before any file, because it may clear RemotePushFolder for
            // users who are not power users.
            pushClient.GetRemotePushDirectory();

            foreach (var filePath in filePathsForPush)
            {
                PushFile(pushClient, filePath);
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020205, "Exit:PushFiles");
        }

        /// <summary>
        /// Pushes one given file without listing the directory, but it still initializes the client
        /// and resolves the remote folder.
        /// </summary>
        public void ClientPushFile(IPush pushClient, string filePath)
        {
            pushClient.InitializeParams(this.acServiceConfig, ref this.acShuttleConfig, this.shuttleParams);

            pushClient.GetRemotePushDirectory();

            PushFile(pushClient, filePath);
        }

        /// <summary>
        /// Each attempt restarts the file from scratch: it transforms the file again, pushes the
        /// first chunk with CreateNew and rebuilds the chunk counts.
        /// </summary>
        private void PushFile(IPush pushClient, string filePath)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020301, "Enter:PushFile");

            int HoldDownLoop = 0;

            // HoldDownLoop runs from 0 to PushHoldDownLoop inclusive, so a value of 3 allows 4
            // attempts.
            while (HoldDownLoop <= this.acShuttleConfig.PushHoldDownLoop)
            {
                try
                {
                    this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020302, "Enter HoldDownLoop count:" + HoldDownLoop);

                    PushFileParams fileParams = default(PushFileParams);

                    // A file that has disappeared, for example one another run has already moved,
                    // ends the push quietly.
                    if (!System.IO.File.Exists(filePath))
                    {
                        return;
                    }

                    FileInfo fileDetailsForPush = new FileInfo(filePath); // File to be pushed
                    // Empty files are archived locally and never sent to the server.
                    if (fileDetailsForPush.Length == 0)
                    {
                        pushClient.ArchiveZeroKbFile(filePath);
                        return;
                    }

                    fileParams.origFilepath = filePath;
                    fileParams.originalFileSize = fileDetailsForPush.Length;
                    this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020303, ">>>Begin pushing file:" + fileParams.origFilepath + "<<<");
                    // The renamed name is only carried in fileParams and written to the trace log
                    // here.
                    fileParams.renamedFileName = GetRenamedFileName(filePath);

                    this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020304, "Original filename: " + fileDetailsForPush.Name + ";Pushing filename:" + fileParams.renamedFileName);

                    // The chunk sizes below are taken from the file that is actually sent, so
                    // FileInfo is refreshed when a temp copy was made.
                    fileParams.tempFilePathForEncDec = pushClient.EncryptDecryptFile(filePath);//returns Temp Path when encryption is on and filepath when the encryption is off

                    if (filePath != fileParams.tempFilePathForEncDec)
                    {
                        fileDetailsForPush = new FileInfo(fileParams.tempFilePathForEncDec);
                    }

                    // Example: 10,500 bytes with a FileChunkSize of 4,096 gives 2 whole chunks and
                    // a remainder of 2,308. Convert.ToInt32 throws on overflow, which the catch
                    // treats like any other failed attempt.
                    fileParams.chunkLoopCount = Convert.ToInt32(fileDetailsForPush.Length / this.acShuttleConfig.FileChunkSize);// How many times we would loop
                    fileParams.remainderChunk = Convert.ToInt32(fileDetailsForPush.Length % this.acShuttleConfig.FileChunkSize);

                    this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020305, "File size:" + fileDetailsForPush.Length.ToString() + ";Total Chunks:" + fileParams.chunkLoopCount.ToString());
                    // The returned count is one past the last whole chunk (3 in the example above,
                    // or 1 when there are no whole chunks), and it becomes the index of the
                    // remainder chunk.
                    int chunkCount = pushClient.PushMainChunks(fileParams);
                    this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020306, "Pushing reminder chunks");

                    // This step does nothing when the size is an exact multiple of the chunk size.
                    pushClient.PushRemainderChunk(fileParams, chunkCount);

                    pushClient.VerifyFileHash(fileParams);

                    pushClient.ArchiveFile(fileParams);

                    this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14020307, ">>> End pushing file " + fileParams.origFilepath + "<<<");

                    Utils.WriteToCSVLogs(this.acShuttleConfig.SectionName, fileParams.origFilepath, "Push", fileParams.originalFileSize, "File pushed successfully");

                    // Runs only after archiving succeeds; a failed attempt leaves the temp copy in
                    // place, and the next attempt makes a new one.
                    pushClient.CleanUp(fileParams);
                    break;
                }
                catch (Exception ex)
                {
                    // Only the failure of the final attempt reaches the caller; earlier failures
                    // are logged, followed by a wait of LoopWaitTime, before the next try.
                    if (HoldDownLoop == this.acShuttleConfig.PushHoldDownLoop)
                    {
                        throw;
                    }
                    this.acShuttleConfig.PushTraceSource.TraceData(TraceEventType.Error, 14020308, ex);
                    Utils.WriteToALog(new LogLocalParams("", ex, Utils.LogTypes.Error, Utils.FileTransferMode.NA, "", "", "", 0, Utils.Event_Code.PUSH_ERROR_OCCURED_CONTINUE_PUSH, Utils.Severity_Level.Error), shuttleParams, 2000);
                    System.Threading.Thread.Sleep(this.acServiceConfig.LoopWaitTime);
                    HoldDownLoop++;
                }
            }
            
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020309, "Exit:PushFile");
        }

        /// <summary>
        /// Returns the name used for the remote file: the local name, or the result of the push
        /// rename patterns.
        /// </summary>
        private string GetRenamedFileName(string filePath)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020401, "Enter:GetRenamedFileName");

            string renamedFileName = System.IO.Path.GetFileName(filePath);

            // Renaming is skipped for compressed pushes, whose files are listed by "*.zip"; the
            // single & evaluates both conditions.
            if (!string.IsNullOrWhiteSpace(this.acShuttleConfig.PushMatchPattern) & !this.acShuttleConfig.CompressBeforePush)
            {
                renamedFileName = Utils.RenameFileEx(System.IO.Path.GetFileName(filePath), this.acShuttleConfig.PushMatchPattern, this.acShuttleConfig.PushRenPattern);
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020402, "Exit:GetRenamedFileName");
            return renamedFileName;
        }

        /// <summary>
        /// When CompressBeforePush is set, the configured search pattern is ignored.
        /// </summary>
        private string GetFileSearchPattern()
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020501, "Enter:GetFileSearchPatttern");

            if (this.acShuttleConfig.CompressBeforePush)
            {
                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020502, "Exit:GetFileSearchPatttern");

                return "*.zip";
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14020503, "Exit:GetFileSearchPatttern");
            return this.acShuttleConfig.PushSearchPattern;
        }

        public string[] GetFileList(string searchPattern)
        {
            // Sorting and ordering follow AlwaysSequential; the 5000 is passed to Utils.GetFile
            // unchanged.
            return Utils.GetFile(this.acShuttleConfig.PushDirectory, searchPattern, this.acShuttleConfig.AlwaysSequential, 5000);
        }
    }

    /// <summary>
    /// The IPush implementation that sends chunks through the Transfer web calls and checks each
    /// chunk's hash with the server.
    /// </summary>
    public class PushMain : IPush
    {
        private IShuttleConfig acShuttleConfig;
        private IServiceConfig acServiceConfig;
        private LogShuttleParams acShuttleParams;
        private LogLocalParams acLocalParams;

        /// <summary>
        /// FilePushed is raised after archiving; FileChunkPushed reports a running byte count and
        /// the original file size after each chunk.
        /// </summary>
        public event FileTransferEventHandler FilePushed;
        public event FileChunkTransferEventHandler FileChunkPushed;

        public void InitializeParams(IServiceConfig serviceConf, ref IShuttleConfig shuttleConf, LogShuttleParams shuttleParams)
        {
            this.acServiceConfig = serviceConf;
            this.acShuttleConfig = shuttleConf;
            this.acShuttleParams = shuttleParams;
        }

        /// <summary>
        /// Writes through the shared config, so the cleared RemotePushFolder is also what Push and
        /// later transfers see. IsPowerUser is called only when a folder is set.
        /// </summary>
        public bool GetRemotePushDirectory()
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030101, "Enter:GetRemotePushDirectory");

            if (!string.IsNullOrWhiteSpace(this.acShuttleConfig.RemotePushFolder) && !Transfer.IsPowerUser(this.acServiceConfig, this.acShuttleConfig, this.acShuttleParams))
            {
                this.acShuttleConfig.RemotePushFolder = string.Empty;
            }
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030102, "Exit:GetRemotePushDirectory");

            return true;
        }

        /// <summary>
        /// A write call with no data, chunk index 0 and a marker in place of a temp path, so the
        /// server sees the client is alive.
        /// </summary>
        public bool PushHeartBeat()
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030201, "Enter:PushHeartBeat");

            PushFileParams heartBeatParams = default(PushFileParams);
            heartBeatParams.tempFilePathForEncDec = "|NoFile|";
            
            Transfer.WriteFile(this.acServiceConfig, this.acShuttleConfig, heartBeatParams, null, AtlasConnect.FileMode.CreateNew, 0);

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030202, "Exit:PushHeartBeat");

            return true;
        }

        /// <summary>
        /// Returns a temp path when encryption is on and the input path when it is off;
        /// cryptographic errors are traced and rethrown unchanged.
        /// </summary>
        public string EncryptDecryptFile(string filePath)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030301, "Enter:EncryptDecryptFile");
            string returnFilePath;
            try
            {
                returnFilePath = Helper.EncryptDecryptFileWhilePush(this.acShuttleConfig, filePath);
            }
            catch (System.Security.Cryptography.CryptographicException ex)
            {
                this.acShuttleConfig.PushTraceSource.TraceData(TraceEventType.Error, 14030302, ex);
                throw;
            }
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030303, "Exit:EncryptDecryptFile");

            return returnFilePath;
        }

        /// <summary>
        /// Chunk n is read from offset FileChunkSize * (n - 1); with a chunk size of 4,096, chunk 2
        /// starts at 4,096.
        /// </summary>
        public int PushMainChunks(PushFileParams fileParams)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030401, "Enter:PushMainChunks");

            byte[] pushFileChunk = null;
            bool isEndOfSegment = false;
            AtlasConnect.FileMode mode;

            int count = 1;

            for (count = 1; count <= fileParams.chunkLoopCount; count++)
            {
                pushFileChunk = Helper.GetChunkFromFile(fileParams, this.acShuttleConfig.FileChunkSize, this.acShuttleConfig.FileChunkSize * (count - 1));
                // Only the first chunk creates the remote file; every later chunk appends to it.
                mode = count == 1 ? AtlasConnect.FileMode.CreateNew : AtlasConnect.FileMode.Append;
                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030402, "Beging calling web method WriteFile; Pushing chunk size:" + this.acShuttleConfig.FileChunkSize);

                Transfer.WriteFile(this.acServiceConfig, this.acShuttleConfig, fileParams, pushFileChunk, mode, count);

                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030403, "End calling web method WriteFile");
                // The end-of-segment flag is true only on the last whole chunk of a file that has
                // no remainder, so the server is told about the final piece exactly once.
                isEndOfSegment = IsEndOfSegment(fileParams, count);

                VerifyChunkHash(fileParams, pushFileChunk, isEndOfSegment);
                
                // The progress value is FileChunkSize times the chunk number; for chunk 2 that is
                // 8,192, measured against the original file size.
                if (FileChunkPushed != null)
                {
                    FileChunkPushed(this.acShuttleConfig.FileChunkSize * count, fileParams.origFilepath, fileParams.originalFileSize);
                }

                pushFileChunk = null;
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030404, "Exit:PushMainChunks");
            // After the loop the count is chunkLoopCount + 1, even when the loop never ran.
            return count;
        }

        /// <summary>
        /// Sends the bytes after the last whole chunk, and always flags them as the end of the
        /// segment.
        /// </summary>
        public bool PushRemainderChunk(PushFileParams fileParams, int chunkCount)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030501, "Enter:PushRemainderChunk");

            if (fileParams.remainderChunk > 0)
            {
                byte[] pushFileChunk = null;
                // In the 10,500-byte example this reads 2,308 bytes from offset 8,192.
                pushFileChunk = Helper.GetChunkFromFile(fileParams, fileParams.remainderChunk, this.acShuttleConfig.FileChunkSize * fileParams.chunkLoopCount);
                // A file smaller than one chunk has no whole chunks, so its remainder creates the
                // remote file.
                AtlasConnect.FileMode mode = fileParams.chunkLoopCount == 0 ? AtlasConnect.FileMode.CreateNew : AtlasConnect.FileMode.Append;

                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030502, "Beging calling web method WriteFile; Reminder chunk :" + fileParams.remainderChunk);
                Transfer.WriteFile(this.acServiceConfig, this.acShuttleConfig, fileParams, pushFileChunk, mode, chunkCount);
                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030503, "End calling web method WriteFile");
                VerifyChunkHash(fileParams, pushFileChunk, true);
                if (FileChunkPushed != null)
                {
                    // The last report gives the original size as bytes sent, which completes the
                    // progress.
                    FileChunkPushed(fileParams.originalFileSize, fileParams.origFilepath, fileParams.originalFileSize);
                }

                pushFileChunk = null;
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030504, "Exit:PushRemainderChunk");

            return true;
        }

        /// <summary>
        /// Asks the server to check the hash of the chunk; a mismatch logs a failed transfer and
        /// throws, so the method returns only true.
        /// </summary>
        public bool VerifyChunkHash(PushFileParams fileParams, byte[] pushFileChunk, bool eos)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030601, "Enter:VerifyChunkHash");

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030602, "Begin calling web method WriteFileHashCheck");
            //if hash code match is false
            bool writeFileHashCheck = Transfer.WriteFileHashCheck(this.acServiceConfig, this.acShuttleConfig, fileParams, pushFileChunk, eos);
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030603, "End calling web method WriteFileHashCheck. Hash Verified.");

            // The exception is caught by PushFile's retry loop, so a mismatch restarts the whole
            // file.
            if (!writeFileHashCheck)
            {
                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030604, "Hash check failed. File pushing aborted.");
                Helper.PushLogFileTransferStatus(this.acShuttleConfig, this.acShuttleParams, fileParams, false);
                throw new System.InvalidOperationException("Hash verification failed for file: "+fileParams.origFilepath);
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030605, "Exit:VerifyChunkHash");

            return writeFileHashCheck;
        }

        public bool VerifyFileHash(PushFileParams fileParams)
        {           
            return true;
        }

        /// <summary>
        /// The original file is archived, not the temp copy, under its own name in
        /// PushArchiveDirectory. Success is then logged and FilePushed is raised, in that order.
        /// </summary>
        public bool ArchiveFile(PushFileParams fileParams)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030801, "Enter:ArchiveFile");
            string archFile = this.acShuttleConfig.PushArchiveDirectory + "\\" + System.IO.Path.GetFileName(fileParams.origFilepath);
            Utils.ArchiveFile(this.acShuttleConfig.SectionName, this.acServiceConfig.ACClientServiceName, archFile,
                    fileParams.origFilepath, System.Convert.ToString(this.acShuttleConfig.TempArchiveMode), this.acShuttleConfig.ThresholdLimitToArchive, 
                    this.acShuttleConfig.PushHoldDownLoop, this.acServiceConfig.LoopWaitTime);
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14030802, "File Pushed: " + this.acShuttleConfig.PushDirectory + "\\" + fileParams.renamedFileName + "; File archived successfully:" + fileParams.origFilepath);

            Helper.PushLogFileTransferStatus(this.acShuttleConfig, this.acShuttleParams, fileParams, true);

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030803, "Exit:ArchiveFile");

            if (FilePushed != null)
            {
                FilePushed(fileParams.origFilepath);
            }

            return true;
        }

        /// <summary>
        /// Archives an empty file like a pushed one, but records it as an error-level event instead
        /// of a transfer.
        /// </summary>
        public bool ArchiveZeroKbFile(string filePath)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030901, "Enter:ArchiveZeroKbFile");

            var archiveFile = this.acShuttleConfig.PushArchiveDirectory + "\\" + Path.GetFileName(filePath);
            Utils.ArchiveFile(this.acShuttleConfig.SectionName, this.acServiceConfig.ACClientServiceName, archiveFile, filePath, Convert.ToString(this.acShuttleConfig.TempArchiveMode), this.acShuttleConfig.ThresholdLimitToArchive, this.acShuttleConfig.PushHoldDownLoop, this.acServiceConfig.LoopWaitTime);
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Warning, 14030902, filePath + " is a 0 kb file and moved to local archive without pushing.");

            acLocalParams = new LogLocalParams(this.acShuttleConfig.SectionName + ": \"" + filePath + "\" is a 0 kb file and moved to local archive without pushing.", null, Utils.LogTypes.Error, Utils.FileTransferMode.NA, string.Empty, string.Empty, string.Empty, 0, Utils.Event_Code.PUSH_EMPTY_FILE_SKIPPING, Utils.Severity_Level.Error);

            Utils.WriteToALog(acLocalParams, this.acShuttleParams, 2000);
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14030903, "Exit:ArchiveZeroKbFile");

            return true;
        }

        /// <summary>
        /// The temp copy is deleted unless ArchiveMode is 6.
        /// </summary>
        public bool CleanUp(PushFileParams fileParams)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14031001, "Enter:CleanUp");

            // When encryption is off, this path is the original file path.
            if (System.IO.File.Exists(fileParams.tempFilePathForEncDec) && this.acShuttleConfig.ArchiveMode!=6)
            {
                System.IO.File.Delete(fileParams.tempFilePathForEncDec);
                this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080102, "Deleted temporary file :" + fileParams.tempFilePathForEncDec);
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14031002, "Exit:CleanUp");

            return true;
        }

        /// <summary>
        /// True only for the last whole chunk when there is no remainder. Example: 8,192 bytes with
        /// a chunk size of 4,096 gives true at count 2.
        /// </summary>
        private bool IsEndOfSegment(PushFileParams fileParams, int count)
        {
            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14031101, "Enter:IsEndOfSegment");

            bool res = false;

            if (count == fileParams.chunkLoopCount && fileParams.remainderChunk == 0)
            {
                res = true;
            }

            this.acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14031102, "Exit:IsEndOfSegment");

            return res;
        }
    }
}
