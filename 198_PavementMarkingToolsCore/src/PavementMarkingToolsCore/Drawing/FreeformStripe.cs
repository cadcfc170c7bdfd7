using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace PavementMarkingToolsCore.Drawing
{
    /// <summary>
    /// The Freeform striping method: the user picks the stripe's points one after another (Enter ends) and each
    /// stripe slot that holds a pay item gets a polyline through them.
    /// </summary>
    public static class FreeformStripe
    {
        public static void RunFreeformStripeJig()
        {
            Editor ed = Active.Editor;
            PromptPointResult first = ed.GetPoint(new PromptPointOptions("\nStart point of the stripe: "));
            if (first.Status != PromptStatus.OK) return;
            Point3dCollection points = new Point3dCollection { first.Value };
            while (true)
            {
                PromptPointOptions next = new PromptPointOptions("\nNext point (Enter to finish): ") { AllowNone = true, UseBasePoint = true, BasePoint = points[points.Count - 1] };
                PromptPointResult res = ed.GetPoint(next);
                if (res.Status != PromptStatus.OK) break;
                points.Add(res.Value);
            }
            if (points.Count < 2) return;

            PavementMarking[] slots = { Program.Stripe00, Program.Stripe01, Program.Stripe02, Program.Stripe03, Program.Stripe04, Program.Stripe05 };
            using (Active.Document.LockDocument())
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                foreach (PavementMarking pm in slots)
                {
                    if (pm == null) continue;
                    Polyline stripe = new Polyline();
                    foreach (Point3d p in points) stripe.AddVertexAt(stripe.NumberOfVertices, new Point2d(p.X, p.Y), 0, 0, 0);
                    ObjectId id = StripeDrawing.Append(tr, pm, stripe, string.Empty, string.Empty);
                    StripingUtilityDWG.AddStripeXrecord(id, pm, string.Empty);
                }
                tr.Commit();
            }
        }
    }
}
