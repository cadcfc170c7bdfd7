// Stand-in for the host geometry library's curve vector (Bentley.GeometryNET): a chain of curve primitives, and the
// in/out/on classification of a point against a region.
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public class CurveVector : List<CurvePrimitive>
    {
        /// <summary>Where a point lies against a closed region.</summary>
        public enum InOutClassification
        {
            Unknown = 0,
            In = 1,
            Out = 2,
            On = 3,
        }

        /// <summary>The curve vector a native handle stands for (the stand-in's handles are GC handles of the managed object).</summary>
        public static CurveVector CreateFromNative(System.IntPtr native)
        {
            return native == System.IntPtr.Zero ? null : (CurveVector)System.Runtime.InteropServices.GCHandle.FromIntPtr(native).Target;
        }

        public double SumOfLengths()
        {
            double sum = 0;
            foreach (CurvePrimitive primitive in this)
            {
                double length;
                if (primitive.Length(out length))
                    sum += length;
            }
            return sum;
        }
    }
}
