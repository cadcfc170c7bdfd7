/*
 * Lets the user pick an alignment element and stores its name in the user settings. Start clears
 * the stripe element data and both separation lines before locating. Accept looks up the picked
 * element by its 64-bit id in the active model. If it is not found there, it tries each reference
 * attachment whose file is present, stopping at the first match. It then builds an alignment from
 * that element, saves the alignment name and restarts this same command. Any exception during
 * Accept is logged, not thrown.
 */
using System;
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    internal class SelectAlignment : ILocateCommandEvents
    {
        #region Properties

        /// <summary>
        /// Skips attachments whose file is missing, so no lookup is made in them.
        /// </summary>
        private static bool DgnAttachmentFilter(DgnAttachment attachment)
        {
            return !attachment.IsMissingFile;
        }

        #endregion

        #region Methods

        public void Accept(Element element, ref Point3d point, View view)
        {
            try
            {
                var iid = element.ID64;
                var eid = new ElementId(ref iid);
                // A picked element may come from a reference attachment, so a miss in the active
                // model is not yet a failure.
                var bel = Program.ActiveDgnModel.FindElementById(eid);
                if (null == bel)
                {
                    var dgnAttachments = Common.DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
                    foreach (var dgnAttachment in dgnAttachments)
                    {
                        bel = dgnAttachment.GetDgnModel().FindElementById(eid);
                        if (null != bel)
                        {
                            break;
                        }
                    }
                    if (null == bel)
                    {
                        var msg = "Unable to locate the alignment. Halting Place Panel command.";
                        Program.Log(msg);
                        Active.InfoMessage(msg);
                        return;
                    }
                }

                // If no alignment can be built from the element, the command stops without saving
                // a name or restarting.
                var alignment = Common.AlignmentUtility.CreateFromElement(bel);
                if (alignment is null)
                {
                    return;
                }

                PavementMarkingTool.Properties.Settings.Default.userAlignmentName = Common.AlignmentUtility.GetAlignmentName(alignment);

                // Restarting with a new instance runs Start again, so the stripe data is cleared
                // after every pick.
                Program.microstation.CommandState.StartLocate(new SelectAlignment());
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }

        }

        public void LocateFailed()
        {
        }

        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            // Every candidate is accepted; the filtering is done only by the element types set in
            // Start.
            Accepted = true;
        }
        public void LocateReset()
        {
        }

        public void Cleanup() { }

        public void Start()
        {
            StripeUtility.ClearElementData();
            Program.fdotpmt.separation_firstline = null;
            Program.fdotpmt.separation_secondline = null;

            var WantClassifications = false;
            var criteria = Program.microstation.CommandState.CreateLocateCriteria(WantClassifications);
            criteria.IncludeType(MsdElementType.msdElementTypeLine);
            criteria.IncludeType(MsdElementType.msdElementTypeArc);
            criteria.IncludeType(MsdElementType.msdElementTypeComplexString);
            Program.microstation.CommandState.SetLocateCriteria(criteria);
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Set Alignment");
            Program.microstation.ShowPrompt("Select Element");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }

        #endregion
    }
}
