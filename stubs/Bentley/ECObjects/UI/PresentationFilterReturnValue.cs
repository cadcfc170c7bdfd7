// Stand-in for the host's answer of a property pane filter (Bentley.ECObjects.UI.PresentationFilterReturnValue):
// whether a property is shown.
namespace Bentley.ECObjects.UI
{
    public enum PresentationFilterReturnValue
    {
        Include,
        Exclude,
        Hide,
        ReadOnly,
        ReadWrite,
    }
}
