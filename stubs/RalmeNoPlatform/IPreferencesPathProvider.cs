// Stand-in for the civil engine's preferences path contract (Bentley.RalmeNo.IPreferencesPathProvider), which the CAD
// layer's session manager derives from; the parts call none of its members, so it holds none.
namespace Bentley.RalmeNo
{
    public interface IPreferencesPathProvider
    {
    }
}
