namespace BRIVABEX.Versioning
{
	using System;

	public class VersionInformation
	{
		public VersionInformation()
		{
		}

		/// <summary>
		/// The AutoCAD form's title takes the seven characters from index 15 ("2.01.00", as its hard-coded title).
		/// </summary>
		public static String FullVersion = "Peltelin.TRNS.02.01.00 - build.2010.09.23.1916";
	}
}
