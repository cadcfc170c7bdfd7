/*
 * Holds the version text that Main shows when started without arguments.
 */
using System.Windows.Forms;

namespace BRIVABEX.Versioning
{
    public class VersionInformation
    {
        public VersionInformation()
        {
        }

        public static string FullVersion = "Peltelin.Adhocs.01.01.03 - build.2010.09.23.1854";
    }
}
