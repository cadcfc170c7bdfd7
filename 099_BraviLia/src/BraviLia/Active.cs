// The add-in's message helper (declared nowhere in 099; its callers name Active.InfoMessage): an information message
// in the host's message center, as 202's Active gives it on this host.
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal static class Active
    {
        public static void InfoMessage(string message)
        {
            SignsApp.microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
        }
    }
}
