// The construction result the geometry model's fillet and transition rules assemble: their pieces joined into
// one complex, led by the start element up to the first piece and followed by the end element from the last piece
// when those are to be adjusted.
using System.Collections.Generic;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    public partial class Util
    {
        /// <summary>
        /// The pieces (nulls left out) as one complex; with <paramref name="adjustElement1"/> the first element up to
        /// the start of the first piece leads it, with <paramref name="adjustElement2"/> the second element from the end
        /// of the last piece follows it. Null when there is no piece.
        /// </summary>
        public static LinearElement ConstructSolution(bool adjustElement1, bool adjustElement2, LinearElement element1, LinearElement element2, params LinearElement[] pieces)
        {
            var parts = new List<LinearElement>();
            if (pieces != null)
                foreach (LinearElement piece in pieces)
                    if (piece != null)
                        parts.Add(piece);
            if (parts.Count == 0)
                return null;
            if (adjustElement1 && element1 != null)
            {
                double along = element1.ProjectPointOnPerpendicular(parts[0].StartPoint.Coordinates).DistanceAlong;
                if (along > TOLERANCE)
                    parts.Insert(0, element1.GetPartialByDistances(0.0, along));
            }
            if (adjustElement2 && element2 != null)
            {
                double along = element2.ProjectPointOnPerpendicular(parts[parts.Count - 1].EndPoint.Coordinates).DistanceAlong;
                if (element2.Length - along > TOLERANCE)
                    parts.Add(element2.GetPartialByDistances(along, element2.Length));
            }
            return parts.Count == 1 ? parts[0] : LinearComplex.CreateByComponents(parts.ToArray(), true, false, Base.__TOL__);
        }

        /// <summary>The pieces as one complex, led by the element up to the first piece when it is to be adjusted.</summary>
        public static LinearElement ConstructSolution(bool adjustElement, LinearElement element, LinearElement[] pieces)
        {
            return ConstructSolution(adjustElement, false, element, null, pieces);
        }
    }
}
