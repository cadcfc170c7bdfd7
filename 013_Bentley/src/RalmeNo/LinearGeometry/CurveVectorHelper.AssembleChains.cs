// The chaining of curve pieces the geometry model's slope trace rule calls: line strings that meet end to end
// joined into as few line strings as there are chains.
using System.Collections.Generic;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public sealed partial class CurveVectorHelper
    {
        private const double ChainTolerance = 1.0e-8;

        /// <summary>
        /// The vector's line strings joined where an end of one meets an end of another (reversed as needed), one line
        /// string per chain; the other primitives (arcs, child vectors) follow as they are.
        /// </summary>
        public static CurveVector AssembleChains(CurveVector curves)
        {
            var pieces = new List<List<DPoint3d>>();
            var others = new List<CurvePrimitive>();
            foreach (CurvePrimitive primitive in curves)
            {
                var points = new List<DPoint3d>();
                if (primitive.TryGetLineString(points) && points.Count > 0)
                    pieces.Add(points);
                else
                    others.Add(primitive);
            }
            CurveVector result = CurveVector.Create(CurveVector.BoundaryType.Open);
            while (pieces.Count > 0)
            {
                List<DPoint3d> chain = pieces[0];
                pieces.RemoveAt(0);
                bool joined = true;
                while (joined)
                {
                    joined = false;
                    for (int i = 0; i < pieces.Count && !joined; i++)
                    {
                        List<DPoint3d> piece = pieces[i];
                        if (Meets(chain[chain.Count - 1], piece[0]))
                            chain.AddRange(piece.GetRange(1, piece.Count - 1));
                        else if (Meets(chain[chain.Count - 1], piece[piece.Count - 1]))
                        {
                            piece.Reverse();
                            chain.AddRange(piece.GetRange(1, piece.Count - 1));
                        }
                        else if (Meets(chain[0], piece[piece.Count - 1]))
                            chain.InsertRange(0, piece.GetRange(0, piece.Count - 1));
                        else if (Meets(chain[0], piece[0]))
                        {
                            piece.Reverse();
                            chain.InsertRange(0, piece.GetRange(0, piece.Count - 1));
                        }
                        else
                            continue;
                        pieces.RemoveAt(i);
                        joined = true;
                    }
                }
                result.Add(CurvePrimitive.CreateLineString(chain));
            }
            result.AddRange(others);
            return result;
        }

        private static bool Meets(DPoint3d a, DPoint3d b)
        {
            return a.Distance(b) <= ChainTolerance;
        }
    }
}
