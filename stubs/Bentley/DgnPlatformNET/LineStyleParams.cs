// Stand-in for the host's line style parameters (Bentley.DgnPlatformNET.LineStyleParams), a parameter type of
// SetLinestyle; the parts pass none.
namespace Bentley.DgnPlatformNET
{
    public class LineStyleParams
    {
    }
}
