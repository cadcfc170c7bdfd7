// Stand-in for the host's property pane filter contract (Bentley.ECObjects.UI.IECPresentationFilter): what decides which
// properties a pane shows.
namespace Bentley.ECObjects.UI
{
    public interface IECPresentationFilter
    {
    }
}
