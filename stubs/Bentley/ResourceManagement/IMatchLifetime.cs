// Stand-in for the host's lifetime interface (Bentley.ResourceManagement.IMatchLifetime): an object (an add-in) whose
// lifetime a form attached to the host follows.
namespace Bentley.ResourceManagement
{
    public interface IMatchLifetime
    {
    }
}
