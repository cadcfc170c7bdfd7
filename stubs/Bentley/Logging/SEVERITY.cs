// Stand-in for the host logging library's severity levels (Bentley.Logging.SEVERITY), most severe first.
namespace Bentley.Logging
{
    public enum SEVERITY
    {
        LOG_FATAL,
        LOG_ERROR,
        LOG_WARNING,
        LOG_INFO,
        LOG_DEBUG,
        LOG_TRACE,
        DEBUG = LOG_DEBUG,
    }
}
