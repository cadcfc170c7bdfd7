// Stand-in for the civil engine's command filter service (Bentley.RalmeNo.ICommandFilter; declared by no part): looked
// up through 002's ServiceManager, it answers whether a command (its key-in) is available.
namespace Bentley.RalmeNo
{
    public interface ICommandFilter
    {
        bool CommandAvailable(string keyIn);
    }
}
