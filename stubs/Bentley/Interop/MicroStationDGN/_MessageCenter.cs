// Stand-in for the host's COM message centre (Bentley.Interop.MicroStationDGN._MessageCenter, named with its underscore so it stands clear of the host .NET API's MessageCenter): a status message set is
// printed.
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class _MessageCenter
    {
        private string statusMessage = string.Empty;

        internal _MessageCenter() { }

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
