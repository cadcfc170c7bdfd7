// Stand-in for Autodesk.AECC.Interop.Land.AeccDatabase (Civil COM interop): the civil side of the active drawing.
// AddEvent posts a message to the event viewer, which the stand-in prints on the host console and keeps in Events.
using System.Collections.Generic;

namespace Autodesk.AECC.Interop.Land
{
    public class AeccDatabase
    {
        /// <summary>Every message posted in this process, oldest first: kind, source, text.</summary>
        public static List<(AeccEventMessageType Type, string Source, string Message)> Events { get; } =
            new List<(AeccEventMessageType, string, string)>();

        public void AddEvent(AeccEventMessageType type, string source, string message)
        {
            Events.Add((type, source, message));
            AutodeskHost.HostConsole.Out.WriteLine("[" + type + "] " + source + ": " + message);
        }
    }
}
