// Stand-in for the host session (Bentley.MstnPlatformNET.Session): the active design file and model.
using Bentley.DgnPlatformNET;
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public sealed class Session
    {
        public static Session Instance { get; } = new Session();

        private Session() { }

        /// <summary>The view the host works in (the stand-in has one).</summary>
        public static Viewport GetActiveViewport()
        {
            return new Viewport();
        }

        /// <summary>Runs a key-in through the host's dispatch.</summary>
        public void Keyin(string keyin)
        {
            HostRuntime.Keyin(keyin);
        }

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
