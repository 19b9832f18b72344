/*
 * Completes a file pull on the client after its chunks have been downloaded to a temp file.
 * PostPull runs ConfirmPull first, which records the file name in the registry, hashes the temp
 * file and asks the server to confirm and archive it. It then decrypts or encrypts the temp file
 * and renames it to its original path. CleanUp deals with temp files left behind by an interrupted
 * run: it restores their names from the registry or from the rename patterns, and moves whatever
 * is still left to the error directory. InitializeParams must be called before any other method,
 * because all of them read the stored configs.
 */
using NorteTor.AtlasConnect;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;
using System;
using CyveLor;
using System.Xml.Serialization;
using System.Data;
using NorteTor.Config;
using AtlasConnectEncryption;



namespace NorteTor
{
    /// <summary>
    /// Implements IPull; it holds no transfer state between calls other than the configs and the
    /// registry key handle.
    /// </summary>
    public class PullAC1 : IPull
    {
        private IShuttleConfig acShuttleConfig;
        private IServiceConfig acServiceConfig;
        private LogShuttleParams acShuttleParams;
        private LogLocalParams acLocalParams;

        /// <summary>
        /// oKey is shared by SaveFileNameToRegistry, which reopens it on every confirm, and
        /// CleanUp, which creates it only while it is still null.
        /// </summary>
        RegistryKey oReg = default(RegistryKey);
        RegistryKey oKey = default(RegistryKey);

        /// <summary>
        /// Raised from ConfirmPull with the original path, before the file has been decrypted and
        /// renamed.
        /// </summary>
        public event FileTransferEventHandler FilePulled;

        /// <summary>
        /// Only stores references; the ref parameter is read once and never assigned back.
        /// </summary>
        public void InitializeParams(IServiceConfig serviceConf, ref IShuttleConfig shuttleConf, LogShuttleParams shuttleParams)
        {
            this.acServiceConfig = serviceConf;
            this.acShuttleConfig = shuttleConf;
            this.acShuttleParams = shuttleParams;
        }
        
        /// <summary>
        /// The result is true whenever the method returns: ConfirmPull either returns true or
        /// throws, and its exception passes straight out of PostPull.
        /// </summary>
        public bool PostPull(PullFileParams fileParams)
        {
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14070101, "Enter : PostPull ");

            // The order matters: the server must confirm the hash of the downloaded bytes before
            // they are transformed, and the rename needs the path that EncryptDecryptFile returns.
            if (ConfirmPull(fileParams))
            {
                string _encDecTempFile = EncryptDecryptFile(fileParams);
                RenameFile(fileParams, _encDecTempFile);

                Helper.PullLogFileTransferStatus(this.acShuttleConfig, this.acShuttleParams, fileParams, true);
            }

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14070102, "Exit : PostPull ");

            return true;
        }

        /// <summary>
        /// Returns the end-of-file flag from the GetFile web call, which fills chunkArray and
        /// remoteFileSize through the refs.
        /// </summary>
        public bool GetChunk(string fileName, int chunkLoopCount, ref byte[] chunkArray, ref long remoteFileSize)
        {
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14070201, "Enter : GetChunk ");

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070202, "Begin calling web method GetFile ");

            bool eof = Transfer.GetFile(this.acServiceConfig, this.acShuttleConfig, fileName, chunkLoopCount, ref chunkArray, ref remoteFileSize);

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070203, "End calling web method GetFile ");

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14070204, "Exit : GetChunk ");

            return eof;
        }

        public bool VerifyHash(PullFileParams fileParams, int chunkLoopCount, byte[] chunkArray)
        {            
            return true;
        }

        /// <summary>
        /// Returns the path of the transformed copy of the temp file, which RenameFile then moves
        /// to the original name.
        /// </summary>
        public string EncryptDecryptFile(PullFileParams fileParams)
        {
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14070301, "Enter : EncryptDecrypt ");
            string _encDecTempFile = Helper.EncryptDecryptFileWhilePull(this.acShuttleConfig, fileParams.tempFilePath);
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14070302, "Exit : EncryptDecrypt ");

            return _encDecTempFile;
        }

        /// <summary>
        /// Passes the original, temp and transformed paths together so the helper can put the
        /// result under the original name.
        /// </summary>
        public bool RenameFile(PullFileParams fileParams, string encDecTempFile)
        {
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14070303, "Enter : RenameFile ");
            bool _renameFile = Helper.RenamePulledEncDecTempFileToOrigFile(this.acShuttleConfig, fileParams.origFilepath, fileParams.tempFilePath, encDecTempFile);
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14070304, "Exit : RenameFile ");

            return _renameFile;
        }

        /// <summary>
        /// Returns true or throws; a false answer from the server never comes back as a return
        /// value.
        /// </summary>
        public bool ConfirmPull(PullFileParams fileParams)
        {            
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14070401, "Enter : ConfirmPull ");
            string _hashCode = string.Empty;
            bool _isArchived = false;

            bool _isLargeFile = false;

            // The name is saved before anything else, so a run that stops later can still be
            // matched by CleanUp.
            this.SaveFileNameToRegistry(fileParams.fileName);

            // The stream is closed before the hash is sent, so the temp file can be deleted below
            // if the server rejects it.
            using (var _fs = new FileStream(fileParams.tempFilePath, System.IO.FileMode.Open))
            {
                _hashCode = Encryption.ComputeHash(_fs);
            }

            // 500 * 1024 * 1024 is 524,288,000 bytes; the check uses the original file size, not
            // the size of the temp file.
            if (fileParams.originalFileSize > 500 * 1024 * 1024)
            {
                this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070402, "File size more than 500 MB. Enabling infinite webservice timeout");
                _isLargeFile = true;
            }

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070403, "Begin web method ConfirmPull");
            // The server's answer means the hash matched and the server archived the file.
            _isArchived = Transfer.ConfirmPull(this.acServiceConfig, this.acShuttleConfig, fileParams, _hashCode, _isLargeFile);
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070404, "End web method ConfirmPull. File Archived at Server: " + _isArchived.ToString());
                        
            //if hash code match is false
            if (!_isArchived)
            {
                //delete the temp file
                if (System.IO.File.Exists(fileParams.tempFilePath))
                {
                    System.IO.File.Delete(fileParams.tempFilePath);
                    this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070405, "Hash verification failed. Temp file: " + fileParams.tempFilePath + " deleted.");
                }

                Helper.PullLogFileTransferStatus(this.acShuttleConfig, this.acShuttleParams, fileParams, false);

                throw new Exception("Hash verification failed for file: " + fileParams.fileName);
            }

            // Handlers see only the original path.
            if (FilePulled != null)
            {
                FilePulled(fileParams.origFilepath);
            }           

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14070406, "Exit : ConfirmPull ");

            return _isArchived;
        }

        /// <summary>
        /// Every file the listing returns is first given a recovery attempt; whatever still exists
        /// afterwards goes to the error directory. The method always returns true.
        /// </summary>
        public bool CleanUp()
        {
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14070501, "Enter : CleanUp ");

            // The listed files are the temp files in PullDirectory that carry PullTempExt.
            string[] _files = Utils.GetCreatingFile(this.acShuttleConfig.PullDirectory, this.acShuttleConfig.PullTempExt);

            foreach (string file in _files)
            {
                // The struct starts with default values; only the name, temp path and origFilepath
                // are set, which is all EncryptDecryptFile and RenameFile read.
                PullFileParams _fileParams = default(PullFileParams);
                _fileParams.fileName = file;
                _fileParams.tempFilePath = file;

                // With this rename pattern the original extension is recovered from the saved
                // names; any other pattern derives the name through RenameFileEx.
                if (this.acShuttleConfig.PullRenPattern == "$1$2$3")
                {
                    // Before any pull of this object was confirmed, the names are the ones an
                    // earlier run saved.
                    if (oKey == null)
                    {
                        // CreateSubKey opens the key when it already exists.
                        oKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\Atlas\\" + this.acServiceConfig.ACClientServiceName);
                    }

                    // A missing value becomes an empty string through Convert.ToString, and it
                    // fails the dot test below.
                    for (int i = 1; i <= 2; i++)
                    {
                        // The registry key holds the last two pulled file names under the install
                        // id plus "1" (newest) and "2" (older).
                        string savedFileName = Convert.ToString(oKey.GetValue(this.acShuttleConfig.ClientShuttleInstallId + i.ToString()));

                        // A name whose only dot is at position 0 is skipped as well.
                        if (savedFileName.IndexOf(".") > 0)
                        {
                            string savedBaseName = Path.GetFileNameWithoutExtension(savedFileName);
                            string savedExtension = Path.GetExtension(savedFileName);

                            // Example: saved "report.csv" and PullTempExt ".tmp" match
                            // "C:\pull\report.tmp", which gives "C:\pull\report.csv". A temp file
                            // that matches neither saved name stays in place and is moved to the
                            // error directory below.
                            if (Path.GetFileName(file) == (savedBaseName + this.acShuttleConfig.PullTempExt))
                            {
                                // Only the PullTempExt at the end of the path is swapped back.
                                _fileParams.origFilepath = file.Substring(0, file.Length - this.acShuttleConfig.PullTempExt.Length) + savedExtension;
                                string _encDecTempFile = EncryptDecryptFile(_fileParams);
                                RenameFile(_fileParams, _encDecTempFile);
                                break;
                            }
                        }                        
                    }                   
                }
                else
                {
                    // The pull directory and the renamed file name are joined with a single
                    // backslash.
                    _fileParams.origFilepath = this.acShuttleConfig.PullDirectory + "\\" + Utils.RenameFileEx(Path.GetFileName(file), this.acShuttleConfig.PullMatchPattern, this.acShuttleConfig.PullRenPattern);

                    //check whether temp file exists
                    if (!System.IO.File.Exists(file))
                    {
                        this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070502, "Skipping as temp file does not exist: " + file);
                    }
                    else
                    {
                        string _encDecTempFile = EncryptDecryptFile(_fileParams);
                        RenameFile(_fileParams, _encDecTempFile);
                    }
                }               
            }
           
            //in case the call happens parallely, some one else would have deleted the file
            foreach (string file in _files)
            {
                // A file that was restored was moved away by RenameFile, so only the files left
                // over fail this check.
                if (System.IO.File.Exists(file))
                {
                    // The error path is PullErrorDirectory followed directly by the file name,
                    // with no separator added.
                    Utils.MoveFileToDirectory(file, this.acShuttleConfig.PullErrorDirectory + Path.GetFileName(file), this.acShuttleConfig.PullTraceSource);
                    this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14070503, "Cleanup - File " + file + " moved to error directory " + this.acShuttleConfig.PullErrorDirectory + Path.GetFileName(file));
                }
            }

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14070504, "Exit : CleanUp ");


            return true;
        }

        private void SaveFileNameToRegistry(string fileName)
        {
            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14070601, "Enter : SaveFileNameToRegistry ");

            oReg = Registry.LocalMachine;

            // Any handle left over from an earlier call or from CleanUp is closed before the key
            // is reopened for writing.
            if (oKey != null)
            {
                oKey.Close();
            }

            oKey = oReg.OpenSubKey("SOFTWARE\\Atlas\\" + this.acServiceConfig.ACClientServiceName, true);

            if (oKey == null)
            {
                oKey = oReg.CreateSubKey("SOFTWARE\\Atlas\\" + this.acServiceConfig.ACClientServiceName);
            }

            // The two values keep the last two names. Example: pulling a.txt and then b.txt leaves
            // "<id>1" = b.txt and "<id>2" = a.txt.
            if (oKey.GetValue(this.acShuttleConfig.ClientShuttleInstallId + "1") == null)
            {
                oKey.SetValue(this.acShuttleConfig.ClientShuttleInstallId + "1", fileName);
            }
            else
            {
                // Slot 2 gets the old value of slot 1 before slot 1 is overwritten; reversing
                // these two calls would lose the older name.
                oKey.SetValue(this.acShuttleConfig.ClientShuttleInstallId + "2", oKey.GetValue(this.acShuttleConfig.ClientShuttleInstallId + "1"));
                oKey.SetValue(this.acShuttleConfig.ClientShuttleInstallId + "1", fileName);
            }

            this.acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14070602, "Exit : SaveFileNameToRegistry ");
        }
    }
}
