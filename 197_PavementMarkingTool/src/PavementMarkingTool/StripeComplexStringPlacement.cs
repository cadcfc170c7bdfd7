using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    /// <summary>
    /// Two-pick tool that stripes a span of the complex string taken from the separation first
    /// line: its parts from the one nearest the first pick to the one nearest the second, the end
    /// parts cut at the picks' feet; the first pick gives the side.
    /// </summary>
    public class StripeComplexStringPlacement : StripeSpanPlacement
    {
        protected override void DrawSpan( Point3d point, View view, MsdDrawingMode drawMode )
        {
            List<Element> elements = ElementUtility.GetElementsFromComplexString(
                Program.fdotpmt.separation_firstline.AsComplexStringElement(), true );
            int first = elements.IndexOf( ElementUtility.FindClosestElementToPoint( FirstPoint, elements ) );
            int last = elements.IndexOf( ElementUtility.FindClosestElementToPoint( point, elements ) );
            Point3d firstPick = FirstPoint, lastPick = point;
            if ( first > last )
            {
                int tempIndex = first; first = last; last = tempIndex;
                firstPick = point; lastPick = FirstPoint;
            }

            List<Element> span = elements.GetRange( first, last - first + 1 );
            span[0] = Cut( span[0], firstPick, true );
            span[span.Count - 1] = Cut( span[span.Count - 1], lastPick, false );

            StripeUtility.DrawElementListStripes( span, view.Index, FirstPoint, drawMode, GraphicGroup );
        }

        /// <summary>The part from the pick's foot to its end (fromPick), else from its start to the foot.</summary>
        private static Element Cut( Element element, Point3d pick, bool fromPick )
        {
            if ( element.IsArcElement() )
            {
                ArcElement arc = element.AsArcElement();
                Point3d foot = arc.ProjectPointOnPerpendicular( pick, Program.microstation.Matrix3dIdentity() );
                return fromPick ? Program.microstation.CreateArcElement1( null, foot, arc.CenterPoint, arc.EndPoint )
                    : Program.microstation.CreateArcElement1( null, arc.StartPoint, arc.CenterPoint, foot );
            }
            LineElement line = element.AsLineElement();
            Point3d lineFoot = line.ProjectPointOnPerpendicular( pick, Program.microstation.Matrix3dIdentity() );
            return fromPick ? Program.microstation.CreateLineElement2( null, lineFoot, line.EndPoint )
                : Program.microstation.CreateLineElement2( null, line.StartPoint, lineFoot );
        }
    }
}
