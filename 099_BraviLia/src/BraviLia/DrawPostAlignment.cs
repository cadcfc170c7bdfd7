// DrawPostAlignment: the post placement command along the active (or located) alignment, started by MainAssembly's
// Post placement and DrawPostAlignmentLocate (declared nowhere in 099; written from their calls and
// PlacementGuide.DrawPostAlignment, which turns the post to the alignment, shows the station label jig and stores the
// station and alignment name in the post's item type).
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal class DrawPostAlignment : DrawSignPost
    {
        protected override void Place(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            PlacementGuide.DrawPostAlignment(ref Point, View, DrawMode, SignsApp.microstation);
        }
    }
}
