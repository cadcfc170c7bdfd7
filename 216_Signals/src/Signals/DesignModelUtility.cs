/*
 * Walks the DGN attachments of the session's active model and converts each model ref with
 * AsDgnAttachment. It returns, in enumeration order, those attachments for which the caller's
 * predicate returns true. An empty list results when no attachment matches.
 */
using Bentley.DgnPlatformNET;

using Bentley.MstnPlatformNET;



using System;

using System.Collections.Generic;




namespace Signals

{
    public class DesignModelUtility

    {

        private static void ForEachDgnAttachmentInActiveDgnModel(Action<DgnAttachment> onDgnAttachment)

        {

            var attachments = Session.Instance.GetActiveDgnModel().GetDgnAttachments();



            foreach (DgnModelRef dgnAttachment in attachments)

            {

                onDgnAttachment(dgnAttachment.AsDgnAttachment());
            }
        }



        public static List<DgnAttachment> GetFilteredDgnAttachmentsFromActiveDgnModel(Predicate<DgnAttachment> dgnAttachmentFilter)

        {

            var filteredAttachments = new List<DgnAttachment>();



            ForEachDgnAttachmentInActiveDgnModel(attachment => {

                if (dgnAttachmentFilter(attachment))

                    filteredAttachments.Add(attachment);

            });



            return filteredAttachments;

        }

    }

}
