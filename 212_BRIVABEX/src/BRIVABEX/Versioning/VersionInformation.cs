using System.Reflection;

namespace BRIVABEX.Versioning
{
	/// <summary>
	/// The navigator program's version (declared nowhere in this part; each program keeps its own): its assembly
	/// version as the add-in's copy formats it (GetFullVersion, which the shared index code writes), and that text as
	/// FullVersion, which the program's start-up log and About box show.
	/// </summary>
	public class VersionInformation
	{
		public static string FullVersion = GetFullVersion();

		public static string GetFullVersion()
		{
			System.Version v = Assembly.GetExecutingAssembly().GetName().Version;
			return string.Format("{0:00}.{1:00}.{2:00}", v.Major, v.Minor, v.Build);
		}
	}
}
