using System;
using System.Windows.Forms;

namespace Rebar
{
    internal static class Program
    {
        /// <summary>
        /// The program's start: runs the rebar-schedule editor.
        /// </summary>
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}
