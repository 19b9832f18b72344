/*
 * Appends one line to a text log, first rolling the existing file over to a backup when it is old
 * or large enough. A subclass sets FileName, LogMessageLine and optionally LogHeaderLine, plus
 * BackupFileName and BackupGetFileSearchPattern, before calling LogToFile. LogToFile reloads its
 * settings from ConfigValues, resolves the path, and runs BackupLogFile for the configured time
 * rule and then for size. BackupLogFile calls LogFilesMaintenance to prune old backups and move
 * the log away. LogToFile then writes a header if the file is new and appends the line, all under
 * a per-instance lock with retry loops around the file steps.
 */
using System;
using System.Linq;
using System.IO;
using System.Globalization;
using Atlas.Common;

namespace Atlas.LogToFile
{
    internal abstract class LogToFileHelper : Helper
    {
        protected string FileName { get; set; }
        protected string BackupGetFileSearchPattern { get; set; }
        protected string BackupFileName { get; set; }
        protected string LogHeaderLine { get; set; }
        protected string LogMessageLine { get; set; }
        protected string Delimiter = "\t";

        private string LogDirectory { get; set; }
        private string BkUpLogFileWhen { get; set; }
        /// <summary>
        /// -1 means no configured value; BackupLogFile then uses 5 for the day rule and 12 for the
        /// hour rule.
        /// </summary>
        private int BkUpLogFileCriteria { get; set; }
        /// <summary>
        /// -1 or 0 turns the size rule off; otherwise the file rolls once it reaches this many KB.
        /// </summary>
        private int BkUpLogFileSizeInKB { get; set; }
        private int AutoDeleteFilesOlderThan { get; set; }
        private int MaxBkUpLogFileToKeep { get; set; }

        /// <summary>
        /// Per-instance lock, so it orders only writes made through the same object, not writes
        /// from other instances or processes.
        /// </summary>
        private object writeLock = new object();

        public bool LogToFile()
        {
            try
            {
                // Settings are reread on every call, so a config change takes effect with the next
                // entry.
                this.LogDirectory = Atlas.Common.ConfigValues.LogDirectory;
                this.BkUpLogFileWhen = Atlas.Common.ConfigValues.BkUpLogFileWhen;
                this.BkUpLogFileCriteria = Atlas.Common.ConfigValues.BkUpLogFileCriteria;
                this.BkUpLogFileSizeInKB = Atlas.Common.ConfigValues.BkUpLogFileSizeInKB;
                this.AutoDeleteFilesOlderThan = Atlas.Common.ConfigValues.AutoDeleteFilesOlderThan;
                this.MaxBkUpLogFileToKeep = Atlas.Common.ConfigValues.MaxBkUpLogFileToKeep;

                lock (this.writeLock)
                {
                    string log_file_name = string.Empty;

                    int attempts = 0;

                    if (this.LogDirectory == string.Empty)
                    {
                        // With no configured directory, only a bare file name is handled, and it
                        // is placed in the user profile folder: app.log becomes
                        // USERPROFILE\app.log.
                        if (Path.GetDirectoryName(this.FileName) == "")
                            log_file_name = Path.Combine(Environment.GetEnvironmentVariable("USERPROFILE"), this.FileName);
                    }
                    else
                    {
                        // Path.Combine returns FileName unchanged when it is an absolute path, in
                        // which case the configured directory is ignored.
                        log_file_name = Path.Combine(this.LogDirectory, this.FileName);
                    }

                    // Up to 51 attempts, with a 2-second pause after each failure (about 100
                    // seconds in all), before the last error is rethrown; every retry loop in this
                    // class follows this pattern.
                    do
                    {
                        try
                        {
                            if (File.Exists(log_file_name))
                            {
                                string when_chk = "";
                                // A null rule makes ToUpper throw and, like an empty one, falls
                                // back to DAY; other values are uppercased, so hour selects HOUR.
                                if (this.BkUpLogFileWhen != string.Empty)
                                {
                                    try
                                    {
                                        when_chk = this.BkUpLogFileWhen.ToUpper();
                                    }
                                    catch
                                    {
                                        when_chk = "DAY";
                                    }
                                }
                                else
                                {
                                    when_chk = "DAY";
                                }
                                // The time rule runs first. If it moved the log away, the size
                                // check is skipped; otherwise the size rule applies as well, so
                                // either limit can trigger a roll.
                                this.BackupLogFile(log_file_name, when_chk);
                                if (File.Exists(log_file_name))
                                    this.BackupLogFile(log_file_name, "SIZE");
                            }
                            else
                            {
                                // When there is no log yet, its folder is created, including any
                                // missing parent folders.
                                if (!Directory.Exists(Path.GetDirectoryName(log_file_name)))
                                {
                                    Directory.CreateDirectory(Path.GetDirectoryName(log_file_name));
                                }
                            }
                            break;
                        }
                        catch
                        {
                            if (attempts == 50) throw;
                            System.Threading.Thread.Sleep(2000);
                            attempts++;
                        }
                    } while (attempts <= 50);

                    // Captured before writing and applied below, because the age rules read
                    // CreationTime, and Windows may give a file re-created under a just-moved name
                    // the old file's creation time.
                    DateTime creationTime = DateTime.Now;
                    bool isNewLogFile = false;
                    attempts = 0;
                    string logMessage = string.Empty;

                    while (attempts <= 50)
                    {
                        try
                        {
                            // Once set, the flag stays true on retries, so when a header is used,
                            // a retry rewrites the file starting from the header.
                            if (!File.Exists(log_file_name))
                                isNewLogFile = true;

                            // WriteAllText creates the file with just the header and the entry is
                            // appended after it; no header is written to an existing file.
                            if (isNewLogFile && !string.IsNullOrEmpty(this.LogHeaderLine))
                                File.WriteAllText(log_file_name, this.LogHeaderLine + "\r\n");

                            logMessage = this.LogMessageLine + "\r\n";
                            File.AppendAllText(log_file_name, logMessage);
                            break;
                        }
                        catch
                        {
                            if (attempts == 50) throw;
                            System.Threading.Thread.Sleep(2000);
                            attempts++;
                        }
                    }

                    if (isNewLogFile == true)
                        File.SetCreationTime(log_file_name, creationTime);
                }

                return true;
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Applies one rollover rule to an existing log. DAY and HOUR compare the file's age with
        /// BkUpLogFileCriteria; SIZE, or any unrecognised rule name, compares its length with
        /// BkUpLogFileSizeInKB. A match calls LogFilesMaintenance.
        /// </summary>
        private void BackupLogFile(string logFileName, string when)
        {
            FileInfo fInfo = new FileInfo(logFileName);
            try
            {
                switch (when)
                {
                    case "DAY":
                        {
                            if (this.BkUpLogFileCriteria == -1) this.BkUpLogFileCriteria = 5;
                            DateTime currentTime = DateTime.Now;
                            DateTime nextDayTime = currentTime.AddDays(this.BkUpLogFileCriteria);
                            // Subtracting now from now plus N days gives N days, so the log rolls
                            // once it is at least N days old: with N = 5, a file created 5 days
                            // and 1 minute ago rolls, and one created 4 days ago does not.
                            if ((currentTime.Ticks - fInfo.CreationTime.Ticks) >= (nextDayTime.Ticks - currentTime.Ticks))
                            {
                                this.LogFilesMaintenance(logFileName);
                            }
                        }
                        break;

                    case "HOUR":
                        {
                            if (this.BkUpLogFileCriteria == -1) this.BkUpLogFileCriteria = 12;
                            // Each time is cut down to the start of its hour through an
                            // invariant-culture format and parse, so minutes do not count.
                            DateTime currentTime = DateTime.Parse(string.Format(CultureInfo.InvariantCulture, "{0:MM/dd/yyyy HH:00}", DateTime.Now), CultureInfo.InvariantCulture);
                            DateTime nextDayTime = DateTime.Parse(string.Format(CultureInfo.InvariantCulture, "{0:MM/dd/yyyy HH:00}", currentTime.AddHours(this.BkUpLogFileCriteria)), CultureInfo.InvariantCulture);
                            DateTime logCreationTime = DateTime.Parse(string.Format(CultureInfo.InvariantCulture, "{0:MM/dd/yyyy HH:00}", fInfo.CreationTime), CultureInfo.InvariantCulture);
                            // With N = 12, a file created at 08:40 counts from 08:00. At 20:05 the
                            // current hour is 20:00, so 12 hours have passed and the log rolls; at
                            // 19:59 it does not.
                            if ((currentTime.Ticks - logCreationTime.Ticks) >= (nextDayTime.Ticks - currentTime.Ticks))
                            {
                                this.LogFilesMaintenance(logFileName);
                            }
                        }
                        break;
                        
                    case "SIZE":
                    default:
                        long sizeInBytes = 0;
                        if (this.BkUpLogFileSizeInKB != -1) // no value in config, use default
                        {
                            try
                            {
                                // KB times 1024, so 1024 KB gives 1,048,576 bytes, and a file of
                                // at least that length rolls.
                                sizeInBytes = this.BkUpLogFileSizeInKB * 1024;
                            }
                            catch
                            {
                                sizeInBytes = 0;
                            }
                        }
                        else
                        {
                            sizeInBytes = 0;
                        }

                        int attempts = 0;

                        while (attempts <= 50)
                        {
                            try
                            {
                                if ((fInfo.Length >= sizeInBytes) && (sizeInBytes != 0))
                                {
                                    // LogFilesMaintenance retries its own move, so a failure there
                                    // is rethrown here at once rather than retried again.
                                    attempts = 50;
                                    this.LogFilesMaintenance(logFileName);
                                }
                                break;
                            }
                            catch
                            {
                                if (attempts == 50) throw;
                                System.Threading.Thread.Sleep(2000);
                                attempts++;
                            }
                        }
                        break;
                }
            }
            catch
            {
                throw;
            }
        }


        /// <summary>
        /// Moves the current log to BackupFileName in the same folder. When
        /// AutoDeleteFilesOlderThan is positive, it first deletes backups matching
        /// BackupGetFileSearchPattern that are past the cutoff; otherwise, when
        /// MaxBkUpLogFileToKeep is positive, the oldest of them beyond that count.
        /// </summary>
        private void LogFilesMaintenance(string fileName)
        {
            try
            {
                int attempts = 0;
                BackUpLog_Mode backupLogMode;
                string filenameForBackup = Path.Combine(Path.GetDirectoryName(fileName), this.BackupFileName);
                // Pruning runs only when one of the two settings is positive; with both at 0 or
                // below, every backup is kept and the log is only moved.
                if (this.AutoDeleteFilesOlderThan > 0 || this.MaxBkUpLogFileToKeep > 0)
                {
                    backupLogMode = BackUpLog_Mode.DeleteOnParam;
                }
                else
                {
                    backupLogMode = BackUpLog_Mode.KeepAll;
                }

                switch (backupLogMode)
                {
                    case BackUpLog_Mode.DeleteOnParam:
                        string[] backupFilePaths = null;
                        // The candidates are all files in the log's folder that match
                        // BackupGetFileSearchPattern.
                        backupFilePaths = Directory.GetFiles(Path.GetFullPath(Path.GetDirectoryName(fileName)), BackupGetFileSearchPattern);

                        int totalFiles = backupFilePaths.Length;
                        FileInfo[] info = new FileInfo[backupFilePaths.Length];
                        for (int i = 0; i < backupFilePaths.Length; i++)
                        {
                            info[i] = new System.IO.FileInfo(backupFilePaths[i]);
                        }
                        if (this.AutoDeleteFilesOlderThan > 0)
                        {
                            // The cutoff is midnight today minus N - 1 days, so with N = 7,
                            // backups last written today or in the six days before are kept and
                            // older ones are deleted.
                            int bkupDays = (-this.AutoDeleteFilesOlderThan) + 1;
                            var removableEntries = info.Where(p => p.LastWriteTime < System.DateTime.Today.AddDays(bkupDays));
                            FileInfo[] fileList = removableEntries.ToArray(); // To convert IEnumerable (ToList() for Generic.List)
                            foreach (FileInfo file in fileList)
                            {
                                file.Delete();
                            }
                        }
                        else if (this.MaxBkUpLogFileToKeep > 0)
                        {
                            // sort most recent to oldest files
                            Array.Sort(info, new ReverseFileModifiedComparer());
                            // Deletes from the oldest end until one fewer than the limit remains,
                            // leaving room for the backup made below: with a limit of 3 and 5
                            // backups, indexes 4, 3 and 2 are deleted and 2 stay.
                            while (totalFiles >= this.MaxBkUpLogFileToKeep)
                            {
                                info[totalFiles - 1].Delete();
                                totalFiles--;
                            }
                        }

                        attempts = 0;
                        while (attempts <= 50)
                        {
                            try
                            {
                                // An existing file with the backup name is never overwritten; in
                                // that case the log stays where it is and later entries are
                                // appended to it.
                                if (!File.Exists(filenameForBackup))
                                {
                                    if (File.Exists(fileName))
                                    {
                                        File.Move(fileName, filenameForBackup);
                                    }
                                }
                                break;
                            }
                            catch
                            {
                                if (attempts == 50) throw;
                                System.Threading.Thread.Sleep(2000);
                                attempts++;
                            }
                        }
                        break;

                    case BackUpLog_Mode.KeepAll:
                        attempts = 0;
                        while (attempts <= 50)
                        {
                            try
                            {
                                if (!File.Exists(filenameForBackup))
                                {
                                    if (File.Exists(fileName))
                                    {
                                        File.Move(fileName, filenameForBackup);
                                    }
                                }
                                break;
                            }
                            catch
                            {
                                if (attempts == 50) throw;
                                System.Threading.Thread.Sleep(2000);
                                attempts++;
                            }
                        }
                        break;

                    default:
                        File.Delete(fileName);
                        break;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Orders files by last write time, newest first, so the oldest backups sit at the end of
        /// the sorted array.
        /// </summary>
        private class ReverseFileModifiedComparer : System.Collections.Generic.IComparer<FileInfo>
        {
            public int Compare(FileInfo f1, FileInfo f2)
            {
                return f2.LastWriteTime.CompareTo(f1.LastWriteTime);
            }
        }

        private enum BackUpLog_Mode { DeleteOnParam, DeleteAll, KeepAll }

    }


}
