/*
 * Collects the active model's DGN attachments whose files are present and that pass a
 * caller-supplied predicate. The private iterator skips attachments with missing files before any
 * callback runs, so the filter never sees them.
 */
using Dralelin;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using System;
using System.Collections.Generic;

namespace BraviLia
{
    public class DesignModelUtility
    {
        private static void ForEachDgnAttachmentInActiveDgnModel(Action<DgnAttachment> onDgnAttachment)
        {
            foreach (var dgnAttachment in SignsApp.GetActiveDgnModel().GetDgnAttachments())
            {
                if (!dgnAttachment.AsDgnAttachment().IsMissingFile)
                {
                    onDgnAttachment(dgnAttachment.AsDgnAttachment());
                }
            }
        }

        /// <summary>
        /// Returns a new list in attachment order, empty when nothing matches.
        /// </summary>
        public static List<DgnAttachment> GetFilteredDgnAttachmentsFromActiveDgnModel(Predicate<DgnAttachment> dgnAttachmentFilter)
        {
            List<DgnAttachment> filteredAttachments = new List<DgnAttachment>();

            ForEachDgnAttachmentInActiveDgnModel(attachment =>
            {
                if (dgnAttachmentFilter(attachment))
                {
                    filteredAttachments.Add(attachment);
                }
            });

            return filteredAttachments;
        }
    }
}
