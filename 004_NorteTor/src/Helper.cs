using System; 
using System.Net; 
using System.IO; 
using System.Linq; 
using System.Web.Services; 
using System.Diagnostics; 
using NorteTor.Config; 
using static CyveLor.Utils; 
using AtlasConnectEncryption; 
using CyveLor; 
using System.Net.Cache; 

namespace NorteTor 
{ 
    /// <summary> 
    /// Holds the modular transfer functionality,does not contain any reference to the NorteTor Service 
    /// and so can be used independent of the NorteTor Service 
    /// </summary> 
    public static class Helper 
    { 
        /// <summary> 
        /// Get the appropriate proxy based on the ServiceConfig and ShuttleConfig Settings 
        /// </summary> 
        /// <param name="acServiceConfig">AC Service Config</param> 
        /// <param name="acShuttleConfig">AC Shuttle Config</param> 
        /// <returns></returns> 
        public static WebProxy GetProxy(IServiceConfig acServiceConfig, IShuttleConfig acShuttleConfig) 
        { 
            // Every branch assigns a proxy, so callers never get null back. A WebProxy with no
            // address means a direct connection.
            WebProxy webproxy = null; 
            if (acServiceConfig.DefaultProxy) 
            { 
                // The system default proxy is used only when it does not bypass the shuttle URL. A
                // bypassed URL gets a direct proxy.
                if (!WebRequest.DefaultWebProxy.IsBypassed(new Uri(acShuttleConfig.URL))) 
                  webproxy = new WebProxy(WebRequest.DefaultWebProxy.GetProxy(new Uri(acShuttleConfig.URL))); 
                else 
                    webproxy = new WebProxy(); 
            } 
            else if (acServiceConfig.ManualProxy) 
            { 
                // The second argument true makes local addresses bypass the manual proxy.
                webproxy = new WebProxy(acServiceConfig.ProxyAddress + ":" + acServiceConfig.ProxyPort, true); 
                // ProxyUserName must not be null here, since Trim is called on it. An empty or
                // whitespace-only name leaves the proxy without credentials.
                if (acServiceConfig.ProxyUserName.Trim() != string.Empty) 
                { 
                    webproxy.Credentials = new NetworkCredential(acServiceConfig.ProxyUserName, acServiceConfig.ProxyPassword); 
                } 
            } 
            else 

            { 
                webproxy= new WebProxy(); 
            } 
            

            return webproxy; 
        } 




        /// <summary> 
        /// Method reads the chunk of the file for transferringr to server 
        /// </summary> 
        /// <param name="fileParams">Params of file to be transferred</param> 
        /// <param name="chunkSize">Size of chunk</param> 
        /// <param name="chunkOffset">Offset of chunk</param> 
        /// <returns>File chunk into byte array</returns> 
        public static byte[] GetChunkFromFile(PushFileParams fileParams, long chunkSize, long chunkOffset) 
        { 
            // The buffer always has the full chunkSize. When the last chunk is shorter, the tail
            // stays zero-filled, and the return value of Read is ignored, so callers must know the
            // real length.
            var chunk = new byte[chunkSize]; 
            using (var stream = new FileStream(fileParams.tempFilePathForEncDec, FileMode.Open, FileAccess.Read)) 
            { 
                stream.Seek(chunkOffset, SeekOrigin.Begin); 
                // chunkSize must fit in Int32. Convert.ToInt32 throws OverflowException above
                // int.MaxValue.
                stream.Read(chunk, 0, Convert.ToInt32(chunkSize)); 
            } 
            return chunk; 
        }
        /// <summary>
        /// Encrypts the file as per PUSH settings in the config file and returns the path of the file for pushing to server
        /// </summary>
        /// <param name="acShuttleConfig">config information contained in the shuttle</param>
        /// <param name="inputFilePath">path of the file to be encrypted</param>
        /// <returns>output file by considering encrypt mode</returns>
        public static string EncryptDecryptFileWhilePush(IShuttleConfig acShuttleConfig, string inputFilePath)
        {
            // With any mode other than encrypt or decrypt, the input path is returned unchanged
            // and no temp file is made.
            string outputFilePath = inputFilePath;
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 14080101, "Enter: EncryptDecryptFileWhilePush");
            try
            {
                switch (acShuttleConfig.PushEncryptDecrypt)
                {
                    // The suffix is appended, so a.txt becomes a.txt.enc.creating. Any leftover
                    // file from an earlier run is removed first.
                    case EncryptDecrypt.Encrypt: outputFilePath = (inputFilePath + ".enc.creating");
                        if (File.Exists(outputFilePath))
                        {
                            File.Delete(outputFilePath);
                            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080102, "Deleted already exists ouputfile :" + outputFilePath);
                        }
                        Encryption.EncryptFile(inputFilePath, outputFilePath, acShuttleConfig.PushEncryptionLevel); 
                        acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080102, "Encrypted file to " + outputFilePath);
                        break; 
                    case EncryptDecrypt.Decrypt:
                        outputFilePath = (inputFilePath + ".dec.creating");
                        if (File.Exists(outputFilePath))
                        {
                            File.Delete(outputFilePath);
                            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080102, "Deleted already exists ouputfile :" + outputFilePath);
                        }
                        Encryption.DecryptFile(inputFilePath, outputFilePath); 
                        acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080103, "Decrypted file to " + outputFilePath);
                        break; 
               } 
            }
            catch (System.Security.Cryptography.CryptographicException)
            {
                if (File.Exists(outputFilePath))
                {
                  File.Delete(outputFilePath);
                  acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080104, "Temp file deleted:" + outputFilePath);
                }
                throw;
            }
            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Stop, 14080105, "Exit: EncryptDecryptFileWhilePush");
            return outputFilePath; 
        } 
        
        /// <summary>
        ///  Encrypts the file if pulled from server as per PULL settings in the config file and returns the path of the file for pulling from server
        /// </summary>
        /// <param name="acShuttleConfig">config information contained in the shuttle</param>
        /// <param name="inputFilePath">path of the file to be encrypted</param>
        /// <returns>output file by considering encrypt mode</returns>
        public static string EncryptDecryptFileWhilePull(IShuttleConfig acShuttleConfig, string inputFilePath)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14080201, "Enter : EncryptDecryptFileWhilePull");
            // With a mode other than encrypt or decrypt, an empty string is returned, not the
            // input path. RenamePulledEncDecTempFileToOrigFile treats empty as no enc/dec file.
            string outputFilePath = string.Empty;
            try
            {
                switch (acShuttleConfig.PullEncryptDecrypt)
                {
                    // ChangeExtension replaces the last extension, so a.txt.tmp becomes
                    // a.txt.enc.creating. This differs from the push side, which appends.
                    case EncryptDecrypt.Encrypt: outputFilePath = (System.IO.Path.ChangeExtension(inputFilePath, ".enc.creating"));
                        if (File.Exists(outputFilePath))
                        {
                            File.Delete(outputFilePath);
                            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080102, "Deleted already exists ouputfile :" + outputFilePath);
                        }
                        Encryption.EncryptFile(inputFilePath, outputFilePath, acShuttleConfig.PullEncryptionLevel);
                        acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14080202, "Encrypted file to " + outputFilePath);
                        break;
                    case EncryptDecrypt.Decrypt: outputFilePath = (System.IO.Path.ChangeExtension(inputFilePath, ".dec.creating"));
                        if (File.Exists(outputFilePath))
                        {
                            File.Delete(outputFilePath);
                            acShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 14080102, "Deleted already exists ouputfile :" + outputFilePath);
                        }
                        Encryption.DecryptFile(inputFilePath, outputFilePath); 
                        acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14080203, "Decrypted file to " + outputFilePath);
                        break;
               }
            return outputFilePath;
            }
            catch (System.Security.Cryptography.CryptographicException)
            {
                // The empty check covers a failure before any output path was set.
                if (!string.IsNullOrEmpty(outputFilePath) && File.Exists(outputFilePath))
                {
                    File.Delete(outputFilePath);
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14080204, "Temp file deleted: " + outputFilePath);
                }
                throw;
            }
        }

        /// <summary>
        /// Method removes the .tmp from the file name after the file is pulled from server
        /// </summary>
        /// <param name="acShuttleConfig">config information contained in the shuttle</param>
        /// <param name="origFilepath">original path of the pulled file</param>
        /// <param name="encDecTempFile">path of encrypted/decrypted file</param>
        /// <param name="tempExtFilePath">path of pulled file contained .tmp extention</param>
        /// <returns></returns>
        public static bool RenamePulledEncDecTempFileToOrigFile(IShuttleConfig acShuttleConfig, string origFilepath, string tempExtFilePath, string encDecTempFile)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14080301, "Enter : RenameTempFileToOrigFile");

            string pullFilePath = tempExtFilePath;//pulledFilePath

            //Use the encrypted/decrypted temp file instead, if it exists
            if (!string.IsNullOrEmpty(encDecTempFile) && File.Exists(encDecTempFile))
            {
                pullFilePath = encDecTempFile;
            }

            //if the OrigFile already exists , delete it
            if (File.Exists(origFilepath) && File.Exists(pullFilePath))
            {
                File.Delete(origFilepath);
                acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14080302, "Original file: " + origFilepath + " deleted before renaming the temp file to original file");
            }

            if (File.Exists(pullFilePath))
            {
                // File.Move throws if the target exists, which is why the delete above must come
                // first.
                File.Move(pullFilePath,origFilepath);
                acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14080303, "Renamed temporary file: " + tempExtFilePath + " to OrigFile: " + origFilepath);
            }

            //delete the .tmp
            if(File.Exists(tempExtFilePath) && File.Exists(origFilepath))
            {
                File.Delete(tempExtFilePath);
                acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14080304, "Deleted temporary file " + tempExtFilePath);
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14080305, "Exit : RenameTempFileToOrigFile");
            // Always returns true. Failures surface as exceptions from the File calls.
            return true;
        }

        /// <summary>
        /// Takes the cleanup action after detecting left out .tmp files in the pulled directory
        /// </summary>
        /// <param name="acShuttleConfig">config information contained in the shuttle</param>
        /// <returns>True, if cleanup is done successfully</returns>
        public static bool CleanUpPullTempFiles(IShuttleConfig acShuttleConfig)
        {
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14080401, "Enter : CleanUpTempFiles");
            //1.Get all files only with .tmp extension 
            foreach (var file in Utils.GetCreatingFile(acShuttleConfig.PullDirectory,acShuttleConfig.PullTempExt))
            {
                // The file may have gone between listing and this point, for example if another
                // run already handled it.
                if (File.Exists(file)) //Double check again if file exists, in the bigger loop
                {
                    // PullErrorDirectory is concatenated directly, so it must end with a directory
                    // separator.
                    Utils.MoveFileToDirectory(file, acShuttleConfig.PullErrorDirectory + Path.GetFileName(file), acShuttleConfig.PullTraceSource); // move file to error directory
                    acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 14080402, "Cleanup - File " + file + " moved to error directory " + acShuttleConfig.PullErrorDirectory + Path.GetFileName(file));
                }
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14080403, "Exit : CleanUpTempFiles");
            return true;
        } 
        
        /// <summary>
        /// Statuses the File Transfer Mode in the Local log files 
        /// </summary>
        /// <param name="acShuttleConfig">Atlas Connect Shuttle config class.</param>
        /// <param name="acShuttleParams">Atlas Connect Shuttle params class.</param>
        /// <param name="fileParams">fileName,filesize and other file info</param>
        /// <param name="status">Type of the Status,Whether its failure or success.</param>
        public static void PullLogFileTransferStatus(IShuttleConfig acShuttleConfig, LogShuttleParams acShuttleParams,PullFileParams fileParams, bool status)
        {          
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14080501, "Enter : PullLogFileTransferStatus");
            // Local logging happens only when server logging is off. Otherwise nothing is written
            // here.
            if (!acShuttleConfig.ServerLoggingOfFileTransfer)
            {
                if (status)
                    Utils.WriteToALog(new LogLocalParams("", null, LogTypes.Information, FileTransferMode.Pull, fileParams.fileName, acShuttleConfig.PullDirectory, "Success", fileParams.originalFileSize), acShuttleParams);
                else
                    Utils.WriteToALog(new LogLocalParams("", null, LogTypes.Information, FileTransferMode.Pull, fileParams.fileName, acShuttleConfig.PullDirectory, "Failure", fileParams.originalFileSize), acShuttleParams);
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14080502, "Exit : PullLogFileTransferStatus");
        }

        /// <summary>
        /// Statuses the File Transfer Mode in the Local log files 
        /// </summary>
        /// <param name="acShuttleConfig">Atlas Connect Shuttle config class.</param>
        /// <param name="acShuttleParams">Atlas Connect Shuttle params class.</param>
        /// <param name="fileParams">fileName,filesize and other file info</param>
        /// <param name="status">Type of the Status,Whether its failure or success.</param>
        public static void PushLogFileTransferStatus(IShuttleConfig acShuttleConfig, LogShuttleParams acShuttleParams,PushFileParams fileParams, bool status)
        {           
            // Push status is traced through PullTraceSource, so both directions appear in the pull
            // trace.
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 14080601, "Enter : PushLogFileTransferStatus");
            if (!acShuttleConfig.ServerLoggingOfFileTransfer)
            {
                if (status)
                    Utils.WriteToALog(new LogLocalParams("", null, LogTypes.Information, FileTransferMode.Push, fileParams.renamedFileName, acShuttleConfig.PushDirectory, "Success", fileParams.originalFileSize), acShuttleParams);
                else
                    Utils.WriteToALog(new LogLocalParams("", null, LogTypes.Information, FileTransferMode.Push, fileParams.renamedFileName, acShuttleConfig.PushDirectory, "Failure", fileParams.originalFileSize), acShuttleParams);
            }
            acShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 14080602, "Exit : PushLogFileTransferStatus");
        }
    } 
} 
