// Stand-in for the host's COM attachment element lookup (Bentley.Interop.MicroStationDGN.Attachment.GetElementByID64):
// the element of that id in the attached model. An extension (internal, as the COM Element it returns) because the
// Attachment interface is public; an attachment is a model reference of the attached model. In the namespace the
// parts that call it import (the COM namespace they name by an alias).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.DgnPlatformNET
{
    internal static class AttachmentElementQueries
    {
        internal static Bentley.Interop.MicroStationDGN.Element GetElementByID64(this Attachment attachment, long ElementId)
        {
            return ((Bentley.Interop.MicroStationDGN.ModelReference)attachment).GetElementByID64(ElementId);
        }
    }
}
