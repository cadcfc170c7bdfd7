// Stand-in for the host session's master-file event (Bentley.MstnPlatformNET.Session.OnMasterFileStart and its
// DgnFileEventHandler): raised each time a design file becomes the active (master) file.
using Bentley.DgnPlatformNET;

namespace Bentley.MstnPlatformNET
{
    public sealed partial class Session
    {
        public delegate void DgnFileEventHandler(DgnFile dgnFile);

        public event DgnFileEventHandler OnMasterFileStart;

        internal void RaiseMasterFileStart(DgnFile dgnFile)
        {
            OnMasterFileStart?.Invoke(dgnFile);
        }
    }
}
