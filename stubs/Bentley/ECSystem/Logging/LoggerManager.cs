// Stand-in for the host's logger factory (Bentley.ECSystem.Logging.LoggerManager): each name gets one logger that
// writes its lines to the host's output (Bentley.Host.HostLogger).
using System.Collections.Generic;
using Bentley.Host;
using Bentley.Logging;

namespace Bentley.ECSystem.Logging
{
    public static class LoggerManager
    {
        private static readonly Dictionary<string, HostLogger> loggers = new Dictionary<string, HostLogger>();

        public static ILogger CreateLogger(string name)
        {
            HostLogger logger;
            if (!loggers.TryGetValue(name ?? string.Empty, out logger))
            {
                logger = new HostLogger(name ?? string.Empty);
                loggers.Add(name ?? string.Empty, logger);
            }
            return logger;
        }
    }
}
