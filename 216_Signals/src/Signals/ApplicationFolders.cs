/*
 * Declares a public class that has no members.
 */
namespace Signals
{
    public class ApplicationFolders
    {
    }
}
