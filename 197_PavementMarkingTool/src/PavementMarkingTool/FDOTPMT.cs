/*
 * Holds, as settable properties, the two elements picked for a separation and the element kind of
 * each. It also has a static predicate that accepts a reference attachment only when its file is
 * present.
 */
using Bentley.Interop.MicroStationDGN;
using Application = Bentley.Interop.MicroStationDGN.Application;
using Point3d = Bentley.Interop.MicroStationDGN.Point3d;
using System.Windows;
using Bentley.DgnPlatformNET;

using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;

namespace PavementMarkingTool
{
    internal class FDOTPMT
    {
        /// <summary>
        /// Returns false only for attachments whose referenced file is missing, so it can be used
        /// to keep only loaded attachments.
        /// </summary>
        static bool DgnAttachmentFilter(DgnAttachment attachment)
        {
            return !attachment.IsMissingFile;
        }

        public mainuserform.ElementType firstelementtype { get; set; }
        public mainuserform.ElementType secondelementtype { get; set; }

        public Element separation_firstline { get; set; }
        public Element separation_secondline { get; set; }
    }
}
