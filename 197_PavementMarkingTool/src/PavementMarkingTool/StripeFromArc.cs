/*
 * Holds an arc, a view index and a data point, and Draw passes them to
 * StripeUtility.DrawArcElementStripes.
 */
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    internal class StripeFromArc
    {
        private ArcElement ArcElement { get; set; }
        private Point3d DataPoint { get; set; }
        private int ViewIndex { get; set; }
       
        public StripeFromArc( ArcElement arcElement, int viewIndex, Point3d dataPoint )
        {
            ArcElement = arcElement;
            ViewIndex = viewIndex;
            DataPoint = dataPoint;
        }

        public void Draw(MsdDrawingMode drawMode)
        {
            // A fresh graphic group number is taken on every Draw call rather than one per
            // instance.
            StripeUtility.DrawArcElementStripes( ArcElement, ViewIndex, DataPoint, drawMode,
                Program.microstation.UpdateGraphicGroupNumber() );
        }
    }
}
