using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using Bentley.RalmeNo.GeometryModel.SDK;

namespace PavementMarkingTool
{
    /// <summary>
    /// The striping the Striping panel sets up: its method (one of Program's StripingMethod names)
    /// and the spacing of each stripe row, and the drawing of the stripes along a line, a line
    /// string, an arc or a chain of them. Stripe slot i (Program.Stripe00–05, those set) lies at
    /// the sum of the spacings of rows 0 to i from the element, on the side of the point given;
    /// a freeform line or arc is itself stripe 1, so its row 0 spacing is not added. Each stripe
    /// goes on its pay item's level and carries its pay items (side "stripe0i").
    /// </summary>
    internal static class StripeUtility
    {
        public static string StripingMethod { get; set; } = Program.StripingMethodElementPoints;

        /// <summary>The spacing of each stripe row, as the panel's Draw Stripes read them.</summary>
        public static double[] StripeSpacings { get; } = new double[6];

        public static bool StripingMethodAlignment => StripingMethod == Program.StripingMethodAlignment;
        public static bool StripingMethodElementPoints => StripingMethod == Program.StripingMethodElementPoints;
        public static bool StripingMethodDrawPerpendicular => StripingMethod == Program.StripingMethodDrawPerpendicular;

        /// <summary>Forgets the picked element and its start and end points.</summary>
        public static void ClearElementData()
        {
            Properties.Settings.Default.userStripeElementId = string.Empty;
            Properties.Settings.Default.userStripeStartPoint = string.Empty;
            Properties.Settings.Default.userStripeEndPoint = string.Empty;
        }

        /// <summary>
        /// Starts the command of the striping method: the freeform line or arc placement, else the
        /// element locate (which hands on to the placement of the located kind), along the given
        /// alignment for the Alignment method.
        /// </summary>
        public static void StartStripeCommand(Alignment alignment)
        {
            if (Program.Stripe00 == null)
            {
                Active.InfoMessage("Select a pay item for Stripe 1 first.");
                return;
            }
            if (StripingMethod == Program.StripingMethodFreeformLine)
                Program.microstation.CommandState.StartPrimitive(new StripeCommandFreeform(), false);
            else if (StripingMethod == Program.StripingMethodFreeformArc)
                Program.microstation.CommandState.StartPrimitive(new StripeCommandFreeformArc(), false);
            else if (StripingMethodAlignment)
            {
                if (alignment == null)
                {
                    Active.InfoMessage("Select an alignment first.");
                    return;
                }
                Program.microstation.CommandState.StartLocate(new StripeCommand(alignment, Properties.Settings.Default.userStartStation, Properties.Settings.Default.userEndStation));
            }
            else
                Program.microstation.CommandState.StartLocate(new StripeCommand());
        }

        private static PavementMarking Slot(int index)
        {
            switch (index)
            {
                case 0: return Program.Stripe00;
                case 1: return Program.Stripe01;
                case 2: return Program.Stripe02;
                case 3: return Program.Stripe03;
                case 4: return Program.Stripe04;
                default: return Program.Stripe05;
            }
        }

        private static double Offset(int index, bool freeForm)
        {
            double offset = 0d;
            for (int i = freeForm ? 1 : 0; i <= index; i++)
                offset += StripeSpacings[i];
            return offset;
        }

        private static string Side(int index) => "stripe0" + index;

        private static string Level(PavementMarking pm) => pm.PavementPayItem.attributes.Layer;

        /// <summary>The stripes along a line or line string, mitred at its vertices.</summary>
        public static void DrawLineElementStripes(LineElement line, int viewIndex, Point3d point, MsdDrawingMode drawMode, int graphicGroup, bool freeForm)
        {
            if (line == null)
                return;
            List<LineElement> lines = ElementUtility.LinesFromLineString(line);
            for (int i = 0; i < 6; i++)
            {
                PavementMarking pm = Slot(i);
                if (pm == null)
                    continue;
                double offset = Offset(i, freeForm);
                List<LineElement> offsetLines = offset == 0d ? lines
                    : lines.Select(l => ElementUtility.CreateLineAtOffset(l, line, point, offset)).ToList();
                ElementUtility.RebuildLinesWithMiter(offsetLines, Level(pm), Side(i), drawMode, graphicGroup);
            }
        }

        /// <summary>The stripes along an arc: arcs about its centre.</summary>
        public static void DrawArcElementStripes(ArcElement arc, int viewIndex, Point3d point, MsdDrawingMode drawMode, int graphicGroup)
        {
            DrawArcStripes(arc, point, drawMode, graphicGroup, false);
        }

        private static void DrawArcStripes(ArcElement arc, Point3d point, MsdDrawingMode drawMode, int graphicGroup, bool freeForm)
        {
            if (arc == null)
                return;
            var collection = new List<Element> { arc };
            for (int i = 0; i < 6; i++)
            {
                PavementMarking pm = Slot(i);
                if (pm == null)
                    continue;
                double offset = Offset(i, freeForm);
                Element stripe = ElementUtility.CreateArcAtOffset(arc, collection, point, offset);
                ElementUtility.AddElementToDrawing(stripe, Level(pm), Side(i), graphicGroup, drawMode);
            }
        }

        /// <summary>The stripes along a chain of lines and arcs, as one complex string each.</summary>
        public static void DrawElementListStripes(List<Element> elements, int viewIndex, Point3d point, MsdDrawingMode drawMode, int graphicGroup)
        {
            if (elements == null || elements.Count == 0)
                return;
            for (int i = 0; i < 6; i++)
            {
                PavementMarking pm = Slot(i);
                if (pm == null)
                    continue;
                double offset = Offset(i, false);
                List<Element> offsetElements = elements.Select(e => ElementUtility.CreateElementAtOffset(e, elements, point, offset)).ToList();
                ElementUtility.RebuildElementsWithMiter(offsetElements, Level(pm), Side(i), drawMode, graphicGroup);
            }
        }

        /// <summary>
        /// A freeform line is stripe 1; the other stripes lie on the side its normal (the line
        /// turned a quarter turn in plan) points to.
        /// </summary>
        public static void DrawFreeform(LineElement routeLine, int viewIndex, MsdDrawingMode drawMode, int graphicGroup)
        {
            if (routeLine == null || routeLine.VerticesCount < 2)
                return;
            LineElement first = ElementUtility.LinesFromLineString(routeLine)[0];
            Point3d uv = ElementUtility.UnitVector(first);
            Point3d side = Program.microstation.Point3dAddScaled(first.StartPoint, ref uv, 1d);
            DrawLineElementStripes(routeLine, viewIndex, side, drawMode, graphicGroup, true);
        }

        /// <summary>A freeform arc is stripe 1; the other stripes lie on the side of the point.</summary>
        public static void DrawFreeform(ArcElement routeArc, int viewIndex, Point3d point, MsdDrawingMode drawMode, int graphicGroup)
        {
            DrawArcStripes(routeArc, point, drawMode, graphicGroup, true);
        }
    }
}
