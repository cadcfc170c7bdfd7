/*
 * Posts non-empty text to MicroStation's message center at the given priority, silently ignoring
 * null or empty text.
 */
using System;
using Bentley.Interop.MicroStationDGN;

namespace KeyMapPdf
{
    public static class DMCommon
    {
        public static void MessageCenterMsg(string msg, MsdMessageCenterPriority pr)
        {
            if(String.IsNullOrEmpty(msg))
            {
                return;
            }
            // A new ApplicationClass is created on every call.
            Application msApp = new ApplicationClass();
            msApp.MessageCenter.AddMessage(msg, null, pr, false);
        }
    }
}
