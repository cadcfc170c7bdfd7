/*
 * Declares MstnElementSelection as an empty public class with no members.
 */
namespace Bentley.RalmeNo.Dgn
{
    public class MstnElementSelection
    {
    }
}
