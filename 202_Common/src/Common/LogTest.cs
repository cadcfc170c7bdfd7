/*
 * Writes one trace, one error and one debug message through LogUtility, so that each level can be
 * checked in the Bentley logger output.
 */
using ILog = Bentley.Logging.ILogger;
using LoggerManager = Bentley.ECSystem.Logging.LoggerManager;

namespace Common
{
    /// <summary>
    /// Class to test logging.
    /// </summary>
    internal sealed class LogTest
    {
        public static void Test()
        {
            LogUtility.LogTrace("LogTest.Test() trace");
            LogUtility.LogError("LogTest.Test() error");
            LogUtility.LogDebug("LogTest.Test() debug");
        }
    }
}
