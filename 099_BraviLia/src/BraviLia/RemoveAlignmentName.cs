/*
 * Locate command that clears the alignment value from a picked sign post or assembly cell.
 * MicroStation calls Start, runs each candidate through LocateFilter, and on acceptance calls
 * Accept, which finds the same element through the DgnPlatformNET API and blanks its alignment; a
 * failed locate restarts the locate so the command stays active.
 */
using Bentley.Interop.MicroStationDGN;
using Bentley.DgnPlatformNET;
using Common;
using System;
using Element = Bentley.Interop.MicroStationDGN.Element;

namespace BraviLia
{
    internal class RemoveAlignmentName : ILocateCommandEvents
    {
        public void Accept(Element e, ref Point3d Point, View View)
        {
            try
            {
                long id = e.ID64;
                // The interop 64-bit ID is wrapped so the same element can be looked up in the
                // active model through the DgnPlatformNET API.
                ElementId id1 = new ElementId(ref id);

                DgnModel acm = SignsApp.GetActiveDgnModel();
                Bentley.DgnPlatformNET.Elements.Element elem = acm.FindElementById(id1);
                SignsApp.microstation.MessageCenter.AddMessage("Remove Alignment Name ", "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
                // The post item type is tried first, and the assembly item type only when the
                // element is not a valid post, so an element carrying both keeps its assembly
                // alignment.
                PostItemType itemType = new PostItemType(elem);
                if (itemType.IsValid)
                {
                    SignsApp.microstation.MessageCenter.AddMessage("Remove Alignment Name From Post ", "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
                    itemType.Alignment = string.Empty;
                }
                else
                {
                    AssemblyItemType assemblyItemType = new AssemblyItemType(elem);
                    if (assemblyItemType.IsValid)
                        assemblyItemType.Alignment = string.Empty;
                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged and not rethrown, so a failed pick does not end the
                // command.
                LogUtility.LogEx(ex);
            }
        }

        public void LocateFailed()
        {
            SignsApp.microstation.CommandState.StartLocate((ILocateCommandEvents)this);
        }

        public void LocateFilter(Element Element, ref Point3d Point, ref bool Accepted)
        {
            // Only cell elements are marked accepted; for any other element Accepted is left as it
            // was passed in.
            if (!Element.IsCellElement())
                return;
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
            SignsApp.microstation.ShowCommand("Convert Free");
            SignsApp.microstation.ShowPrompt("Select Panel/Post");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }
    }
}
