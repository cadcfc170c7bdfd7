// Stand-in for the host's logger behind Bentley.Logging.ILogger: every severity is on; each message is formatted with
// its arguments and printed to the host's output as "[log name] SEVERITY text". The return value is the number of
// lines written (1).
using Bentley.Logging;

namespace Bentley.Host
{
    public sealed class HostLogger : ILogger
    {
        public HostLogger(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public bool isSeverityEnabled(SEVERITY sev)
        {
            return true;
        }

        // The levels by their LOG_ names, in SEVERITY's order (ToString could give a second name such as DEBUG).
        private static readonly string[] LevelNames = { "LOG_FATAL", "LOG_ERROR", "LOG_WARNING", "LOG_INFO", "LOG_DEBUG", "LOG_TRACE" };

        private int Write(string nameSpace, SEVERITY sev, string msg, object[] args)
        {
            string text = args != null && args.Length > 0 ? string.Format(msg, args) : msg;
            HostRuntime.Print("[" + (nameSpace ?? Name) + "] " + LevelNames[(int)sev] + " " + text);
            return 1;
        }

        public int message(string nameSpace, SEVERITY sev, string msg, params object[] args) { return Write(nameSpace, sev, msg, args); }
        public int message(string nameSpace, SEVERITY sev, string msg) { return Write(nameSpace, sev, msg, null); }
        public int message(SEVERITY sev, string msg, params object[] args) { return Write(null, sev, msg, args); }
        public int message(SEVERITY sev, string msg) { return Write(null, sev, msg, null); }
        public int fatal(string msg, params object[] args) { return Write(null, SEVERITY.LOG_FATAL, msg, args); }
        public int fatal(string msg) { return Write(null, SEVERITY.LOG_FATAL, msg, null); }
        public int error(string msg, params object[] args) { return Write(null, SEVERITY.LOG_ERROR, msg, args); }
        public int error(string msg) { return Write(null, SEVERITY.LOG_ERROR, msg, null); }
        public int warning(string msg, params object[] args) { return Write(null, SEVERITY.LOG_WARNING, msg, args); }
        public int warning(string msg) { return Write(null, SEVERITY.LOG_WARNING, msg, null); }
        public int info(string msg, params object[] args) { return Write(null, SEVERITY.LOG_INFO, msg, args); }
        public int info(string msg) { return Write(null, SEVERITY.LOG_INFO, msg, null); }
        public int debug(string msg, params object[] args) { return Write(null, SEVERITY.LOG_DEBUG, msg, args); }
        public int debug(string msg) { return Write(null, SEVERITY.LOG_DEBUG, msg, null); }
        public int trace(string msg, params object[] args) { return Write(null, SEVERITY.LOG_TRACE, msg, args); }
        public int trace(string msg) { return Write(null, SEVERITY.LOG_TRACE, msg, null); }
    }
}
