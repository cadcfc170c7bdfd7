// Stand-in for the host's property pane selection handler (Bentley.ECObjects.UI.PropertySelectedChangedHandler).
namespace Bentley.ECObjects.UI
{
    public delegate void PropertySelectedChangedHandler(object sender, PropertySelectedChangedEventArgs args);
}
