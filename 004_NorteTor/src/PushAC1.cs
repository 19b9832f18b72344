/*
 * Pushes one local file to a remote transfer service in fixed-size chunks and then confirms,
 * archives and cleans up after it. InitializeParams must run first, because every other method
 * reads the configuration objects it stores. A caller pushes the full chunks with PushMainChunks,
 * then any shorter tail with PushRemainderChunk, and then calls VerifyFileHash, ArchiveFile and
 * CleanUp. Each network call goes through the static Transfer class. Listeners learn of progress
 * through FileChunkPushed after each chunk and through FilePushed once the file is archived. Empty
 * files skip the transfer and go through ArchiveZeroKbFile.
 */
using System;
using System.IO;
using NorteTor.Config;
using NorteTor.AtlasConnect;
using System.Diagnostics;
using AtlasConnectEncryption;
using CyveLor;
using FileMode = NorteTor.AtlasConnect.FileMode;


namespace NorteTor
{
    public class PushAC1 : IPush
    {
        public event FileTransferEventHandler FilePushed;
        public event FileChunkTransferEventHandler FileChunkPushed;
        /// <summary>
        /// Shuttle and service settings and the log target, set by InitializeParams and shared by
        /// every push step; until that call they are null.
        /// </summary>
        IShuttleConfig acShuttleConfig;
        IServiceConfig acServiceConfig;
        LogShuttleParams acShuttleParams;
        /// <summary>
        /// Only ArchiveZeroKbFile assigns this, replacing it with a new log entry on each call.
        /// </summary>
        LogLocalParams acLocalParams;
        /// <summary>
        /// Keeps references to the given objects without copying them. shuttleConf is passed by ref
        /// but never reassigned, so later changes made through the field, such as clearing
        /// RemotePushFolder, are seen by the caller's object.
        /// </summary>
        public void InitializeParams(IServiceConfig serviceConf, ref IShuttleConfig shuttleConf, LogShuttleParams shuttleParams)
        {
            acServiceConfig = serviceConf;
            acShuttleConfig = shuttleConf;
            acShuttleParams = shuttleParams;
        }

        public bool GetRemotePushDirectory()
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040101, "Enter:GetRemotePushDirectory");

            // The folder is cleared only when it is non-blank and the user is not a power user.
            // Because || short-circuits, the IsPowerUser network call, which retries, runs only
            // when a folder is set; a blank folder stays as it is.
            if (!(string.IsNullOrWhiteSpace(acShuttleConfig.RemotePushFolder) || Transfer.IsPowerUser(acServiceConfig, acShuttleConfig, acShuttleParams)))
            {
                acShuttleConfig.RemotePushFolder = string.Empty;
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040102, "Exit:GetRemotePushDirectory");
            // Returns true on every path; a failed role lookup shows up as an exception thrown
            // from IsPowerUser.
            return true;
        }

        public bool PushHeartBeat()
        {
            return true;
        }

        public string EncryptDecryptFile(string filePath)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040201, "Enter:EncryptDecryptFile");
            string encryptedFile;
            try
            {
                // A crypto failure is traced with its exception and rethrown unchanged. Any other
                // exception passes through without being traced here.
                encryptedFile = Helper.EncryptDecryptFileWhilePush(acShuttleConfig, filePath);
            }
            catch (System.Security.Cryptography.CryptographicException ex)
            {
                acShuttleConfig.PushTraceSource.TraceData(TraceEventType.Error, 14040202, ex);
                throw;
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040203, "Exit:EncryptDecryptFile");
            return encryptedFile;
        }

        /// <summary>
        /// Sends chunks 1 through chunkLoopCount, each FileChunkSize bytes long. The first chunk
        /// creates the remote file and later chunks append to it. The return value is the counter
        /// after the loop ends, which is one past the last chunk number: with chunkLoopCount 3 it
        /// returns 4, and with 0 the loop body never runs and it returns 1.
        /// </summary>
        public int PushMainChunks(PushFileParams fileParams)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040301, "Enter:PushMainChunks");
            byte[] pushFileChunk = null;
            FileMode pushFileMode;
            int count = 1;
            for (count = 1; count <= fileParams.chunkLoopCount; count++)
            {
                // The offset is the number of chunks already sent times the chunk size. With a
                // size of 1000, chunks 1, 2 and 3 read from offsets 0, 1000 and 2000.
                pushFileChunk = Helper.GetChunkFromFile(fileParams, acShuttleConfig.FileChunkSize, acShuttleConfig.FileChunkSize * (count - 1));
                // Only the first chunk opens the remote file with Create, so sending the chunks
                // out of order would overwrite earlier data.
                pushFileMode = (count == 1) ? FileMode.Create : FileMode.Append;
                acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14040302, "Beging calling web method WriteFile; Pushing chunk size:" + acShuttleConfig.FileChunkSize);
                Transfer.WriteFile(acServiceConfig, acShuttleConfig, fileParams, pushFileChunk, pushFileMode, count);
                acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14040303, "End calling web method WriteFile");
                // The result is not used; the call only writes its enter and exit trace lines.
                IsEndOfSegment(fileParams, count);
                if (FileChunkPushed != null)
                {
                    // Reports cumulative bytes sent as chunk size times chunk number, for example
                    // 2000 after the second 1000-byte chunk, against the original file size.
                    FileChunkPushed(acShuttleConfig.FileChunkSize * count, fileParams.origFilepath, fileParams.originalFileSize);
                }
                pushFileChunk = null;
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040304, "Exit:PushMainChunks");
            return count;
        }

        public bool PushRemainderChunk(PushFileParams fileParams, int chunkCount)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040401, "Enter:PushRemainderChunk");
            // Does nothing when the file length is an exact multiple of the chunk size. For a
            // 2500-byte file with 1000-byte chunks, chunkLoopCount is 2 and the remainder of 500
            // is read from offset 2000.
            if (fileParams.remainderChunk > 0)
            {
                byte[] pushFileChunk = null;
                pushFileChunk = Helper.GetChunkFromFile(fileParams, fileParams.remainderChunk, acShuttleConfig.FileChunkSize * fileParams.chunkLoopCount);
                // With no full chunks, meaning the file is smaller than one chunk, this tail is
                // the first write and must create the remote file instead of appending.
                FileMode pushFileMode = (fileParams.chunkLoopCount == 0) ? FileMode.Create : FileMode.Append;
                acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14040402, "Beging calling web method WriteFile; Reminder chunk :" + fileParams.remainderChunk);
                Transfer.WriteFile(acServiceConfig, acShuttleConfig, fileParams, pushFileChunk, pushFileMode, chunkCount);
                acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14040403, "End calling web method WriteFile");
                // The returned value is ignored, so this call does not change the outcome of the
                // push.
                VerifyChunkHash(fileParams, pushFileChunk, true);
                if (FileChunkPushed != null)
                {
                    // The tail is the last piece, so progress is reported as the whole original
                    // size.
                    FileChunkPushed(fileParams.originalFileSize, fileParams.origFilepath, fileParams.originalFileSize);
                }
                pushFileChunk = null;
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040404, "Exit:PushRemainderChunk");
            return true;
        }

        /// <summary>
        /// Returns true for every input without reading fileParams or the chunk.
        /// </summary>
        public bool VerifyChunkHash(PushFileParams fileParams, byte[] pushFileChunk, bool eos)
        {
            return true;
        }

        /// <summary>
        /// Hashes the local file at tempFilePathForEncDec and asks the server through ConfirmPush
        /// to accept that hash for the pushed file. It returns true when the server accepts it;
        /// when the server refuses, it records the transfer as failed and throws
        /// InvalidOperationException, so it never returns false.
        /// </summary>
        public bool VerifyFileHash(PushFileParams fileParams)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040501, "Enter:VerifyFileHash");
            string cryptedHash = string.Empty;
            bool returnValue = false;
            bool isInfiniteTimeOut = false;
            using (FileStream stream = new FileStream(fileParams.tempFilePathForEncDec, System.IO.FileMode.Open, FileAccess.Read))
            {
                cryptedHash = Encryption.ComputeHash(stream);
            }
            // 500 * 1024 * 1024 is 524,288,000 bytes. Only a file larger than this gets an
            // unlimited timeout on the confirmation call.
            if (fileParams.originalFileSize > 500 * 1024 * 1024)
            {
                isInfiniteTimeOut = true;
                acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14040502, "AC1 - File size more than 500 MB. Enabling infinite webservice timeout");
            }
            returnValue = Transfer.ConfirmPush(acServiceConfig, acShuttleConfig, fileParams, cryptedHash, isInfiniteTimeOut);
            if (!(returnValue))
            {
                Helper.PushLogFileTransferStatus(acShuttleConfig, acShuttleParams, fileParams, false);
                throw new InvalidOperationException("Hash verification failed for file: " + fileParams.origFilepath);
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040503, "Exit:VerifyFileHash");
            return returnValue;
        }

        public bool ArchiveFile(PushFileParams fileParams)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040601, "Enter:ArchiveFile");
            // The archive keeps the original file name inside PushArchiveDirectory, joined with a
            // backslash, so the configured directory should not end with a separator.
            string archivePath = acShuttleConfig.PushArchiveDirectory + @"\" + Path.GetFileName(fileParams.origFilepath);
            Utils.ArchiveFile(acShuttleConfig.SectionName, acServiceConfig.ACClientServiceName, archivePath, fileParams.origFilepath, Convert.ToString(acShuttleConfig.TempArchiveMode), acShuttleConfig.ThresholdLimitToArchive, acShuttleConfig.PushHoldDownLoop, acServiceConfig.LoopWaitTime);
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14040602, "File Pushed: " + acShuttleConfig.PushDirectory + @"\" + fileParams.renamedFileName + "; File archived successfully:" + fileParams.origFilepath);
            // The success status is logged only after Utils.ArchiveFile returns, so an archive
            // failure throws before the transfer is recorded as successful and before FilePushed
            // is raised.
            Helper.PushLogFileTransferStatus(acShuttleConfig, acShuttleParams, fileParams, true);
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040603, "Exit:ArchiveFile");
            if (FilePushed != null)
            {
                FilePushed(fileParams.origFilepath);
            }
            return true;
        }

        /// <summary>
        /// Moves a zero-length file straight into the local archive without any network call, then
        /// writes a warning both to the trace and to the log with event code 9006.
        /// </summary>
        public bool ArchiveZeroKbFile(string filePath)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040701, "Enter:ArchiveZeroKbFile");
            string archivePath = acShuttleConfig.PushArchiveDirectory + @"\" + Path.GetFileName(filePath);
            Utils.ArchiveFile(acShuttleConfig.SectionName, acServiceConfig.ACClientServiceName, archivePath, filePath, Convert.ToString(acShuttleConfig.TempArchiveMode), acShuttleConfig.ThresholdLimitToArchive, acShuttleConfig.PushHoldDownLoop, acServiceConfig.LoopWaitTime);
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Warning, 14040702, filePath + " is a 0 kb file and moved to local archive without pushing.");
            acLocalParams = new LogLocalParams(acShuttleConfig.SectionName + ": " + "\"" + filePath + "\"" + " is a 0 kb file and moved to local archive without pushing.", null, Utils.LogTypes.Normal, Utils.FileTransferMode.File, string.Empty, string.Empty, string.Empty, 0, Utils.Event_Code._9006_ACCLIENT_SERVICE_INFO, Utils.Severity_Level._40_AC_SERVICE);
            Utils.WriteToALog(acLocalParams, acShuttleParams, 2000);
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040703, "Exit:ArchiveZeroKbFile");
            return true;
        }

        public bool CleanUp(PushFileParams fileParams)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040801, "Enter:CleanUp");
            // The temporary file is deleted only when it exists and ArchiveMode is not 6; with
            // mode 6 it is kept. A missing file is not an error.
            if (File.Exists(fileParams.tempFilePathForEncDec) && acShuttleConfig.ArchiveMode != 6)
            {
                File.Delete(fileParams.tempFilePathForEncDec);
                acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080102, "Deleted temporary file :" + fileParams.tempFilePathForEncDec);
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040802, "Exit:CleanUp");
            return true;
        }

        /// <summary>
        /// True only for the last full chunk of a file that has no remainder; for example, chunk 3
        /// of 3 with a remainder of 0.
        /// </summary>
        bool IsEndOfSegment(PushFileParams fileParams, int count)
        {
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040803, "Enter:IsEndOfSegment");
            bool returnValue = false;
            if ((count == fileParams.chunkLoopCount) && (fileParams.remainderChunk == 0))
            {
                returnValue = true;
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14040804, "Exit:IsEndOfSegment");
            return returnValue;
        }
    }
}
