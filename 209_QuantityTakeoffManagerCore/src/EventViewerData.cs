/*
 * Pairs a Civil 3D event message type with its text; the message starts empty and is set by the
 * caller.
 */
using Autodesk.AECC.Interop.Land;

namespace QuantityTakeoffManagerCore
{
    public class EventViewerData
    {
        public EventViewerData(AeccEventMessageType messageType)
        {
            Message = "";
            MessageType = messageType;
        }

        public AeccEventMessageType MessageType { get; set; }
        public string Message { get; set; }
    }
}
