// Plumbing of the Autodesk host stand-in (no host API): runs a command line at once, inside the running command, as
// Editor.Command does on the host. The running program (stubs/acad) points Run at its own command dispatch.
using System;

namespace AutodeskHost
{
    public static class HostCommandLine
    {
        /// <summary>Runs one command line (the command name, then its answers); null when no program runs the host.</summary>
        public static Action<string> Run { get; set; }
    }
}
