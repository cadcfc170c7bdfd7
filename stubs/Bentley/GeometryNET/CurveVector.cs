// Stand-in for the host geometry library's curve vector (Bentley.GeometryNET): a chain of curve primitives.
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public class CurveVector : List<CurvePrimitive>
    {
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
