/*
 * Formats the executing assembly's version as two-digit major, minor and build, so 1.2.3 becomes
 * "01.02.03", dropping the revision.
 */
using System;
using System.Reflection;

namespace BRIVABEX.Versioning
{
	public class VersionInformation
	{
		public static string GetFullVersion()
		{
			Version v = Assembly.GetExecutingAssembly().GetName().Version;
			return string.Format("{0:00}.{1:00}.{2:00}", v.Major, v.Minor, v.Build);
		}
	}
}
