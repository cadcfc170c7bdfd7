// Stand-in for the host session (Bentley.MstnPlatformNET.Session): the active design file and model.
using Bentley.DgnPlatformNET;
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public sealed class Session
    {
        public static Session Instance { get; } = new Session();

        private Session() { }

        public DgnModel GetActiveDgnModel()
        {
            return HostRuntime.ActiveModel == null ? null : new DgnModel(HostRuntime.ActiveModel);
        }

        public DgnFile GetActiveDgnFile()
        {
            return HostRuntime.ActiveDesign == null ? null : new DgnFile(HostRuntime.ActiveDesign);
        }
    }
}
