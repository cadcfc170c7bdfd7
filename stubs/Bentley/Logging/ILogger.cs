// Stand-in for the host logging library's logger (Bentley.Logging.ILogger): the members the parts call. The host's own
// logger is Bentley.Host.HostLogger, made by Bentley.ECSystem.Logging.LoggerManager.CreateLogger.
namespace Bentley.Logging
{
    public interface ILogger
    {
        bool isSeverityEnabled(SEVERITY sev);

        int message(string nameSpace, SEVERITY sev, string msg, params object[] args);
        int message(string nameSpace, SEVERITY sev, string msg);
        int message(SEVERITY sev, string msg, params object[] args);
        int message(SEVERITY sev, string msg);

        int fatal(string msg, params object[] args);
        int fatal(string msg);
        int error(string msg, params object[] args);
        int error(string msg);
        int warning(string msg, params object[] args);
        int warning(string msg);
        int info(string msg, params object[] args);
        int info(string msg);
        int debug(string msg, params object[] args);
        int debug(string msg);
        int trace(string msg, params object[] args);
        int trace(string msg);
    }
}
