// Stand-in for the host's COM message centre (Bentley.Interop.MicroStationDGN._MessageCenter, named with its underscore so it stands clear of the host .NET API's MessageCenter): a status message set is
// printed.
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class _MessageCenter
    {
        private string statusMessage = string.Empty;

        internal _MessageCenter() { }

        /// <summary>A message of the priority (printed; an alert box is not shown by the stand-in).</summary>
        public void AddMessage(string Message, string DetailedMessage = "", MsdMessageCenterPriority Priority = MsdMessageCenterPriority.msdMessageCenterPriorityInfo, bool OpenAlertBox = false)
        {
            HostRuntime.Print("[" + Priority.ToString().Replace("msdMessageCenterPriority", "") + "] " + Message + (string.IsNullOrEmpty(DetailedMessage) ? "" : " - " + DetailedMessage));
        }

        /// <summary>A warning in the status bar (printed).</summary>
        public string StatusWarning
        {
            get { return statusWarning; }
            set
            {
                statusWarning = value;
                HostRuntime.Print("[Warning] " + value);
            }
        }

        private string statusWarning = string.Empty;

        public string StatusMessage
        {
            get { return statusMessage; }
            set
            {
                statusMessage = value;
                HostRuntime.Print("[Status] " + value);
            }
        }
    }
}
