using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace PavementMarkingToolsCore.Drawing
{
    /// <summary>
    /// The stripes of the striping panel along a reference curve (Alignment, Element and Points, Draw
    /// Perpendicular): each of the six stripe slots that holds a pay item gets a polyline along the curve between
    /// the points picked (its end set on the pay item's dash pattern), offset to the side of the point picked
    /// (LabelPoint) by its distance from the curve plus the spacings of the rows before it (the panel's distance,
    /// along the curve, is not the offset).
    /// </summary>
    public class DrawStriping
    {
        private readonly Curve curve;
        private readonly string alignmentName;

        public DrawStriping(Curve curve, double distance, Point3d labelPoint, string alignmentName)
        {
            this.curve = curve;
            LabelPoint = labelPoint;
            this.alignmentName = alignmentName ?? string.Empty;
        }

        /// <summary>Where the offset was picked (the label of the stripes goes there).</summary>
        public Point3d LabelPoint { get; }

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

        /// <summary>The spacing typed in a stripe row of the open panel (0 when there is none).</summary>
        private static double RowSpacing(int index) => double.TryParse(StripingPanel.RowSpacing(index), out double value) ? value : 0;

        /// <summary>Draws the stripes; plines[i] becomes the stripe of slot i (left as given for an empty slot).</summary>
        public void AddToDrawing(ref List<Polyline> plines, Point3d startPoint, Point3d endPoint)
        {
            using (Active.Document.LockDocument())
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                // The offset is the picked point's distance from the curve: left of its direction is negative.
                Point3d onCurve = curve.GetClosestPointTo(LabelPoint, false);
                double offset = onCurve.DistanceTo(LabelPoint) * (curve.GetFirstDerivative(onCurve).CrossProduct(LabelPoint - onCurve).Z > 0 ? -1 : 1);
                for (int i = 0; i < 6; i++)
                {
                    if (i > 0) offset += RowSpacing(i);
                    PavementMarking pm = Slot(i);
                    if (pm == null) continue;

                    Polyline along = StripingUtilityDWG.CreatePline(curve, startPoint, endPoint, i, true);
                    Polyline stripe = along;
                    if (offset != 0)
                    {
                        DBObjectCollection offsets = along.GetOffsetCurves(offset);
                        if (offsets.Count > 0 && offsets[0] is Polyline p) stripe = p;
                    }
                    ObjectId id = StripeDrawing.Append(tr, pm, stripe, alignmentName, offset < 0 ? "Left" : "Right");
                    StripingUtilityDWG.AddStripeXrecord(id, pm, alignmentName);
                    if (i < plines.Count) plines[i] = stripe;
                    StripingUtilityDWG.GetPavementMarkings(pm)?.Add(pm);
                }
                tr.Commit();
            }
        }
    }
}
