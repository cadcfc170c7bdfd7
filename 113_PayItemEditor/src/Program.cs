using System;
using System.Windows.Forms;

namespace PayItemEditor
{
    /// <summary>PayItemEditor.exe, which Keyins.LaunchPayItemEditor starts with the workset root.</summary>
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.Run(new PayItemEditorForm(args.Length > 0 ? args[0] : string.Empty, PayItemEditorForm.AecMergeFilePath));
        }
    }
}
