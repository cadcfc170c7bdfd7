/*
 * Static helpers that post informational or warning text to the host's message center and mark a
 * point in the active model for debugging.
 */
using Bentley.Interop;
using Bentley.Interop.MicroStationDGN;

namespace DalvoLor
{
    public class Active
    {
        public static void InfoMessage(string message)
        {
            Program.microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.Info, false);
        }
        public static void AlertMessage(string message)
        {
            Program.microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.Warning, false);
        }
        public static void PointDebug(int color, int lineweight, Point3d sp)
        {
            // Start and end are the same point, so the debug marker is a zero-length line whose
            // color and weight make it visible.
            LineElement el = Program.microstation.CreateLineElement2(null, ref sp, ref sp);
            el.Color = color;
            el.LineWeight = lineweight;
            Program.microstation.ActiveModelReference.AddElement(el);
            el.Redraw(MsdDrawingMode.Normal);
            el.Rewrite();
        }
    }

}
