/*
 * Holds a single static version string for the program to display.
 */
namespace BRIVABEX.Versioning
{
    public class VersionInformation
    {
        public static string FullVersion = "RefTools.01.07.04 - build.2012.01.04.1742";

        public VersionInformation()
        {
        }
    }
}
