/*
 * Shows log records from a configured folder in a read-only grid, filtered by the user's criteria
 * and colored by event code. The constructor sets default control values and loads logs once, and
 * the View Report button reloads them. ShowLogs fills the shared logArguments from app settings
 * and the date pickers. FilterData then gets a DataTable from FileLogData and narrows it with a
 * DataView row filter. FormatDataGridColumn hides the message column and applies date formats. Row
 * colors come from the back colors of three small text boxes that act as color swatches, and a
 * double-click or Ctrl+L opens message text in a TextLog window.
 */
using System;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.IO;
using ExtractFileLog;
using System.Configuration;

namespace ALogViewer
{
    public partial class LogViewer : Form
    {   
        /// <summary>
        /// Shared search state: ShowLogs overwrites its fields on every search, FilterData passes
        /// it to FileLogDataTable, and FormatDataGridColumn reads its LogColumnTypes, so ShowLogs
        /// must run before either of them.
        /// </summary>
        LogArgumentEntity logArguments = new LogArgumentEntity();
        /// <summary>
        /// The order matters: controls must exist before InitializeControls sets their defaults,
        /// and ShowLogs reads the picker dates those defaults provide. Any exception is shown in a
        /// message box, and the form is still constructed, possibly with an empty grid.
        /// </summary>
        public LogViewer()
        {
            try
            {
                InitializeComponent();
                InitializeControls();
                ShowLogs();
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// Acts only on the column named EventCode, compared case-insensitively, and colors the
        /// whole row rather than the cell. Colors are read from the swatch boxes at formatting
        /// time, so a newly picked color shows once rows are repainted. "EXCEPTION" maps to the
        /// Error swatch, and unknown codes get white.
        /// </summary>
        private void DataGridViewFileLog_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            try
            {
                if (this.DataGridViewFileLog.Columns[e.ColumnIndex].Name.ToUpper() == "EVENTCODE")
                {
                    switch (e.Value.ToString().ToUpper())
                    {
                        case "INFORMATION":
                            DataGridViewFileLog.Rows[e.RowIndex].DefaultCellStyle.BackColor = this.txtInformation.BackColor;
                            break;
                        case "WARNING":
                            DataGridViewFileLog.Rows[e.RowIndex].DefaultCellStyle.BackColor = this.txtWarning.BackColor;
                            break;
                        case "EXCEPTION":
                            DataGridViewFileLog.Rows[e.RowIndex].DefaultCellStyle.BackColor = this.txtError.BackColor;
                            break;
                        default:
                            DataGridViewFileLog.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.White;
                            break;
                    }
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// If the configured folder does not exist, the method returns without touching the grid or
        /// the summary label. Settings are re-read from configuration on every call.
        /// </summary>
        private void ShowLogs()
        {
            string logFolderPath = System.Configuration.ConfigurationManager.AppSettings["FOLDERPATH"].ToString();
            if (Directory.Exists(logFolderPath))
            {
                logArguments.FolderPath = logFolderPath;
                logArguments.FromDate = dtpFromDate.Value;
                logArguments.ToDate = dtpToDate.Value;
                // A configured delimiter written as the two characters backslash and t becomes a
                // real tab character, so a tab-separated format can be given in the config file.
                logArguments.DataDelimiter = System.Configuration.ConfigurationManager.AppSettings["DATADELIMITER"].ToString().Replace("\\t", "\t");
                logArguments.MessageStartSymbol = System.Configuration.ConfigurationManager.AppSettings["MESSAGESTARTSYMBOL"].ToString();
                logArguments.MessageEndSymbol = System.Configuration.ConfigurationManager.AppSettings["MESSAGEENDSYMBOL"].ToString();
                logArguments.FileType = System.Configuration.ConfigurationManager.AppSettings["FILETYPE"].ToString();
                logArguments.LogColumnTypes = System.Configuration.ConfigurationManager.AppSettings["LOGCOLUMNTYPES"].ToString();
                // The check runs after the arguments are filled but before any file is read, so an
                // inverted range leaves the previous results on screen.
                if (logArguments.FromDate > logArguments.ToDate)
                {
                    MessageBox.Show("From Date should be less than To Date");
                    return;
                }
                // Binding must come first, because FormatDataGridColumn works on the columns that
                // the data binding creates.
                DataGridViewFileLog.DataSource = FilterData();
                FormatDataGridColumn();
            }            
        }

        /// <summary>
        /// Widths are set only when rows exist, and only for the first seven columns. The table
        /// must have at least seven columns and one named Message.
        /// </summary>
        private void FormatDataGridColumn()
        {
            if (this.DataGridViewFileLog.Rows.Count > 0)
            {
                this.DataGridViewFileLog.Columns["Message"].Visible = false;
                DataGridViewFileLog.Columns[0].Width = 150;
                DataGridViewFileLog.Columns[1].Width = 150;
                DataGridViewFileLog.Columns[2].Width = 120;
                DataGridViewFileLog.Columns[3].Width = 100;
                DataGridViewFileLog.Columns[4].Width = 100;
                DataGridViewFileLog.Columns[5].Width = 100;
                DataGridViewFileLog.Columns[6].Width = 120;
               
            }
            // Reads LogColumnTypes from logArguments, so ShowLogs must have filled it before this
            // runs.
            // LOGCOLUMNTYPES has one comma-separated entry per grid column, in column order, each
            // written as type{format}; for example, "datetime{MM/dd/yyyy HH:mm:ss}" gives type
            // "datetime" and format "MM/dd/yyyy HH:mm:ss".
            string[] logCols=  logArguments.LogColumnTypes.Split(Convert.ToChar(","));
            for (int ij = 0; ij < this.DataGridViewFileLog.ColumnCount; ij++)
            {
                // Entries are matched to grid columns by position, so LOGCOLUMNTYPES needs at
                // least as many entries as the grid has columns; an empty entry leaves its column
                // unchanged.
                string col = logCols[ij].Trim();                

                if (col != string.Empty)
                {
                    // Each non-empty entry must contain both '{' and '}', because the type and
                    // format are cut out by their positions.
                    string logDataTypeFormat = col.Trim().Substring(0, col.IndexOf(Convert.ToChar("{")));
                    string dataTypeFormat = col.Trim().Substring(col.IndexOf(Convert.ToChar("{")) + 1, col.IndexOf(Convert.ToChar("}")) - col.IndexOf(Convert.ToChar("{")) - 1).Trim();
                    // Only the exact lowercase type "datetime" changes the display, and every
                    // other type is parsed but ignored.
                    if (logDataTypeFormat == "datetime")
                    {
                        //converts date to the format set in the application configuration
                        this.DataGridViewFileLog.Columns[ij].DefaultCellStyle.Format = dataTypeFormat;
                    }
                }
            }
        }
        
        /// <summary>
        /// Builds a quoted, comma-separated list for an IN clause, always in the order Information,
        /// Warning, Exception. For example, with Information and Error checked it returns
        /// "'Information','Exception'". With nothing checked it returns an empty string, and
        /// FilterData then applies no event-code filter.
        /// </summary>
        public string BuildEventCodeString()
        {
            string EventCodeString = string.Empty;
            if (this.chkInformation.Checked)
            {
                if (EventCodeString.Trim().Length > 0)
                {
                    EventCodeString = EventCodeString + ",'Information'";
                }
                else
                {
                    EventCodeString = "'Information'";
                }
            }
            if (this.chkWarning.Checked)
            {
                if (EventCodeString.Trim().Length > 0)
                {
                    EventCodeString = EventCodeString + ",'Warning'";
                }
                else
                {
                    EventCodeString = "'Warning'";
                }
            }
            if (this.chkError.Checked)
            {
                if (EventCodeString.Trim().Length > 0)
                {
                    EventCodeString = EventCodeString + ",'Exception'";
                }
                else
                {
                    EventCodeString = "'Exception'";
                }
            }
            return EventCodeString;
        }

        /// <summary>
        /// Turns comma-separated shuttle names into quoted literals for an IN clause. Each name is
        /// trimmed and its single quotes are doubled so it stays a valid filter literal. For
        /// example, "A, B'C" becomes "'A','B''C'". An empty box yields an empty string, so no
        /// shuttle filter is applied, while "A,,B" gives "'A','','B'".
        /// </summary>
        public string BuildShuttleString()
        {
            string ShuttleString = string.Empty;
            if (txtShuttleNames.Text.ToString().Trim().Length > 0)
            {
                string[] inputstr = txtShuttleNames.Text.ToString().Trim().Split(',');
                foreach (string item in inputstr)
                {
                    string shuttleName = item.Trim().Replace("'", "''");
                    if (ShuttleString.Length == 0)
                    {
                        ShuttleString = "'" + shuttleName + "'";
                    }
                    else
                    {
                        ShuttleString = ShuttleString + ",'" + shuttleName + "'";
                    }
                }
            }

            return ShuttleString;
        }

        /// <summary>
        /// Loads the date-range records, then adds a clause for each filter the user set, joined
        /// with AND. For example, severity High with only Warning checked gives "(Severity =
        /// 'High') AND (EventCode IN ('Warning'))". The table must contain Severity, TransferMode,
        /// Shuttle and EventCode columns for the filter to evaluate.
        /// </summary>
        public DataTable FilterData()
        {
            DataTable dtlgtemp = new FileLogData().FileLogDataTable(logArguments);//Gets logs based on date range
            if (dtlgtemp.Rows.Count > 0)
            {
                string severity = string.Empty;
                // The blank first item in both combo boxes gives an empty string, which later
                // means that filter is not applied.
                if (this.comSeverity.SelectedIndex > -1)
                {
                    severity = this.comSeverity.SelectedItem.ToString();
                }
                string transfermode = string.Empty;
                if (this.comTransferMode.SelectedIndex > -1)
                {
                    transfermode = this.comTransferMode.SelectedItem.ToString();
                }
                string shuttle = BuildShuttleString();
                string eventcode = BuildEventCodeString();

                DataView tempView = dtlgtemp.DefaultView;
                string filterExpression = string.Empty;
                // The first clause sets the expression and every later clause appends " AND
                // (...)", so the result has no leading AND whichever filters are present.
                if (severity.Trim().Length > 0)
                {
                    filterExpression = "(Severity = '" + severity.Trim() + "')";
                }
                if (transfermode.Trim().Length > 0)
                {
                    if (filterExpression.Trim().Length > 0)
                    {
                        filterExpression = filterExpression + " AND (TransferMode = '" + transfermode.Trim() + "')";
                    }
                    else
                    {
                        filterExpression = "TransferMode = '" + transfermode.Trim() + "'";
                    }
                }
                if (shuttle.Trim().Length > 0)
                {
                    if (filterExpression.Trim().Length > 0)
                    {
                        filterExpression = filterExpression + " AND (Shuttle IN (" + shuttle.Trim() + "))";
                    }
                    else
                    {
                        filterExpression = "Shuttle IN (" + shuttle.Trim() + ")";
                    }
                }
                if (eventcode.Trim().Length > 0)
                {
                    if (filterExpression.Trim().Length > 0)
                    {
                        filterExpression = filterExpression + " AND (EventCode IN (" + eventcode.Trim() + "))";
                    }
                    else
                    {
                        filterExpression = "EventCode IN (" + eventcode.Trim() + ")";
                    }
                }

                //Filter the logs from the logs which are obtained by calling FileLogDataTable
                if (filterExpression.Trim().Length > 0)
                {
                    tempView.RowFilter = filterExpression;
                    // ToTable copies only the rows that pass the filter into a new table, and that
                    // new table is what the grid binds to.
                    dtlgtemp = tempView.ToTable();
                }
            }
            //Display summary of log file report
            if (dtlgtemp.Rows.Count > 0)
            {
                // The label reflects the row count after filtering, so a non-empty date range
                // whose rows all fail the filters still reports no logs.
                this.lblLogSummary.Text = "Log Summary";
            }
            else
            {
                this.lblLogSummary.Text = "No Logs Found.";
            }
            return dtlgtemp;
        }

        /// <summary>
        /// A new dialog is shown on each click. Only OK changes the swatch, and Cancel keeps the
        /// current color. The Error and Warning handlers below follow the same pattern.
        /// </summary>
        private void txtInformation_MouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                ColorDialog ColorD = new ColorDialog();
                if (ColorD.ShowDialog() == DialogResult.OK)
                {
                    this.txtInformation.BackColor = ColorD.Color;
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        private void txtError_MouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                ColorDialog ColorD = new ColorDialog();
                if (ColorD.ShowDialog() == DialogResult.OK)
                {
                    this.txtError.BackColor = ColorD.Color;
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        private void txtWarning_MouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                ColorDialog ColorD = new ColorDialog();
                if (ColorD.ShowDialog() == DialogResult.OK)
                {
                    this.txtWarning.BackColor = ColorD.Color;
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }        

        private void txtServiceStart_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                e.KeyChar = '\0';//To restrict user from entering values in this control
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        private void txtServiceStop_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                e.KeyChar = '\0';
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        private void txtShuttleBegin_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                e.KeyChar = '\0';
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        private void txtShuttleEnd_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                e.KeyChar = '\0';
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// Together with the Error and Warning handlers, this keeps the swatch boxes free of text,
        /// so only their back color carries meaning.
        /// </summary>
        private void txtInformation_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                e.KeyChar = '\0';
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        private void txtError_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                e.KeyChar = '\0';
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        private void txtWarning_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                e.KeyChar = '\0';
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// Unchecking disables the swatch and restores its default color, the same one
        /// InitializeControls sets. Because a disabled text box receives no mouse clicks, colors
        /// can be picked only while the event type is checked. The checkbox also decides whether
        /// 'Information' appears in BuildEventCodeString.
        /// </summary>
        private void chkInformation_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (this.chkInformation.Checked)
                {
                    this.txtInformation.Enabled = true;
                }
                else
                {
                    this.txtInformation.Enabled = false;
                    this.txtInformation.BackColor = Color.White;
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// Same as the Information handler, but the default Error color is red.
        /// </summary>
        private void chkError_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (this.chkError.Checked)
                {
                    this.txtError.Enabled = true;
                }
                else
                {
                    this.txtError.Enabled = false;
                    this.txtError.BackColor = Color.Red;
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// Same as the Information handler, but the default Warning color is yellow.
        /// </summary>
        private void chkWarning_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (this.chkWarning.Checked)
                {
                    this.txtWarning.Enabled = true;
                }
                else
                {
                    this.txtWarning.Enabled = false;
                    this.txtWarning.BackColor = Color.Yellow;
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }
        /// <summary>
        /// Sets the startup state that matches all checkboxes being unchecked: disabled swatches
        /// with their default colors. It also replaces the designer's fixed picker values with a
        /// window from 30 minutes ago to 1 minute ahead. Both pickers are capped at 23:59 today, so
        /// later times cannot be chosen.
        /// </summary>
        public void InitializeControls()
        {
            this.txtInformation.Enabled = false;
            this.txtWarning.Enabled = false;
            this.txtError.Enabled = false;
            this.txtInformation.BackColor = Color.White;
            this.txtWarning.BackColor = Color.Yellow;
            this.txtError.BackColor = Color.Red;
            this.dtpFromDate.Value=DateTime.Now.AddMinutes(-30);
            this.dtpToDate.Value = DateTime.Now.AddMinutes(1);
            dtpFromDate.MaxDate = DateTime.Today.AddHours(23).AddMinutes(59);
            dtpToDate.MaxDate = DateTime.Today.AddHours(23).AddMinutes(59);
 
        }

        /// <summary>
        /// Reloads with whatever dates, combo selections, shuttle text and checkboxes are current
        /// at the moment of the click.
        /// </summary>
        private void btnSearchLog_Click(object sender, EventArgs e)
        {
            try
            {
                ShowLogs();
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// A row index of -1 is a header click, which is ignored. The Message column is hidden but
        /// still holds its value, so the full text can be read from it. The dialog is modal and is
        /// disposed once it closes.
        /// </summary>
        private void DataGridViewFileLog_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.RowIndex > -1)
                {
                    string LogMessage = DataGridViewFileLog.Rows[e.RowIndex].Cells["Message"].Value.ToString();
                    TextLog FormTextLog = new TextLog();
                    FormTextLog.LogContent = LogMessage;
                    FormTextLog.Text = "Message Details";
                    FormTextLog.LogReadOnly = true;
                    FormTextLog.Height = 350;
                    FormTextLog.Width = 500;
                    FormTextLog.LogBackColor = Color.White;
                    FormTextLog.ShowDialog();
                    FormTextLog.Dispose();
                }
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message.ToString());
            }
        }

        /// <summary>
        /// Matches only Ctrl+L with no other modifier, so Ctrl+Shift+L does nothing. It exports
        /// every row currently in the grid, that is, the filtered results, as one line each. No
        /// placeholder new row is included, because adding rows is turned off.
        /// </summary>
        private void DataGridViewFileLog_KeyDown(object sender, KeyEventArgs e)
        {             
            if (e.KeyCode==Keys.L && e.Modifiers ==Keys.Control)
            {
                TextLog FormTextLog = new TextLog();
                StringBuilder logText = new StringBuilder();

                for (int ctr = 0; ctr < DataGridViewFileLog.RowCount;ctr++)
                {
                    // Milliseconds follow a colon rather than a dot, so a time of 18:05:03.007 is
                    // written as 18:05:03:007 after the month/day/year part.
                    string timeStamp = string.Format("{0:MM/dd/yyyy HH:mm:ss:fff}", Convert.ToDateTime(DataGridViewFileLog.Rows[ctr].Cells["LogTime"].Value));
                    string msg = DataGridViewFileLog.Rows[ctr].Cells["Message"].Value.ToString();
                    // Only the text before the first "---" is kept (all of a message without one),
                    // with its line breaks turned into tabs so each entry stays on one output line.
                    msg = msg.Substring(0, msg.IndexOf("---", 0) > -1 ? msg.IndexOf("---", 0) : msg.Length).Replace("\r\n","\t");
                    // Each line is the timestamp, a tab and the shortened message, ended with
                    // CRLF.
                    logText.Append(timeStamp + "\t" + msg + "\r\n");
                }
                FormTextLog.LogContent = logText.ToString();
                FormTextLog.ShowDialog();
                FormTextLog.Dispose();
            }
        }
    }
}
