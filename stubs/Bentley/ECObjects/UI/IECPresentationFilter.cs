// Stand-in for the host's property pane filter contract (Bentley.ECObjects.UI.IECPresentationFilter): what decides which
// properties a pane shows.
namespace Bentley.ECObjects.UI
{
    public interface IECPresentationFilter
    {
        /// <summary>Whether the pane shows the property value, and how (025's panes and grid editor ask).</summary>
        PresentationFilterReturnValue FilterProperty(string requestor, string controlType, string propertyEnabler, string category, string stateFileName, Bentley.ECObjects.Instance.IECPropertyValue propertyValue, Bentley.ECObjects.Instance.ECInstanceListSet instanceListSet);
    }
}
