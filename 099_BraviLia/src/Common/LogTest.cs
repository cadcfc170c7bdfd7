/*
 * Sends one trace, one error and one debug message through LogUtility to exercise each logging
 * level.
 */
using Bentley.MstnPlatformNET;

namespace Common
{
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
