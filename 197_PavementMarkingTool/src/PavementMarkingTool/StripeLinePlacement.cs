using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    /// <summary>
    /// Two-pick tool that stripes a span of the line or line string taken from the separation
    /// first line, bounded by where the picks fall on it; the first pick gives the side.
    /// </summary>
    public class StripeLinePlacement : StripeSpanPlacement
    {
        protected override void DrawSpan( Point3d point, View view, MsdDrawingMode drawMode )
        {
            // The vertices between the segments nearest the picks, their ends moved onto the
            // picks' feet on those segments; the pick nearer the string's start comes first, so
            // the span keeps the string's direction.
            Point3d firstPick = FirstPoint, lastPick = point;
            int firstIndex = ElementUtility.FindClosestLineIndexToPoint( LineElement, firstPick );
            int lastIndex = ElementUtility.FindClosestLineIndexToPoint( LineElement, lastPick );
            Point3d[] vertices = ElementUtility.GetLineVerticiesClosestToPoints( LineElement, firstPick, lastPick );
            LineElement firstSegment = Program.microstation.CreateLineElement2( null, vertices[0], vertices[1] );
            LineElement lastSegment = Program.microstation.CreateLineElement2( null, vertices[vertices.Length - 2], vertices[vertices.Length - 1] );
            if ( firstIndex > lastIndex || ( firstIndex == lastIndex
                && Program.microstation.Point3dDistance( firstSegment.ProjectPointOnPerpendicular( lastPick, Program.microstation.Matrix3dIdentity() ), vertices[0] )
                 < Program.microstation.Point3dDistance( firstSegment.ProjectPointOnPerpendicular( firstPick, Program.microstation.Matrix3dIdentity() ), vertices[0] ) ) )
            {
                firstPick = point;
                lastPick = FirstPoint;
            }
            Point3d firstFoot = firstSegment.ProjectPointOnPerpendicular( firstPick, Program.microstation.Matrix3dIdentity() );
            Point3d secondFoot = lastSegment.ProjectPointOnPerpendicular( lastPick, Program.microstation.Matrix3dIdentity() );
            vertices[0] = firstFoot;
            vertices[vertices.Length - 1] = secondFoot;

            LineElement line = Program.microstation.CreateLineElement1( null, vertices );
            if ( line.Length == 0 )
            {
                return;
            }

            StripeUtility.DrawLineElementStripes( line, view.Index, FirstPoint, drawMode, GraphicGroup, false );
        }

        private LineElement LineElement
            => Program.fdotpmt.separation_firstline.AsLineElement();
    }
}
