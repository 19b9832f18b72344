/*
 * Pulls files from a remote server into a local pull directory, using an IPull client for the
 * transfer steps. PullFiles initialises the client, checks disk space, lists remote files with one
 * of two web methods chosen by server version, and passes each name to PullFile; ClientPullFile
 * does the same for a single name. PullFile builds target and temporary paths, then GetFile
 * fetches chunks, writes each one to the temporary file and has the client verify it, before the
 * client's PostPull and CleanUp finish the file. Listing, each file pull and each disk write retry
 * with logging and a wait, and rethrow on the last attempt.
 */
using System;
using System.Diagnostics;
using System.IO;
using CyveLor;
using System.Data;
using System.Threading;
using AtlasConnectEncryption;
using NorteTor.Config;

namespace NorteTor
{
    /// <summary>
    /// Class contains main functions to Pull files from AtlasConnect Server
    /// </summary>
    public class Pull
    {
        /// <summary>
        /// AtlasConnect Shuttle Configuration interface instnace
        /// </summary>
        private IShuttleConfig acShuttleConfig;
        /// <summary>
        /// AtlasConnect Service Configuration interface instnace
        /// </summary>
        private IServiceConfig acServiceConfig;
        /// <summary>
        /// AtlasConnect Logging parameters instnace
        /// </summary>
        private LogShuttleParams shuttleParams;
        /// <summary>
        /// AtlasConnect Local Logging parameters instnace
        /// </summary>
        private LogLocalParams localParams;

        /// <summary>
        /// Builds the shuttle logging parameters once from the configuration. Every log write in
        /// this class uses them, and so does the pull client after InitializeParams hands them
        /// over.
        /// </summary>
        public Pull(IShuttleConfig shuttleConf,IServiceConfig serviceConf)
        {
            acShuttleConfig = shuttleConf;
            acServiceConfig = serviceConf;
            shuttleParams = new LogShuttleParams(shuttleConf.UserName, shuttleConf.SectionName, shuttleConf.SiteID, serviceConf.ACClientServiceName, false, String.Empty);

        }
        #region Event Declaration
        /// <summary>
        /// Raised after each chunk is written, with the temporary file's length so far, the target
        /// path and the remote file size, which together give bytes written against the total.
        /// </summary>
        public event FileChunkTransferEventHandler FileChunkPulled;
        /// <summary>
        /// Raised only by LogZeroKbArchivedMessage, with the same text it traces and logs.
        /// </summary>
        public event WriteMessageEventHandler WritePullMessage;

        #endregion Event Declaration

        /// <summary>
        /// Drives a full pull run. The client is initialised first because every later client call
        /// reads the configuration it stores. Servers flagged Is408AndAboveServer return a string
        /// array from DirectoryListing; older ones return a DataSet whose first table's first
        /// column holds the names. Files are pulled one at a time in list order. An exception that
        /// outlives PullFile's retries ends the run, and later files are not pulled. Returns true
        /// whenever it completes.
        /// </summary>
        public bool PullFiles(IPull pullClient)
        {

            string[] fileList = null;
            DataSet dsFileList = null; 

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050201, "Enter:PullFiles");

            pullClient.InitializeParams(acServiceConfig,ref acShuttleConfig, shuttleParams);

            // Low disk space is logged by this call, and the pull continues either way.
            this.CheckFreeSpace();

            if (acShuttleConfig.Is408AndAboveServer)
            {
                fileList = this.GetArrayFileList();
                if (fileList.Length != 0)
                {
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050202, ">>>>> User:" + acShuttleConfig.UserName + ";Url :" + acShuttleConfig.URL + ";Remote Pull Folder : " + acShuttleConfig.RemotePullFolder + "<<<<<");
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050203, "Total files to be pulled:" + fileList.Length);
                }
                else
                {
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Verbose, 14050204, "No files to be pulled");
                }

                foreach (string fileNameInArray in fileList)
                {
                    this.PullFile(pullClient, fileNameInArray);
                }
            }
            else
            {
                dsFileList = this.GetDataSetFileList();
                if (dsFileList.Tables[0].Rows.Count > 0)
                {
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050205, ">>>>> User:" + acShuttleConfig.UserName + ";Url :" + acShuttleConfig.URL + ";Remote Pull Folder : " + acShuttleConfig.RemotePullFolder + "<<<<<");
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050206, "Total files to be pulled:" + dsFileList.Tables[0].Rows.Count);
                }
                else
                {
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Verbose, 14050207, "No files to be pulled");
                }

                foreach (DataRow dataRow in dsFileList.Tables[0].Rows)
                {
                    this.PullFile(pullClient, Convert.ToString(dataRow[0]));
                }
            }

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14050208, "Exit:PullFiles");
            return true;
        }
        /// <summary>
        /// Lists remote files with DirectoryListing, which also reports by ref whether the user is
        /// a power user. After the loop, RemotePullFolder is cleared on the shared configuration
        /// for a non-power user, so PullFile and the client see it empty from then on.
        /// </summary>
        public string[] GetArrayFileList()
        {
            bool powerUser = false;
            string[] fileList = null;
            
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050301, "Enter : GetArrayFileListMethod");

            // The loop makes at most PullHoldDownLoop + 1 attempts. For example, with
            // PullHoldDownLoop 3, failures on attempts 0 to 2 are logged and followed by a
            // LoopWaitTime sleep, and a failure on attempt 3 is rethrown. A success breaks out at
            // once.
            for (int loopCount = 0; loopCount <= acShuttleConfig.PullHoldDownLoop; loopCount++)
            {
                try
                {
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Verbose, 14050302, "Begin calling web method DirectoryListing");
                    fileList = Transfer.DirectoryListing(acServiceConfig,acShuttleConfig,ref powerUser);
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Verbose, 14050303, "End calling web method DirectoryListing");
                    break;
                }
                catch (Exception ex)
                {
                    if (loopCount == acShuttleConfig.PullHoldDownLoop)
                        throw;

                    acShuttleConfig.PullTraceSource.TraceData(TraceEventType.Error, 14050304, ex);
                    Utils.WriteToALog(new LogLocalParams("", ex, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.UnknownTransferError, Utils.Severity_Level.Error), shuttleParams, 2000);
                    Thread.Sleep(acServiceConfig.LoopWaitTime);
                }
            }
            //override remote pull from/to folders if the user is not power user
            if (acShuttleConfig.RemotePullFolder != String.Empty && !powerUser)
                acShuttleConfig.RemotePullFolder = String.Empty;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14050305, "Exit : GetArrayFileListMethod");
        
            return fileList;
        }
        /// <summary>
        /// Listing for older servers. Here the power-user check is a separate call made before the
        /// listing, so RemotePullFolder is already cleared for a non-power user when
        /// OutboxDirectoryListing runs. Retries follow the same pattern as GetArrayFileList.
        /// </summary>
        public DataSet GetDataSetFileList()
        {
            DataSet fileList = null;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050401, "Enter : GetDataSetFileList");

            //override remote pull from/to folders if the user is not power user
            if (acShuttleConfig.RemotePullFolder != String.Empty && !Transfer.IsPowerUser(acServiceConfig, acShuttleConfig, shuttleParams))
                acShuttleConfig.RemotePullFolder = String.Empty;

            for (int loopCount = 0; loopCount <= acShuttleConfig.PullHoldDownLoop; loopCount ++)
            {
                try
                {
                    //call Web Method OutboxDirectoryListing
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050402, "Begin calling web method OutboxDirectoryListing");
                    fileList = Transfer.OutboxDirectoryListing(acServiceConfig,acShuttleConfig);
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050403, "End calling web method OutboxDirectoryListing");
                    break;
                }
                catch (Exception ex)
                {
                    if (loopCount == acShuttleConfig.PullHoldDownLoop)
                        throw;

                    acShuttleConfig.PullTraceSource.TraceData(TraceEventType.Error, 14050404, ex);
                    Utils.WriteToALog(new LogLocalParams("", ex, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.UnknownTransferError, Utils.Severity_Level.Error), shuttleParams, 2000);
                    Thread.Sleep(acServiceConfig.LoopWaitTime);
                }
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14050405, "Exit : GetDataSetFileList");
            return fileList;
        }
        /// <summary>
        /// Pulls one named file without listing and without the disk-space check. InitializeParams
        /// must run first because PullFile's client calls read the configuration it stores. The ref
        /// argument also lets the client replace acShuttleConfig.
        /// </summary>
        public void ClientPullFile(IPull pullClient, string fileName)
        {
            pullClient.InitializeParams(acServiceConfig, ref acShuttleConfig, shuttleParams);
            this.PullFile(pullClient,fileName);
        }
        /// <summary>
        /// Pulls one file with whole-file retries. Any exception starts the file again from chunk
        /// 0, including a hash mismatch thrown by the client or a path outside the pull directory;
        /// the last attempt rethrows. A file that fails the .ZIP check, or whose remote size is 0,
        /// returns without PostPull or CleanUp, and those early returns skip the Stop trace.
        /// </summary>
        private void PullFile(IPull pullClient, string fileName)
        {
            PullFileParams fileParams;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050501, "Enter: PullFile");

            for (int loopCount = 0; loopCount <= acShuttleConfig.PullHoldDownLoop; loopCount++)
            {
                acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050502, "Enter HoldDownLoop count:" + loopCount);
                try
                {
                    // New parameters on each attempt keep sizes and paths from a failed attempt
                    // out of the next one. Because the chunk index starts again at 0,
                    // WriteFileToDisk recreates the temporary file.
                    fileParams = new PullFileParams();
                    //calls the main Pull method
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050503, "Enter: Pull");

                    //Verify if the .ZIP extension is present when decompress after pull is enabled
                    if (!this.ValidateDecompressAfterPull(fileName))
                        return;

                    fileParams.fileName = fileName;
                    // The target path comes first because the temporary path is derived from it.
                    // For example, C:\Pull\a.txt gives C:\Pull\a.tmp when PullTempExt is ".tmp"
                    // and the extension is replaced.
                    fileParams.origFilepath = this.GetOriginalFilePath(fileName);
                    fileParams.tempFilePath = this.GetTemporaryFilePath(fileParams.origFilepath);

                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050504, ">>>Begin pulling files:" + fileParams.origFilepath + "<<<");
                    this.GetFile(pullClient, fileName, ref fileParams);
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050505, "Original filename: " + acShuttleConfig.PullDirectory + "\\" + fileParams.fileName + ";Pullingfilename:" + fileParams.origFilepath);

                    //if fileToBePulled is 0KB, log pull message and return
                    if (fileParams.originalFileSize == 0)
                    {
                        // GetFile wrote nothing for a zero-size file, so there is nothing to
                        // post-process and the file is only reported.
                        this.LogZeroKbArchivedMessage(fileName);
                        return;
                    }
                    // CleanUp runs only after PostPull and the CSV log entry have both succeeded.
                    pullClient.PostPull(fileParams);

                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050506, "File pulled successfully: " + fileParams.origFilepath);
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050507, ">>> End pulling file " + fileParams.origFilepath + "<<<");
                    
                    Utils.WriteToCSVLogs(acShuttleConfig.SectionName, fileParams.origFilepath, "Pull", fileParams.originalFileSize, "File pulled successfully");
                    pullClient.CleanUp();

                    // The loop breaks only after a full success. Every other way out of the try is
                    // a return or an exception.
                    break;
                }
                catch (Exception ex)
                {
                    if (loopCount == acShuttleConfig.PullHoldDownLoop)
                        throw;

                    acShuttleConfig.PullTraceSource.TraceData(TraceEventType.Error, 14050508, ex);
                    Utils.WriteToALog(new LogLocalParams("", ex, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.UnknownTransferError, Utils.Severity_Level.Error), shuttleParams, 2000);
                    Thread.Sleep(acServiceConfig.LoopWaitTime);
                }
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14050509, "Exit : PullFile");
        }
        /// <summary>
        /// Reports a zero-size remote file three ways: a trace warning, the WritePullMessage event
        /// when it has subscribers, and a log entry with code NoBytesTransferred. It overwrites the
        /// shared localParams field.
        /// </summary>
        private void LogZeroKbArchivedMessage(string fileName)
        {
            string pullMessage = "\"" + fileName + "\" is a 0 kb file and moved to local archive without pulling.";
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Warning, 14050601, pullMessage);
            
            if (this.WritePullMessage != null)
                this.WritePullMessage(pullMessage);

            localParams = new LogLocalParams(pullMessage, null, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.NoBytesTransferred, Utils.Severity_Level.Error);
            Utils.WriteToALog(localParams, shuttleParams, 2000);
        }
        /// <summary>
        /// Fetches chunks in order until the client reports end of file, and each call writes the
        /// remote size by ref into fileParams.originalFileSize. A chunk is written, verified and
        /// the index advanced only while that size is above 0, so a zero-size file stays on chunk 0
        /// until eof and never creates a temporary file. Each chunk is written before it is
        /// verified, so a bad chunk is already on disk when VerifyHash fails. Returns the final
        /// eof, which is true on every normal exit.
        /// </summary>
        private bool GetFile(IPull pullClient, string fileName,ref PullFileParams fileParams)
        {
            byte[] chunkArray = null;
            int chunkLoopCount = 0;
            bool eof = false;

            //Loop until entire file has been pulled
            while (!eof)
            {
                //call Web Method GetFile               
                eof = pullClient.GetChunk(fileName,chunkLoopCount,ref chunkArray,ref fileParams.originalFileSize);

                //if the filesize is 0KB thn exit from writing and verifying hash
                if (fileParams.originalFileSize > 0)
                {
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050701, "Chunk size " + chunkArray.Length + " saved to file " + fileParams.tempFilePath);

                    //writes the file to disk
                    this.WriteFileToDisk(fileParams, chunkArray, chunkLoopCount);

                    //call Web Method GetFileHashCheckWithoutArchive to validate individual chunk
                    pullClient.VerifyHash(fileParams, chunkLoopCount, chunkArray);
                    chunkLoopCount++;
                    // Cleared before the next GetChunk call, which receives the array by ref.
                    chunkArray = null;
                }
            }
            return eof;
        }
        /// <summary>
        /// Asks Utils.CheckFreeDriveSpace about the pull directory against DiskSpaceAlertMargin. On
        /// a false answer it traces, logs an error entry and returns false; otherwise it returns
        /// true.
        /// </summary>
        private bool CheckFreeSpace()
        {
            bool freeSpace = true;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050801, "Enter : CheckFreeSpace method");

            //check free space in drive
            if (!Utils.CheckFreeDriveSpace(acShuttleConfig.PullDirectory, acServiceConfig.DiskSpaceAlertMargin))
            {
                acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Warning, 14050802, "Local disk space is very low");
                localParams = new LogLocalParams("Local disk space is very low", null, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.UnknownTransferError, Utils.Severity_Level.Error);
                Utils.WriteToALog(localParams, shuttleParams, 2000);
                freeSpace = false;
            }

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14050803, "Exit : CheckFreeSpace method");
            return freeSpace;
        }
        /// <summary>
        /// Verify if the .ZIP extension is present when decompress after pull is enabled
        /// </summary>
        private bool ValidateDecompressAfterPull(string fileName)
        {
            string logMessage;
            bool status = true;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050804, "Enter : ValidateDecompressAfterPull method");

            //Verify if the .ZIP extension is present when decompress after pull is enabled
            if (acShuttleConfig.DecompressAfterPull & Path.GetExtension(fileName).ToUpper() != ".ZIP")
            {
                // This check applies only when DecompressAfterPull is set. The extension is
                // compared upper-cased, so a.zip and a.Zip pass, while a.txt and a name with no
                // extension fail and are logged as PullDecryptionError.
                logMessage = "The shuttle " + acShuttleConfig.SectionName + " is pulling data that cannot be decompressed. " +
                            "Please verify if the data is compressed. If not, please configure the shuttle " + acShuttleConfig.SectionName + " not to enable decompression.";
                acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Warning, 14050805, logMessage);
                localParams = new LogLocalParams(logMessage, null, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.PullDecryptionError, Utils.Severity_Level.Error);
                Utils.WriteToALog(localParams, shuttleParams, 2000);
                // Waits 120000 ms, two minutes, before returning false. Because files are pulled
                // one after another, this holds up the rest of the PullFiles run, and PullFile
                // then returns without pulling this file.
                Thread.Sleep(120000);
                status = false;
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14050806, "Exit : ValidateDecompressAfterPull method");
            return status;
        }
        /// <summary>
        /// Writes one chunk to the temporary file, creating it for chunk 0 and appending for later
        /// chunks, so chunks must arrive in index order. Each write opens and closes the file with
        /// FileOptions.WriteThrough. FileChunkPulled is raised while the stream is still open, so
        /// its Length is the number of bytes written so far.
        /// </summary>
        private void WriteFileToDisk(PullFileParams fileParams, byte[] chunkArray, int chunkLoopCount)
        {
            int maxLoopCounter = 5;

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14050901, "Enter : WriteFileToDisk");
            for (int loopCount = 0; loopCount <= maxLoopCounter; loopCount++)
            {
                try
                {
                    FileMode fileMode;

                    // If the first chunk of data, delete the file if it already exsits else append.                
                    if (chunkLoopCount == 0)
                    {
                        if (File.Exists(fileParams.tempFilePath))
                        {
                            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050902, "Temporary File already exists. Deleting file: " + fileParams.tempFilePath);
                            // The delete is needed because FileMode.CreateNew throws an
                            // IOException when the file exists, as it can after an earlier failed
                            // attempt.
                            File.Delete(fileParams.tempFilePath);
                        }

                        fileMode = FileMode.CreateNew;

                    }
                    else
                    {
                        fileMode = FileMode.Append;
                    }

                    //opens a filestream and writes chunk to disk
                    using (FileStream fs = new FileStream(fileParams.tempFilePath, fileMode, FileAccess.Write, FileShare.None, 8, FileOptions.WriteThrough))
                    {
                        fs.Write(chunkArray, 0, chunkArray.Length);
                        if (this.FileChunkPulled != null)
                        {
                            this.FileChunkPulled(fs.Length, fileParams.origFilepath, fileParams.originalFileSize);
                        }
                        fs.Close();
                    }
                    break;
                }
                //Event occurs when the file pull directory is deleted.
                catch (DirectoryNotFoundException)
                {
                    // DirectoryNotFoundException derives from IOException, so this clause must
                    // come before the IOException one. A missing pull directory is recreated, and
                    // the loop then retries at once, without logging or waiting.
                    if (!Directory.Exists(acShuttleConfig.PullDirectory))
                    {
                        acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14050903, "Pull Directory " + acShuttleConfig.PullDirectory + " not found. Created at runtime");
                        Directory.CreateDirectory(acShuttleConfig.PullDirectory);
                    }
                    // The rethrow happens when loopCount is 4, the fifth attempt.
                    if (loopCount + 1 == maxLoopCounter)
                        throw;
                }
                catch (IOException ex)
                {
                    // Other I/O failures, such as a sharing violation under FileShare.None, are
                    // logged and followed by a LoopWaitTime wait. With maxLoopCounter 5, loopCount
                    // runs from 0 to 5, and a failure on loopCount 5 is rethrown.
                    if (loopCount == maxLoopCounter)
                        throw;

                    acShuttleConfig.PullTraceSource.TraceData(TraceEventType.Error, 14050905, ex);
                    Utils.WriteToALog(new LogLocalParams("", ex, Utils.LogTypes.GeneralPull, Utils.FileTransferMode.NotSpecified, "", "", "", 0, Utils.Event_Code.UnknownTransferError, Utils.Severity_Level.Error), shuttleParams, 2000);
                    Thread.Sleep(acServiceConfig.LoopWaitTime);
                }
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14050906, "Exit : WriteFileToDisk");
            return;
        }
        /// <summary>
        /// Builds the local target path by joining PullDirectory and the file name with a
        /// backslash. When PullMatchPattern is set and DecompressAfterPull is off, the name is
        /// first passed through Utils.RenameFileEx with the match and rename patterns. The result
        /// must lie inside the pull directory, or an InvalidOperationException is thrown, which
        /// PullFile retries like any other failure.
        /// </summary>
        private string GetOriginalFilePath(string fileName)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14051001, "Enter : getTemporaryFileName method");
            string origFilepath = null;

            //Override original filename with Pattern specified
            if (acShuttleConfig.PullMatchPattern != String.Empty & !acShuttleConfig.DecompressAfterPull)
            {
                origFilepath = acShuttleConfig.PullDirectory + "\\" + Utils.RenameFileEx(fileName, acShuttleConfig.PullMatchPattern, acShuttleConfig.PullRenPattern);
            }
            else
            {
                origFilepath = acShuttleConfig.PullDirectory + "\\" + fileName;
            }
            // For example, PullDirectory C:\Pull and name ..\x.txt give C:\Pull\..\x.txt, which
            // GetFullPath resolves to C:\x.txt. That does not start with C:\Pull\, so the name is
            // rejected.
            if (!this.IsInsidePullDirectory(origFilepath))
                throw new InvalidOperationException("File name resolves outside the pull directory: " + fileName);

            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14051002, "Exit : getTemporaryFileName method");
            return origFilepath;
        }
        /// <summary>
        /// Both paths are normalised with GetFullPath and compared ignoring case. The trailing
        /// separator stops a sibling such as "C:\PullX" from matching "C:\Pull". The length check
        /// rejects the directory itself.
        /// </summary>
        private bool IsInsidePullDirectory(string filePath)
        {
            string basePath = Path.GetFullPath(acShuttleConfig.PullDirectory + "\\");
            if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
                basePath += Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(filePath);
            return fullPath.Length > basePath.Length && fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }
        /// <summary>
        /// Derives the temporary path that chunks are written to before the client's PostPull works
        /// on the file. With PullTempExt ".tmp" and TempExtensionAppend off, C:\Pull\a.txt and
        /// C:\Pull\a both become C:\Pull\a.tmp; with it on, C:\Pull\a.txt becomes
        /// C:\Pull\a.txt.tmp. Appending uses PullTempExt as given, so it needs its own leading dot,
        /// while Path.ChangeExtension adds one when it is missing.
        /// </summary>
        private string GetTemporaryFilePath(string filePath)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14051101, "Enter : GetTemporaryFilePath method");
            string tempFilePath = null;

            //If the .TMP extension should replace the existing file extension
            if (!acShuttleConfig.TempExtensionAppend)
            {
                //Change the original extension to .TMP
                if (Path.HasExtension(filePath))
                    tempFilePath = Path.ChangeExtension(filePath, acShuttleConfig.PullTempExt);
                else
                    tempFilePath = filePath + acShuttleConfig.PullTempExt;
            }
            else
            {
                //Append the .TMP extension to the file
                tempFilePath = filePath + acShuttleConfig.PullTempExt;
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14051102, "Exit : GetTemporaryFilePath method");
            return tempFilePath;
        }
    }
}
