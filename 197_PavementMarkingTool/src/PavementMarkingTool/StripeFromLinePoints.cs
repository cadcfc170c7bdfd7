/*
 * Draws stripes along a single line, first shortening it at both ends by the start and end buffers
 * from settings when buffering is on and the buffers fit. The graphic group is fetched once per
 * instance, so repeated Draw calls share it. Errors during drawing are logged rather than thrown.
 */
using System;
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    internal class StripeFromLinePoints
    {
        private int ViewIndex { get; set; }
        private LineElement LineElement { get; set; }
        private Point3d Point { get; set; }

        // graphic group for temp element drawing
        private int GraphicGroup { get; }
            = Program.microstation.UpdateGraphicGroupNumber();

        public StripeFromLinePoints( LineElement line, int viewIndex, Point3d point )
        {
            LineElement = line;
            ViewIndex = viewIndex;
            Point = point;
        }

        private bool BuffersLessThanLength
        {
            get
            {
                double startBuffer = double.TryParse(Properties.Settings.Default.userStripeStartBuffer, out double tempDouble) ? tempDouble : 0d;

                double endBuffer = double.TryParse(Properties.Settings.Default.userStripeEndBuffer, out tempDouble) ? tempDouble : 0d;

                // The comparison is strict, so a trimmed line always keeps a positive length;
                // unparsable text counts as 0.
                return startBuffer + endBuffer < LineElement.Length;
            }
        }

        public void Draw(MsdDrawingMode drawMode)
        {
            try
            {
                double startBuffer = double.TryParse(Properties.Settings.Default.userStripeStartBuffer, out double tempDouble) ? tempDouble : 0d;

                double endBuffer = double.TryParse(Properties.Settings.Default.userStripeEndBuffer, out tempDouble) ? tempDouble : 0d;

                LineElement line = LineElement;
                // For a line of length 50 with buffers 10 and 15, the new line runs from distance
                // 10 to 35; if either check fails, the original line is drawn.
                if (BuffersLessThanLength && Properties.Settings.Default.userPointBuffer )
                {
                    Point3d point1 = LineElement.PointAtDistance(startBuffer);
                    Point3d point2 = LineElement.PointAtDistance(LineElement.Length - endBuffer);
                    line = Program.microstation.CreateLineElement2(null, point1, point2);
                }                               

                StripeUtility.DrawLineElementStripes(line, ViewIndex, Point, drawMode, GraphicGroup, false);
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
    }
}
