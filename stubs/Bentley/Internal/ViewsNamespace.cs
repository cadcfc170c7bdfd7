// Stand-in for the host's namespace Bentley.MicroStation.Controls.Views, which parts import without calling anything in it; this type only
// makes the namespace exist.
namespace Bentley.MicroStation.Controls.Views
{
    public static class ViewsNamespace
    {
    }
}
