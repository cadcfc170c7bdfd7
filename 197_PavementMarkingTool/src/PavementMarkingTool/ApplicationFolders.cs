/*
 * Declares an empty public class with no members or behavior.
 */
namespace PavementMarkingTool
{
    public class ApplicationFolders
    {
    }
}
