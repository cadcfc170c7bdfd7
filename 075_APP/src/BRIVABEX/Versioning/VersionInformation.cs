using System;

namespace BRIVABEX.Versioning
{
    public class VersionInformation
    {
		#region FullVersion for Version this file is part of:

		/// <summary>
		/// FullVersion has ProductName, VersionAsString,
		/// and BuildDateAsString set in
		/// the format: Peltelin.Landscape.01.09.03 - build.2012.01.03.1623
		/// </summary>
		public static string FullVersion = "Peltelin.Landscape.01.09.04 - build.2012.01.04.1907"; 

		#endregion
    }
}
