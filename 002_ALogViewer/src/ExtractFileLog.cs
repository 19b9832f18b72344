using System;
using System.Data;
using System.Globalization;
using System.IO;

namespace ExtractFileLog
{
    /// <summary>
    /// Where the log files are, how an entry is laid out, and the date range to read.
    /// </summary>
    public class LogArgumentEntity
    {
        public string FolderPath { get; set; }
        public DateTime FromDate { get; set; }
        public DateTime ToDate { get; set; }
        public string DataDelimiter { get; set; }
        public string MessageStartSymbol { get; set; }
        public string MessageEndSymbol { get; set; }
        public string FileType { get; set; }
        public string LogColumnTypes { get; set; }
    }

    public class FileLogData
    {
        /// <summary>The columns of an entry, in file order; the message is the last.</summary>
        private static readonly string[] ColumnNames = { "LogTime", "EventCode", "Severity", "TransferMode", "Shuttle", "ProcessName", "EventId", "Title", "Message" };

        /// <summary>
        /// Reads every file of FolderPath ending in FileType, one entry a line: the columns before
        /// MessageStartSymbol are split by DataDelimiter, the message is the text between
        /// MessageStartSymbol and the last MessageEndSymbol. Each column is typed by its
        /// LogColumnTypes entry (datetime{format} is read in that format). Only the entries
        /// from FromDate to ToDate are kept.
        /// </summary>
        public DataTable FileLogDataTable(LogArgumentEntity arguments)
        {
            string[] columnTypes = arguments.LogColumnTypes.Split(',');
            DataTable table = new DataTable("FileLog");
            for (int i = 0; i < ColumnNames.Length; i++)
                table.Columns.Add(ColumnNames[i], TypeOf(columnTypes[i]));

            foreach (string file in Directory.GetFiles(arguments.FolderPath, "*" + arguments.FileType))
            {
                using (StreamReader reader = new StreamReader(new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                {
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        int messageStart = line.IndexOf(arguments.MessageStartSymbol, StringComparison.Ordinal);
                        int messageEnd = line.LastIndexOf(arguments.MessageEndSymbol, StringComparison.Ordinal);
                        if (messageStart < 0 || messageEnd < messageStart)
                            continue;
                        string[] fields = line.Substring(0, messageStart).Split(new[] { arguments.DataDelimiter }, StringSplitOptions.None);
                        DataRow row = table.NewRow();
                        for (int i = 0; i < ColumnNames.Length - 1; i++)
                            row[i] = ValueOf(fields[i], columnTypes[i]);
                        row[ColumnNames.Length - 1] = line.Substring(messageStart + arguments.MessageStartSymbol.Length, messageEnd - messageStart - arguments.MessageStartSymbol.Length);
                        DateTime logTime = (DateTime)row["LogTime"];
                        if (logTime >= arguments.FromDate && logTime <= arguments.ToDate)
                            table.Rows.Add(row);
                    }
                }
            }
            return table;
        }

        private static string TypeName(string columnType)
        {
            return columnType.Substring(0, columnType.IndexOf('{')).Trim();
        }

        private static Type TypeOf(string columnType)
        {
            switch (TypeName(columnType))
            {
                case "datetime": return typeof(DateTime);
                case "int": return typeof(int);
                default: return typeof(string);
            }
        }

        private static object ValueOf(string text, string columnType)
        {
            string format = columnType.Substring(columnType.IndexOf('{') + 1, columnType.IndexOf('}') - columnType.IndexOf('{') - 1).Trim();
            switch (TypeName(columnType))
            {
                case "datetime": return format.Length > 0 ? DateTime.ParseExact(text, format, CultureInfo.InvariantCulture) : Convert.ToDateTime(text);
                case "int": return Convert.ToInt32(text);
                default: return text;
            }
        }
    }
}
