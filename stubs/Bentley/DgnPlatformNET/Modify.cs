// Stand-in for the host's solid kernel operations (Bentley.DgnPlatformNET.Modify), for 194_ORDGeotechnicalTools:
// BooleanIntersect makes the target the common part of its box and the tools' boxes (see SolidKernelEntity); an empty
// result is an error, as the kernel's.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public static class Modify
    {
        public static StatusInt BooleanIntersect(ref SolidKernelEntity target, ref SolidKernelEntity[] tools, int nTools)
        {
            if (target == null || tools == null)
                return StatusInt.Error;
            DRange3d range = target.Range;
            for (int i = 0; i < nTools && i < tools.Length; i++)
            {
                if (tools[i] == null)
                    return StatusInt.Error;
                DRange3d tool = tools[i].Range;
                range.Low = new DPoint3d(System.Math.Max(range.Low.X, tool.Low.X), System.Math.Max(range.Low.Y, tool.Low.Y), System.Math.Max(range.Low.Z, tool.Low.Z));
                range.High = new DPoint3d(System.Math.Min(range.High.X, tool.High.X), System.Math.Min(range.High.Y, tool.High.Y), System.Math.Min(range.High.Z, tool.High.Z));
            }
            if (range.Low.X > range.High.X || range.Low.Y > range.High.Y || range.Low.Z > range.High.Z)
                return StatusInt.Error;
            target.Range = range;
            return StatusInt.Success;
        }
    }
}
