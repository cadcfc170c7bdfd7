/*
 * Holds the application's full version label in one static field.
 */
namespace APP.Versioning
{
    public class VersionInformation
    {
        public static string FullVersion = "bradelio.ui.01.07.00 - build.2017.05.29.1700";
    }
}
