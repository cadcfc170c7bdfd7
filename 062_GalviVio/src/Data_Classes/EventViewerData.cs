/*
 * Pairs message text with an AeccEventMessageType severity. The loader queues these to report pay
 * item ids that are missing from AECMERGE.xml.
 */
using Autodesk.AECC.Interop.Land;

namespace GalviVio.Data_Classes {
    public class EventViewerData {
        public EventViewerData(AeccEventMessageType messageType) {
            this.Message = "";
            this.MessageType = messageType;
        }
        public AeccEventMessageType MessageType { get; set; }
        public string Message { get; set; }
    }
}
