/*
 * Draws stripes along a line string, optionally pulling its first and last vertices inward by the
 * start and end buffers from settings. The string is split into segments only to measure and
 * locate the first and last ones; the vertex array is then edited and rebuilt into one line
 * element. The graphic group is fixed per instance, and errors are logged rather than thrown.
 */
using System;
using Bentley.Interop.MicroStationDGN;
using System.Collections.Generic;

namespace PavementMarkingTool
{
    internal class StripeFromLineString
    {
        private int ViewIndex { get; set; }
        private LineElement LineString { get; set; }
        private Point3d Point { get; set; }

        // graphic group for temp element drawing
        private int GraphicGroup { get; }
            = Program.microstation.UpdateGraphicGroupNumber();

        public StripeFromLineString( LineElement line, int viewIndex, Point3d point )
        {
            LineString = line;
            ViewIndex = viewIndex;
            Point = point;
        }

        public void Draw(MsdDrawingMode drawMode)
        {
            try
            {
                LineElement lineString = LineString;

                // Unparsable text leaves 0 and negative values become 0.
                double.TryParse(Properties.Settings.Default.userStripeStartBuffer, out double tempDouble);
                double startBuffer = tempDouble > 0d ? tempDouble : 0d;

                double.TryParse(Properties.Settings.Default.userStripeEndBuffer, out tempDouble);
                double endBuffer = tempDouble > 0d ? tempDouble : 0d;

                List<LineElement> elements = ElementUtility.LinesFromLineString(LineString);

                // For a single-segment string, both ends come from the same untrimmed segment.
                LineElement lineString1 = elements[0];
                LineElement lineString2 = elements[elements.Count - 1];

                if (Properties.Settings.Default.userPointBuffer)
                {

                    if ( startBuffer > 0d || endBuffer > 0d)
                    {
                        Point3d[] points = LineString.GetVertices();

                        if (startBuffer > 0d)
                        {
                            // The start vertex moves only within the first segment; a first
                            // segment 20 long with a buffer of 5 moves it 5 along, while a buffer
                            // of 20 or more leaves it in place.
                            if (startBuffer < lineString1.Length)
                            {
                                Point3d point1 = lineString1.PointAtDistance(startBuffer);
                                points[0] = point1;
                            }
                        }

                        if (endBuffer > 0d)
                        {
                            if (endBuffer < lineString2.Length)
                            {
                                // Measured from the segment's start, so the last vertex ends up
                                // endBuffer short of the original end.
                                Point3d point2 = lineString2.PointAtDistance(lineString2.Length - endBuffer);
                                points[points.Length - 1] = point2;
                            }
                        }
                        lineString = Program.microstation.CreateLineElement1(
                        null, points);
                    }
                }

                StripeUtility.DrawLineElementStripes(lineString, ViewIndex, Point, drawMode, GraphicGroup, false);
            }
            catch ( Exception ex )
            {
                Program.LogEx( ex );
            }
        }
    }
}
