/*
 * Holds the application's full version text in a static field.
 */
namespace BRIVABEX.Versioning
{
	using System;

	public class VersionInformation
	{
		public VersionInformation()
		{
		}

		public static String FullVersion = "Peltelin.Signals.01.02.03 - build.2010.09.23.1916";
	}
}
