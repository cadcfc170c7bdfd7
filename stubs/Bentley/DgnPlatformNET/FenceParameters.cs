// Stand-in for the host's fence parameters (Bentley.DgnPlatformNET.FenceParameters), for 194_ORDGeotechnicalTools: the
// model the fence acts on and, once FenceManager.InitFromActiveFence has run, the active fence's element.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class FenceParameters
    {
        public FenceParameters(DgnModelRef modelRef, DTransform3d transform)
        {
            ModelRef = modelRef;
        }

        internal DgnModelRef ModelRef { get; }

        internal ElementData Fence { get; set; }

        internal bool IncludeElements { get; set; }
    }
}
