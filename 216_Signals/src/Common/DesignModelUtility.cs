/*
 * Collects the attachments of the active DGN model that pass a caller's predicate. A private
 * walker skips attachments whose files are missing before the predicate ever sees them.
 */
using System;
using System.Collections.Generic;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

namespace Common
{
    public class DesignModelUtility
    {
        private static void ForEachDgnAttachmentInActiveDgnModel(Action<DgnAttachment> onDgnAttachment)
        {
            var attachments = Session.Instance.GetActiveDgnModel().GetDgnAttachments();
            foreach (DgnModelRef modelRef in attachments)
            {
                DgnAttachment attachment = modelRef.AsDgnAttachment();
                // Missing-file attachments are dropped here, so a predicate that also tests
                // IsMissingFile never receives one.
                if (attachment.IsMissingFile) continue;
                onDgnAttachment(attachment);
            }
        }

        public static List<DgnAttachment> GetFilteredDgnAttachmentsFromActiveDgnModel(Predicate<DgnAttachment> dgnAttachmentFilter)
        {
            List<DgnAttachment> filteredAttachments = new List<DgnAttachment>();
            // The list keeps the model's attachment order and is empty when no attachment passes.
            ForEachDgnAttachmentInActiveDgnModel(attachment => { if (dgnAttachmentFilter(attachment)) filteredAttachments.Add(attachment); });
            return filteredAttachments;
        }
    }
}
