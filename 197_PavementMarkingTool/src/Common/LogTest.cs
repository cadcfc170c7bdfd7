namespace Common
{
	/// <summary>
	/// Sends one message at each level through the platform logger so the log configuration can be
	/// checked.
	/// </summary>
	internal sealed class LogTest
	{
		/// <summary>
		/// Log a few test messages for trace, error, and debug.
		/// </summary>
		public static void Test()
		{
			LogUtility.LogTrace("LogTest.Test() trace");
			LogUtility.LogError("LogTest.Test() error");
			LogUtility.LogDebug("LogTest.Test() debug");
		}

	}
}
