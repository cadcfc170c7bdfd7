// Stand-in for the host's logger factory under its older name (Bentley.Logging.LoggerFactory): the named logger of the
// logging library.
namespace Bentley.Logging
{
    public static class LoggerFactory
    {
        public static ILogger createLogger(string name)
        {
            return Bentley.ECSystem.Logging.LoggerManager.CreateLogger(name);
        }
    }
}
