/*
 * Three locate command handlers let the user pick a line, arc or complex string and then act on
 * the picked element. Each handler's Start sets the pick criteria and prompts, MicroStation calls
 * Accept with the picked element, and Accept starts a new locate with a fresh instance of the same
 * class so the user can keep picking. AssocConduitAlignment and AssociateAlignment pass the
 * element to an item-type helper's AttachAlignment and report a false result. SelectAlignmentCOM
 * resolves the element in the active model or a reference attachment, builds an alignment from it
 * and stores the alignment's name in the user settings.
 */
using System;
using Bentley.Interop.MicroStationDGN;
using Common;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.SDK.Edit;

namespace PlaceBlockGroup
{
    internal class AssocConduitAlignment : ILocateCommandEvents
    {
        /// <summary>
        /// Passes the picked element to the conduit item-type helper; a false result from
        /// AttachAlignment only produces an info message and does not stop the command.
        /// </summary>
        public void Accept(Element element, ref Point3d point, View view)
        {
            ConduitPayItemItemTypes payItemTypes = new ConduitPayItemItemTypes();
            bool success = payItemTypes.AttachAlignment(element);
            if (!success)
            {
                Active.InfoMessage("Not a conduit element.");
            }
            // Locate restarts whether or not the attach succeeded, so the command repeats until
            // the user ends it.
            Program.microstation.CommandState.StartLocate(new AssocConduitAlignment());
        }

        public void LocateFailed()
        {
        }

        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            // Every candidate is accepted here, so the element types set in Start are the only
            // filter.
            Accepted = true;
        }

        public void LocateReset()
        {
        }

        public void Cleanup()
        {
        }

        public void Start()
        {
            LocateCriteria criteria = Program.microstation.CommandState.CreateLocateCriteria(false);

            // Only lines, arcs and complex strings can be picked; other element types never reach
            // Accept.
            criteria.IncludeType(MsdElementType.MsdElementTypeLine);
            criteria.IncludeType(MsdElementType.MsdElementTypeArc);
            criteria.IncludeType(MsdElementType.MsdElementTypeComplexString);

            Program.microstation.CommandState.SetLocateCriteria(criteria);
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Assoc Alignment");
            Program.microstation.ShowPrompt("Select Element");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }
    }

    /// <summary>
    /// Follows the same flow as AssocConduitAlignment but uses PayItemItemTypes and reports a
    /// non-traffic element; it shows the same "Assoc Alignment" command name.
    /// </summary>
    internal class AssociateAlignment : ILocateCommandEvents
    {
        public void Accept(Element element, ref Point3d point, View view)
        {
            PayItemItemTypes payItemTypes = new PayItemItemTypes();
            bool success = payItemTypes.AttachAlignment(element);
            if (!success)
            {
                Active.InfoMessage("Not a traffic element.");
            }
            Program.microstation.CommandState.StartLocate(new AssociateAlignment());
        }

        public void LocateFailed()
        {
        }

        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            Accepted = true;
        }

        public void LocateReset()
        {
        }

        public void Cleanup()
        {
        }

        public void Start()
        {
            LocateCriteria criteria = Program.microstation.CommandState.CreateLocateCriteria(false);

            criteria.IncludeType(MsdElementType.MsdElementTypeLine);
            criteria.IncludeType(MsdElementType.MsdElementTypeArc);
            criteria.IncludeType(MsdElementType.MsdElementTypeComplexString);

            Program.microstation.CommandState.SetLocateCriteria(criteria);
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Assoc Alignment");
            Program.microstation.ShowPrompt("Select Element");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }
    }
    internal class SelectAlignmentCOM : ILocateCommandEvents
    {
        /// <summary>
        /// Skips attachments whose file is missing, so the search in Accept only asks models of
        /// attachments whose file is present.
        /// </summary>
        private static bool DgnAttachmentFilter(Bentley.DgnPlatformNET.DgnAttachment attachment)
        {
            return (attachment.IsMissingFile == false);
        }

        public void Accept(Element element, ref Point3d point, Bentley.Interop.MicroStationDGN.View view)
        {
            try
            {
                // Converts the interop element's 64-bit ID into a DgnPlatformNET ElementId so the
                // element can be looked up in the active model first.
                long elementId = element.ID64;
                Bentley.DgnPlatformNET.ElementId id = new Bentley.DgnPlatformNET.ElementId(ref elementId);
                Bentley.DgnPlatformNET.Elements.Element foundElement = Program.ActiveDgnModel.FindElementById(id);
                if (foundElement == null)
                {
                    // check the loaded reference attachments for the element
                    foreach (Bentley.DgnPlatformNET.DgnAttachment attachment in DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter))
                    {
                        // The first attachment whose model holds the ID wins, and the search stops
                        // there.
                        foundElement = attachment.GetDgnModel().FindElementById(id);
                        if (foundElement != null)
                            break;
                    }
                    // If the ID is found nowhere, the method logs, shows a message and returns
                    // without restarting locate, which ends the command.
                    if (foundElement == null)
                    {
                        string message = "Unable to locate the alignment. Halting Place Panel command.";
                        Program.Log(message);
                        Active.InfoMessage(message);
                        return;
                    }
                }

                ConsensusConnectionEdit activeConsensusConnectionEdit = ConsensusConnectionEdit.GetActive();
                // When the found element has a parent, the alignment is built from the parent
                // instead of the element itself.
                Alignment cifAlignment = foundElement.ParentElement == null ?
                    Alignment.CreateFromElement(activeConsensusConnectionEdit, foundElement) :
                    Alignment.CreateFromElement(activeConsensusConnectionEdit, foundElement.ParentElement);
                // A null alignment also returns without restarting locate and without any message.
                if (cifAlignment == null)
                    return;

                // The alignment name is kept in the shared user settings, where the rest of the
                // program can read it.
                Properties.Settings.Default.userSelectedAlignment = AlignmentUtility.GetAlignmentName(cifAlignment);
                Program.microstation.CommandState.StartLocate(new SelectAlignmentCOM());
            }
            catch (Exception exception)
            {
                // Any exception is logged, and locate is not restarted after it.
                Program.LogEx(exception);
            }
        }

        public void LocateFailed()
        {
        }

        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            Accepted = true;
        }

        public void LocateReset()
        {
        }

        public void Cleanup()
        {
        }

        public void Start()
        {
			LocateCriteria criteria = Program.microstation.CommandState.CreateLocateCriteria(false);

            criteria.IncludeType(MsdElementType.MsdElementTypeLine);
            criteria.IncludeType(MsdElementType.MsdElementTypeArc);
            criteria.IncludeType(MsdElementType.MsdElementTypeComplexString);

            Program.microstation.CommandState.SetLocateCriteria(criteria);
            Program.microstation.CommandState.EnableAccuSnap();
            // This command name is the only visible difference in Start from the two
            // alignment-association handlers.
            Program.microstation.ShowCommand("Set Alignment");
            Program.microstation.ShowPrompt("Select Element");
        }

        public void Dynamics(ref Point3d Point, View View, Bentley.Interop.MicroStationDGN.MsdDrawingMode DrawMode)
        {
        }
    }
}
