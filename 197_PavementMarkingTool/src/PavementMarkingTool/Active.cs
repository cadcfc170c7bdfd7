/*
 * Helpers for the MicroStation session held in Program.microstation: one posts an info-level
 * message to the message center, and the others add elements to the active model, including a
 * zero-length line that marks a single point for debugging.
 */
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    internal static class Active
    {
        public static void InfoMessage(string message)
        {
            Program.microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
        }

        public static void PointDebug(int color, int lineweight, Point3d sp)
        {
            Application app = Program.microstation;

            Point3d startPoint = sp;
            Point3d endPoint = sp;

            // Start and end are the same point, so the line has zero length and shows only as a
            // dot at sp in the given color and weight.
            LineElement ln = app.CreateLineElement2(null, ref startPoint, ref endPoint);
            ln.Color = color;
            ln.LineWeight = lineweight;

            AddElement(ln);
        }

        public static void AddElement(Element e)
        {
            Application app = Program.microstation;
            app.ActiveModelReference.AddElement(e);
            e.Redraw();
            e.Rewrite();
        }
    }
}
