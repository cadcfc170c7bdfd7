// Stand-in for the host session's OnMasterFileChanging (099_BraviLia closes its panel before the file it shows is
// unloaded): raised with the file about to become the master file, while the old one is still active.
using Bentley.DgnPlatformNET;

namespace Bentley.MstnPlatformNET
{
    public sealed partial class Session
    {
        public event DgnFileEventHandler OnMasterFileChanging;

        internal void RaiseMasterFileChanging(DgnFile dgnFile)
        {
            OnMasterFileChanging?.Invoke(dgnFile);
        }
    }
}
