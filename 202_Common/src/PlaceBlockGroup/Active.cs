/*
 * Static helpers that send messages and debug marks into the running MicroStation session held by
 * Program.microstation. PointDebug builds a styled line and passes it to AddElement, which adds,
 * redraws and rewrites it in the active model. PWErrorMessages reads the pwbridge error text and
 * reports it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Bentley.Interop.MicroStationDGN;
using Common;

namespace PlaceBlockGroup
{
    internal static class Active
    {
        public static void InfoMessage(string message)
        {
            Program.microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
        }
        public static void PointDebug(int color, int lineweight, Point3d sp)
        {
            // Giving sp as both start and end makes a zero-length line that marks the single
            // point.
            LineElement ln = Program.microstation.CreateLineElement2(null, ref sp, ref sp);
            ln.Color = color;
            ln.LineWeight = lineweight;
            AddElement(ln);
        }
        public static void AddElement(Element e)
        {
            Program.microstation.ActiveModelReference.AddElement(e);
            e.Redraw(MsdDrawingMode.msdDrawingModeNormal);
            e.Rewrite();
        }

 
        public static void PWErrorMessages(string msgFrom="")
        {
            string pwErrorInfo = pwbridge.net.PwBridge.ErrorMessage();
            Console.WriteLine("::::[" + msgFrom + "] pwErrorInfo " + pwErrorInfo + " []::::");
            LogUtility.Log("::::[" + msgFrom + "] pwErrorInfo " + pwErrorInfo + " []::::");
            // The same tagged text goes to the console, the log and the MicroStation message
            // center.
            Active.InfoMessage("::::[" + msgFrom + "] pwErrorInfo " + pwErrorInfo + " []::::");
        }
     
    }
}
