// Stand-in for the host's property pane context menu contract (Bentley.ECObjects.UI.IECContextMenuProvider): what adds
// items to a pane's context menu.
namespace Bentley.ECObjects.UI
{
    public interface IECContextMenuProvider
    {
        /// <summary>The entries the provider adds to a pane's context menu (those already collected are passed in).</summary>
        IECContextMenuEntry[] GetMenuItems(string requestor, string controlType, bool isEditingValue, object propertyDescriptor, object category, Bentley.ECObjects.Instance.IECPropertyValue propertyValue, object instanceListSet, object control, ContextMenuEntryArray menuItems);
    }
}
