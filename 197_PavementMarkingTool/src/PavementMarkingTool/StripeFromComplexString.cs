/*
 * Draws stripes along the pieces of a complex string, optionally trimming its two ends first. Draw
 * splits the string into an element list. When the userPointBuffer setting is on, it shortens the
 * first element by the start buffer and the last element by the end buffer, rebuilding each as a
 * new arc or line. The resulting list goes to StripeUtility.DrawElementListStripes with a new
 * graphic group number.
 */
using Bentley.Interop.MicroStationDGN;
using System.Collections.Generic;

namespace PavementMarkingTool
{
    internal class StripeFromComplexString
    {
        private ComplexStringElement ComplexStringElement { get; set; }
        private int ViewIndex { get; set; }
        private Point3d Point { get; set; }

        public StripeFromComplexString( ComplexStringElement compexStringElement, int viewIndex, Point3d point )
        {
            ComplexStringElement = compexStringElement;
            ViewIndex = viewIndex;
            Point = point;
        }

        public void Draw( MsdDrawingMode drawMode )
        {
            List<Element> elements = ElementUtility.GetElementsFromComplexString( ComplexStringElement, true );
            
            if ( Properties.Settings.Default.userPointBuffer)
            {
                Element firstElement = elements[0];
                Element lastElement = elements[elements.Count - 1];

                // Unparsable text leaves 0 and negative values are clamped to 0, so only a
                // positive buffer trims.
                double.TryParse(Properties.Settings.Default.userStripeStartBuffer, out double tempDouble);
                double startBuffer = tempDouble > 0d ? tempDouble : 0d;

                if (startBuffer > 0d)
                {
                    // Any element that is not an arc is handled as a line.
                    if (firstElement.IsArcElement())
                    {
                        ArcElement arcElement = firstElement.AsArcElement();
                        // A buffer at or beyond the element's length leaves the element untouched.
                        if (startBuffer < arcElement.Length )
                        {
                            Point3d firstPoint = arcElement.PointAtDistance( startBuffer );
                            // The arc is rebuilt through three points: the trimmed start, the
                            // middle of the remaining length and the original end; for a length of
                            // 100 and a buffer of 10, these sit at distances 10, 55 and 100.
                            Point3d secondPoint = arcElement.PointAtDistance(startBuffer + ( 0.5d * (arcElement.Length - startBuffer)) );
                            Point3d thirdPoint = arcElement.EndPoint;
                            elements[0] = Program.microstation.CreateArcElement3(null, firstPoint, secondPoint, thirdPoint);
                        }
                    }
                    else
                    {
                        LineElement lineElement = firstElement.AsLineElement();
                        if (startBuffer < lineElement.Length)
                        {
                            Point3d firstPoint = lineElement.PointAtDistance(startBuffer);
                            Point3d secondPoint = lineElement.EndPoint;
                            elements[0] = Program.microstation.CreateLineElement2(null, firstPoint, secondPoint);
                        }
                    }
                }

                // Read again so that, when the list has a single element, the end trim applies to
                // the already trimmed start.
                lastElement = elements[elements.Count - 1];
                double.TryParse(Properties.Settings.Default.userStripeEndBuffer, out tempDouble);
                double endBuffer = tempDouble > 0d ? tempDouble : 0d;
                if (endBuffer > 0d)
                {
                    if (lastElement.IsArcElement())
                    {
                        ArcElement arcElement = lastElement.AsArcElement();
                        if (endBuffer < arcElement.Length)
                        {
                            Point3d firstPoint = arcElement.StartPoint;
                            // Mirrors the start trim; for a length of 100 and an end buffer of 10,
                            // the points sit at 0, 45 and 90.
                            Point3d secondPoint = arcElement.PointAtDistance(0.5d * (arcElement.Length - endBuffer));
                            Point3d thirdPoint = arcElement.PointAtDistance(arcElement.Length - endBuffer);
                            elements[elements.Count - 1] = Program.microstation.CreateArcElement3(null, firstPoint, secondPoint, thirdPoint);
                        }
                    }
                    else
                    {
                        LineElement lineElement = lastElement.AsLineElement();
                        if (endBuffer < lineElement.Length)
                        {
                            Point3d firstPoint = lineElement.StartPoint;
                            // Keeps the original start and cuts endBuffer off the far end.
                            Point3d secondPoint = lineElement.PointAtDistance(lineElement.Length - endBuffer);
                            elements[elements.Count - 1] = Program.microstation.CreateLineElement2(null, firstPoint, secondPoint);
                        }
                    }
                }
            }
            StripeUtility.DrawElementListStripes( elements, ViewIndex, Point, drawMode, Program.microstation.UpdateGraphicGroupNumber() );
        }
    }
}
