/*
 * Starts the viewer by running a LogViewer form on the main thread's message loop.
 */
using System;
using System.Windows.Forms;

namespace ALogViewer
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new LogViewer());
        }
    }
}
