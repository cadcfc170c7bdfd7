/*
 * Lazily creates one shared logger named "Geometry.ComplexConstructions" on the first read of Log,
 * then returns that cached instance afterward.
 */
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    internal class Logger
    {
        private static ILogger s_logger = null;

        public static ILogger Log
        {
            get
            {
                if (s_logger == null)
                {
                    s_logger = ECSystem.Logging.LoggerManager.CreateLogger("Geometry.ComplexConstructions");
                }

                return s_logger;
            }
        }
    }
}
