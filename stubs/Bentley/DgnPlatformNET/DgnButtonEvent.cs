// Stand-in for the host's button event handed to tools (Bentley.DgnPlatformNET.DgnButtonEvent): the point in UORs.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public class DgnButtonEvent
    {
        public DPoint3d Point { get; set; }

        /// <summary>Whether the Control key was held at the button (the stand-in's key-ins hold none).</summary>
        public bool IsControlKey { get; set; }
    }
}
