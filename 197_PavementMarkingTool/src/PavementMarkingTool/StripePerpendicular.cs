using System;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    /// <summary>
    /// The Draw Perpendicular stripe: a line from the element, square to it at the foot of the
    /// picked point, running toward the point for the stripe 1 spacing (the distance from the
    /// element to the line's end), on stripe 1's level with its pay items.
    /// </summary>
    internal class StripePerpendicular
    {
        private Element Element { get; set; }
        private int ViewIndex { get; set; }
        private Point3d Point { get; set; }

        public StripePerpendicular( Element element, int viewIndex, Point3d point )
        {
            Element = element;
            ViewIndex = viewIndex;
            Point = point;
        }

        public void Draw()
        {
            try
            {
                if ( Element == null || Program.Stripe00 == null )
                {
                    return;
                }

                Element part = Element;
                if ( Element.Type == MsdElementType.msdElementTypeComplexString )
                {
                    part = ElementUtility.FindClosestElementToPoint( Point, Element.AsComplexStringElement() );
                }
                else if ( Element.IsLineElement() && Element.AsLineElement().VerticesCount > 2 )
                {
                    part = ElementUtility.FindClosestLineToPoint( Element.AsLineElement(), Point );
                }

                Point3d point = Point;
                Point3d foot = part.IsArcElement()
                    ? part.AsArcElement().ProjectPointOnPerpendicular( ref point, Program.microstation.Matrix3dIdentity() )
                    : part.AsLineElement().ProjectPointOnPerpendicular( ref point, Program.microstation.Matrix3dIdentity() );

                // A pick on the element itself gives no direction, so nothing is drawn.
                if ( Program.microstation.Point3dDistance( foot, point ) < 1e-9 )
                {
                    return;
                }
                double length = StripeUtility.StripeSpacings[0];
                if ( Math.Abs( length ) < 1e-9 )
                {
                    return;
                }

                Point3d direction = ElementUtility.UnitVector( point, foot );
                Point3d end = Program.microstation.Point3dAddScaled( ref foot, ref direction, length );
                LineElement line = Program.microstation.CreateLineElement2( null, ref foot, ref end );
                ElementUtility.AddElementToDrawing( line, Program.Stripe00.PavementPayItem.attributes.Layer, Program.SideStripe00,
                    Program.microstation.UpdateGraphicGroupNumber(), MsdDrawingMode.msdDrawingModeNormal );
            }
            catch ( Exception ex )
            {
                Program.LogEx( ex );
            }
        }
    }
}
