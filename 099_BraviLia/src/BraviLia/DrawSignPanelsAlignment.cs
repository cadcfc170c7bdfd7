// DrawSignPanelsAlignment: the sign placement command along the active (or located) alignment, started by
// MainAssembly's Sign placement and DSPAlignmentLocate (declared nowhere in 099; written from their calls and
// PlacementGuide.DrawSignPanelArray, which turns the assembly to the alignment and tags it with its name).
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal class DrawSignPanelsAlignment : DrawSignPanels
    {
        protected override void Place(ref Point3d Point, View View)
        {
            PlacementGuide.DrawSignPanelArray(ref Point, View, MsdDrawingMode.Normal, SignsApp.microstation);
        }

        public override void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            PlacementGuide.DrawSignPanelArray(ref Point, View, DrawMode, SignsApp.microstation);
        }
    }
}
