using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

namespace PavementMarkingTool
{
    /// <summary>
    /// The rubber-band leader the label placement draws while points are entered: a line to the
    /// cursor after the first point, the two legs of the leader after the second. Drawn as
    /// temporary dynamics, never added to the model.
    /// </summary>
    public partial class PlaceLabelStripe
    {
        private static void DrawDynamicLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            var lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, new DSegment3d(startPoint, endPoint));
            DynamicsRedraw().DoRedraw(lineElement);
        }

        private static void DrawDynamicLines(DPoint3d firstPoint, DPoint3d secondPoint, DPoint3d thirdPoint)
        {
            var points = new List<DPoint3d> { firstPoint, secondPoint, thirdPoint };
            var lineString = new LineStringElement(Session.Instance.GetActiveDgnModel(), null, points.ToArray());
            DynamicsRedraw().DoRedraw(lineString);
        }

        private static RedrawElems DynamicsRedraw()
        {
            RedrawElems redrawElems = new RedrawElems();
            redrawElems.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redrawElems.DrawMode = DgnDrawMode.TEMPORARY_DYNAMICS;
            redrawElems.DrawPurpose = DrawPurpose.Dynamics;
            return redrawElems;
        }
    }
}
