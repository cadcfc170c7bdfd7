// Stand-in for the host's ModelInfo.GlobalOrigin (099_BraviLia turns UORs into master units about it): the model's
// global origin in UORs; the stand-in's models keep none, so it is the origin.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public static class ModelInfoGlobalOrigin
    {
        extension(ModelInfo info)
        {
            public DPoint3d GlobalOrigin { get { return DPoint3d.Zero; } }
        }
    }
}
