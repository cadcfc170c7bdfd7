/*
 * Wraps calls on the running MicroStation instance held by Program: posting info messages to the
 * message center, and adding elements to the active model, including a marker built from one
 * point.
 */
using Bentley.Interop.MicroStationDGN;
namespace Signals
{
	internal static class Active
	{
		public static void InfoMessage(string message)
		{
			Program.Microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
		}

		/// <summary>
		/// Draws a zero-length line from sp to sp, so the point shows as a dot in the given color
		/// and weight.
		/// </summary>
		public static void PointDebug(int color, int lineweight, Point3d sp)
		{
			LineElement twindowForMicroStation = Program.Microstation.CreateLineElement2(null, ref sp, ref sp);
			twindowForMicroStation.Color = color;
			twindowForMicroStation.LineWeight = lineweight;
			AddElement(twindowForMicroStation);
		}

		public static void AddElement(Element e)
		{
			Program.Microstation.ActiveModelReference.AddElement(e);
			e.Redraw(MsdDrawingMode.msdDrawingModeNormal);
			e.Rewrite();
		}
	}
}
