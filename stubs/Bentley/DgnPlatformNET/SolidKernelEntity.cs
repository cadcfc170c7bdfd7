// Stand-in for the host's solid kernel body (Bentley.DgnPlatformNET.SolidKernelEntity), for 194_ORDGeotechnicalTools:
// the stand-in keeps no solid geometry, so a body is the box of its element's points (UORs), widened by a cone's
// larger radius.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public partial class SolidKernelEntity
    {
        internal SolidKernelEntity(DRange3d range)
        {
            Range = range;
        }

        internal DRange3d Range { get; set; }
    }
}
