using System.Drawing;
using System.Windows.Forms;

namespace ALogViewer
{
    /// <summary>
    /// Shows a text (one log message, or all rows) in a text box filling the window.
    /// </summary>
    public class TextLog : Form
    {
        private readonly TextBox txtLog = new TextBox { Multiline = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill };

        public TextLog()
        {
            Controls.Add(txtLog);
            StartPosition = FormStartPosition.CenterParent;
        }

        public string LogContent
        {
            get { return txtLog.Text; }
            set { txtLog.Text = value; }
        }

        public bool LogReadOnly
        {
            get { return txtLog.ReadOnly; }
            set { txtLog.ReadOnly = value; }
        }

        public Color LogBackColor
        {
            get { return txtLog.BackColor; }
            set { txtLog.BackColor = value; }
        }
    }
}
