/*
 * Drives the log viewer window in-process. The constructor writes three entries for now and one
 * for yesterday through the shared logger, points the working folder at the test folder and shows
 * a LogViewer. Each test then sets filter controls, clicks the search button or calls private
 * handlers by reflection, and reads the grid's rows, cell styles or the modal windows that open.
 * ViewReport pumps the message queue after each click so the grid is refreshed before it is read.
 * WhileShown closes each modal window from a timer so the call that opened it can return.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CyveLor;
using Xunit;

namespace ALogViewer.Tests
{
    /// <summary>
    /// Writes a log through CyveLor's logger into the test folder's Logs (the FOLDERPATH of the
    /// program's config, taken from the working folder) and opens the viewer on it.
    /// </summary>
    public sealed class LogViewerTests : IDisposable
    {
        private static readonly string BaseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        private readonly string logFile = Path.Combine(BaseDirectory, "Logs", "AtlasConnect.log");
        private readonly LogViewer viewer;

        public LogViewerTests()
        {
            // The log file is deleted first so the grid holds only the entries written here, in
            // the order written.
            if (File.Exists(logFile))
                File.Delete(logFile);
            Utils.InitializeLogger("AtlasConnect", "test");
            Log("Pushed {a}.txt", null, Utils.FileTransferMode.Push, Utils.Event_Code.Information, Utils.Severity_Level.Low, "S1");
            Log("Pull slow", null, Utils.FileTransferMode.Pull, Utils.Event_Code.Warning, Utils.Severity_Level.Low, "S2");
            Log("Pull failed", new IOException("disk gone", new UnauthorizedAccessException("denied")), Utils.FileTransferMode.Pull, Utils.Event_Code.Exception, Utils.Severity_Level.Critical, "S1");
            // An entry of yesterday lies outside the range the viewer opens with.
            string old = File.ReadAllLines(logFile)[0];
            // The first 23 characters of a line are its timestamp in this same format, so
            // Substring(23) keeps the rest of the Pushed entry and only its time and the start of
            // its message change.
            File.AppendAllText(logFile, DateTime.Now.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss.fff") + old.Substring(23).Replace("{Pushed", "{Old") + Environment.NewLine);
            // The viewer takes its log folder from the config in the working folder, so the folder
            // is set before the viewer is built.
            Environment.CurrentDirectory = BaseDirectory;
            viewer = new LogViewer();
            viewer.Show();
            // Handles the messages queued by Show, so the form is fully shown before a test reads
            // it.
            Application.DoEvents();
        }

        public void Dispose()
        {
            viewer.Dispose();
            Environment.CurrentDirectory = BaseDirectory;
        }

        private static void Log(string message, Exception ex, Utils.FileTransferMode mode, Utils.Event_Code code, Utils.Severity_Level severity, string shuttle)
        {
            // The shuttle name, which the viewer filters on, is the second argument of
            // LogShuttleParams; the other fields are the same for every entry.
            Utils.WriteToALog(new LogLocalParams(message, ex, Utils.LogTypes.EventLog, mode, "", "", "", 0, code, severity), new LogShuttleParams("user", shuttle, "site", "AtlasConnect"));
        }

        /// <summary>
        /// Searches child controls at every depth; Single throws if the name matches no control or
        /// more than one, so a renamed control fails the test at once.
        /// </summary>
        private T Control<T>(string name) where T : Control => (T)viewer.Controls.Find(name, true).Single();

        private DataGridView Grid => Control<DataGridView>("DataGridViewFileLog");

        private string[] Messages => Grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells["Message"].Value).ToArray();

        /// <summary>
        /// Clicks the search button, then pumps messages so the handler's grid refresh has run
        /// before the caller reads the rows.
        /// </summary>
        private void ViewReport()
        {
            Control<Button>("btnSearchLog").PerformClick();
            Application.DoEvents();
        }

        /// <summary>
        /// A misspelled handler name makes GetMethod return null and Invoke fail, and an exception
        /// thrown by the handler arrives wrapped in a TargetInvocationException.
        /// </summary>
        private void Raise(string handler, object sender, EventArgs e) =>
            typeof(LogViewer).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(viewer, new[] { sender, e });

        /// <summary>Runs open, which shows a modal window, and closes that window once inspect has read it.</summary>
        private static void WhileShown(Action open, Action<Form> inspect)
        {
            Form shown = null;
            // A Forms timer ticks on the UI thread, so it fires only while the modal loop of open
            // pumps messages. Once a modal form is found, the timer stops so inspect runs once,
            // and Close ends the modal loop so open returns.
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                shown = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal);
                if (shown == null)
                    return;
                timer.Stop();
                inspect(shown);
                shown.Close();
            };
            timer.Start();
            open();
            timer.Dispose();
            // If open returned without showing a modal window, no tick found one and shown is
            // still null.
            Assert.NotNull(shown);
        }

        [Fact]
        public void TheGridShowsTheEntriesOfTheRangeAndViewReportFiltersThem()
        {
            // Yesterday's copied entry is not among the three rows, and the exception's text
            // follows the failed entry's message.
            Assert.Equal(new[] { "Pushed {a}.txt", "Pull slow" }, Messages.Take(2));
            Assert.StartsWith("Pull failed System.IO.IOException disk gone !!!----- Begin Inner", Messages.Last());
            Assert.Equal(3, Messages.Length);
            DataRow first = ((DataTable)Grid.DataSource).Rows[0];
            // Columns 1 to 7 of the bound table: event code name, severity, transfer mode,
            // shuttle, application, the event code's number and an empty field.
            Assert.Equal(new object[] { "Information", "Low", "Push", "S1", "AtlasConnect", (int)Utils.Event_Code.Information, "" }, first.ItemArray.Skip(1).Take(7).ToArray());
            Assert.InRange((DateTime)first["LogTime"], DateTime.Now.AddMinutes(-1), DateTime.Now);

            ViewReport();
            Assert.False(Grid.Columns["Message"].Visible);
            Assert.Equal("yyyy-MM-dd HH:mm:ss.fff", Grid.Columns["LogTime"].DefaultCellStyle.Format);

            Control<ComboBox>("comSeverity").SelectedItem = "Critical";
            ViewReport();
            Assert.StartsWith("Pull failed", Assert.Single(Messages));

            // Index 0 undoes the Critical filter. With Information and Warning ticked and the
            // shuttles "S9, S2", only the S2 entry matches, and S9 matches nothing.
            Control<ComboBox>("comSeverity").SelectedIndex = 0;
            Control<CheckBox>("chkInformation").Checked = true;
            Control<CheckBox>("chkWarning").Checked = true;
            Control<TextBox>("txtShuttleNames").Text = "S9, S2";
            ViewReport();
            Assert.Equal(new[] { "Pull slow" }, Messages);

            Control<TextBox>("txtShuttleNames").Text = "";
            // The severity and event-code choices stay as set above, so clearing the shuttles and
            // picking Push leaves only the S1 push entry.
            Control<ComboBox>("comTransferMode").SelectedItem = "Push";
            ViewReport();
            Assert.Equal(new[] { "Pushed {a}.txt" }, Messages);

            // A range that ends before it starts is refused and the grid keeps its rows.
            Control<DateTimePicker>("dtpFromDate").Value = DateTime.Now.AddMinutes(-1);
            Control<DateTimePicker>("dtpToDate").Value = DateTime.Now.AddMinutes(-2);
            string refusal = null;
            // Mono's message box draws its text, kept in the field msgbox_text.
            WhileShown(ViewReport, f => refusal = (string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
            Assert.Equal("From Date should be less than To Date", refusal);
            Assert.Equal(new[] { "Pushed {a}.txt" }, Messages);
        }

        [Fact]
        public void RowsAreColouredWithTheColoursOfTheirEventCodes()
        {
            var warningBox = Control<TextBox>("txtWarning");
            // Ticking Warning enables txtWarning. Its click handler opens a modal window, whose OK
            // button is found among the window's controls and their direct children.
            foreach (string code in new[] { "chkInformation", "chkWarning", "chkError" })
                Control<CheckBox>(code).Checked = true;
            Assert.True(warningBox.Enabled);
            WhileShown(() => Raise("txtWarning_MouseClick", warningBox, new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)),
                dialog => dialog.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(c.Controls.Cast<Control>())).OfType<Button>().First(b => b.Text == "OK").PerformClick());
            // The chosen colour differs from Yellow, the box's colour while Warning is unticked,
            // so the Warning row's colour below can be told apart from that default.
            Color picked = warningBox.BackColor;
            Assert.NotEqual(Color.Yellow, picked);

            ViewReport();
            // Reading FormattedValue runs the grid's cell formatting, which the test needs before
            // the row's BackColor is read.
            Color[] colours = Grid.Rows.Cast<DataGridViewRow>().Select(r => { var unused = r.Cells["EventCode"].FormattedValue; return r.DefaultCellStyle.BackColor; }).ToArray();
            // Rows are in written order: the Information row is white, the Warning row has the
            // picked colour and the Exception row is red.
            Assert.Equal(new[] { Color.White, picked, Color.Red }, colours);

            Control<CheckBox>("chkWarning").Checked = false;
            Assert.False(warningBox.Enabled);
            Assert.Equal(Color.Yellow, warningBox.BackColor);
        }

        [Fact]
        public void DoubleClickShowsTheMessageAndCtrlLAllRows()
        {
            ViewReport();
            string message = null;
            // Column 0 of row 1 is the second entry, Pull slow; the handler opens a TextLog window
            // holding that row's message.
            WhileShown(() => Raise("DataGridViewFileLog_CellDoubleClick", Grid, new DataGridViewCellEventArgs(0, 1)), f => message = ((TextLog)f).LogContent);
            Assert.Equal("Pull slow", message);

            string all = null;
            // Ctrl+L opens a TextLog with every row on its own CR LF line: the time as MM/dd/yyyy
            // HH:mm:ss:fff, a tab, then the message. In the expected format string, {{a}} is a
            // literal {a}.
            WhileShown(() => Raise("DataGridViewFileLog_KeyDown", Grid, new KeyEventArgs(Keys.Control | Keys.L)), f => all = ((TextLog)f).LogContent);
            string[] lines = all.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
            Assert.Equal(3, lines.Length);
            Assert.Equal(string.Format("{0:MM/dd/yyyy HH:mm:ss:fff}\tPushed {{a}}.txt", Grid.Rows[0].Cells["LogTime"].Value), lines[0]);
            // An exception's text is cut before its first "---" (the inner exception's marker).
            Assert.Matches("\tPull failed System.IO.IOException disk gone !!!$", lines[2]);
        }

        [Fact]
        public void AMissingLogFolderLeavesTheViewerRunning()
        {
            // A new, empty temporary folder as the working folder gives a second viewer no config
            // and no Logs folder to read.
            string empty = Path.Combine(Path.GetTempPath(), "alogviewer-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(empty);
            try
            {
                Environment.CurrentDirectory = empty;
                using (var other = new LogViewer())
                    Assert.Equal(0, ((DataGridView)other.Controls.Find("DataGridViewFileLog", true).Single()).RowCount);
                // The first viewer was built while the working folder was the test folder, and it
                // still finds its three entries, so its log location was settled when it was
                // built.
                ViewReport();
                Assert.Equal(3, Grid.RowCount);
            }
            finally
            {
                // A non-recursive delete works here because nothing was written into the folder;
                // Dispose then restores the working folder.
                Directory.Delete(empty);
            }
        }
    }
}
