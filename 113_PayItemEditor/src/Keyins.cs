/*
 * Starts the external pay item editor program, passing the workset root as a quoted argument when
 * that configuration variable is defined.
 */
using Bentley.DgnPlatformNET;
using PELTELIN.CADD.Common;
using System.Diagnostics;
using System.IO;

namespace PayItemEditor
{
    public sealed class Keyins
    {
        public static void LaunchPayItemEditor(string unparsed)
        {
            var worksetRoot = string.Empty;
            if (ConfigurationManager.IsVariableDefined("_USTN_WORKSETROOT"))
            {
                var root = ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
                // A trailing backslash is doubled so it doesn't escape the closing quote when the
                // argument is parsed: C:\WS\ becomes "C:\WS\\".
                worksetRoot = "\"" + root + (root.EndsWith("\\") ? "\\" : string.Empty) + "\"";
            }

            Process.Start(Path.Combine(PELTELINConnect2026Environment.AppsDirectory, "PayItemEditor", "PayItemEditor.exe"),
                            worksetRoot);
        }
    }
}
