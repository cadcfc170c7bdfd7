// Stand-in for the handler of a docked window's close query (Bentley.Windowing.ContentCloseEventHandler).
namespace Bentley.Windowing
{
    public delegate void ContentCloseEventHandler(object sender, ContentCloseEventArgs e);
}
