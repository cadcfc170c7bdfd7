/*
 * Posts a message as an info-priority entry in the MicroStation message center reached through
 * AddInMain.microstation.
 */
using Bentley.Interop.MicroStationDGN;
namespace App
{
    public class Active
    {
        public static void InfoMessage(string message)
        {
            AddInMain.microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
        }
    }
}
