/*
 * Writes one trace, one error and one debug message through LogUtility to check logging output.
 */
namespace Common
{
    sealed class LogTest
    {
        public static void Test()
        {
            LogUtility.LogTrace("LogTest.Test() trace");
            LogUtility.LogError("LogTest.Test() error");
            LogUtility.LogDebug("LogTest.Test() debug");
        }
    }
}
