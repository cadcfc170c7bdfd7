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
        /// <summary>The filter leaves the property to the next one (019's names follow).</summary>
        NotHandled,
        Disabled,
        None = NotHandled,
        Allow = Include,
        False = Exclude,
        NotDisplayed = Hide,
        Readonly = ReadOnly,
    }
}
