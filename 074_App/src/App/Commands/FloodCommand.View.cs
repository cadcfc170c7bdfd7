using Bentley.Interop.MicroStationDGN;

namespace App.Commands
{
    /// <summary>
    /// The view half of the flood command: the preview zooms the picking view to the flooded shape, and the end of
    /// the command puts the view back where SaveOriginalView found it.
    /// </summary>
    public partial class FloodCommand
    {
        private void ZoomToShape(Element elem, View View)
        {
            Range3d range = elem.Range;
            // A margin of a tenth of the shape's size keeps the whole outline inside the view.
            double marginX = (range.High.X - range.Low.X) / 10, marginY = (range.High.Y - range.Low.Y) / 10;
            Point3d origin = new Point3d { X = range.Low.X - marginX, Y = range.Low.Y - marginY, Z = View.Origin.Z };
            Point3d extents = new Point3d { X = range.High.X - range.Low.X + 2 * marginX, Y = range.High.Y - range.Low.Y + 2 * marginY, Z = View.Extents.Z };
            View.Origin = origin;
            View.Extents = extents;
            View.Redraw();
        }

        private void RecallOriginalView()
        {
            if (m_originalView == null) return;
            m_originalView.Origin = m_origin;
            m_originalView.Extents = m_extents;
            m_originalView.Redraw();
            m_originalView = null;
        }
    }
}
