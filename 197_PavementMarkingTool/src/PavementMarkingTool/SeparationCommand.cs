/*
 * Runs a two-element locate for separation stripes, keeping its picks in the shared
 * Program.fdotpmt fields. Start clears those fields and limits locating to lines, arcs and complex
 * strings. LocateFilter uses ElementCount to track progress: it stores and highlights the first
 * element but rejects it so locating continues, then stores and accepts a different second
 * element, recording each one's element kind. Accept then unhighlights both, starts the
 * SeparationPlacement primitive and resets the count.
 */
using System;
using Bentley.Interop.MicroStationDGN;
using Common;

namespace PavementMarkingTool
{
    /// <summary>
    ///     ILocateCommandEvents are a simple way of pausing a command
    ///     while waiting for user input. The command locates the first
    ///     element and then allows the second element to be selected.
    /// </summary>
    internal class SeparationCommand : ILocateCommandEvents
    {
        /// <summary>
        /// Picks made so far: 0 before the first element, 1 while waiting for the second, and 2
        /// once both are stored.
        /// </summary>
        int ElementCount { get; set; } = 0;
        public void Accept(Element e, ref Point3d Point, View View)
        {

            // Placement starts only when both shared elements are set; in either case the count
            // returns to zero for a fresh pair.
            if (Program.fdotpmt.separation_firstline != null && Program.fdotpmt.separation_secondline != null)
            {
                Program.fdotpmt.separation_firstline.IsHighlighted = false;
                Program.fdotpmt.separation_secondline.IsHighlighted = false;
                SeparationPlacement command = new SeparationPlacement();
                Program.microstation.CommandState.StartPrimitive((IPrimitiveCommandEvents)command, false);
            }
            ElementCount = 0;
        }

        public void LocateFailed()
        {
            // Do nothing
        }

        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            // An element of another kind only raises a warning and leaves the count at 0, so the
            // first pick is tried again.
            if (ElementCount == 0)
            {
                // Store the first *Line, *Arc, or ComplexString
                if (e.IsLineElement())
                {
                    Program.fdotpmt.firstelementtype = mainuserform.ElementType.line;
                }
                else if (e.IsArcElement())
                {
                    Program.fdotpmt.firstelementtype = mainuserform.ElementType.arc;
                }
                else if (e.Type == MsdElementType.msdElementTypeComplexString)
                {
                    Program.fdotpmt.firstelementtype = mainuserform.ElementType.linecomplex;
                }
                else if (e.IsComplexStringElement())
                {
                    Program.fdotpmt.firstelementtype = mainuserform.ElementType.linestring;
                }
                else
                {
                    Program.microstation.MessageCenter.AddMessage("Select a line, arc, or complex elememt. ", "", MsdMessageCenterPriority.msdMessageCenterPriorityWarning, true);
                    return;
                }

                // Continue accepting lines until a second one is found
                ElementCount = 1;
                Program.fdotpmt.separation_firstline = e;
                e.IsHighlighted = true;
                // Rejecting the first element keeps the locate running so a second element can be
                // picked, while the first stays stored and highlighted.
                Accepted = false;
                Program.microstation.ShowPrompt("Select Second Element");
            }
            else
            {
                // Comparing ID64 stops an element being paired with itself; clicking the first
                // line twice leaves the count at 1 and shows a warning.
                if (e.ID64 == Program.fdotpmt.separation_firstline.ID64)
                {
                    // Don't accept the same element
                    Program.microstation.MessageCenter.AddMessage("First and second element must be different. Start over or select a second element.", "", MsdMessageCenterPriority.msdMessageCenterPriorityWarning, false);
                    Accepted = false;
                    return;
                }

                if (e.IsLineElement())
                {
                    Program.fdotpmt.secondelementtype = mainuserform.ElementType.line;
                }
                else if (e.IsArcElement())
                {
                    Program.fdotpmt.secondelementtype = mainuserform.ElementType.arc;
                }
                else if (e.Type == MsdElementType.msdElementTypeComplexString)
                {
                    Program.fdotpmt.secondelementtype = mainuserform.ElementType.linecomplex;
                }
                else if (e.IsComplexStringElement())
                {
                    Program.fdotpmt.secondelementtype = mainuserform.ElementType.linestring;
                }
                else
                {
                    Program.microstation.MessageCenter.AddMessage("Select a line, arc, or complex elememt. ", "", MsdMessageCenterPriority.msdMessageCenterPriorityWarning, true);
                    return;
                }

                // This is the second element.
                Program.fdotpmt.separation_secondline = e;
                ElementCount = 2;
                e.IsHighlighted = true;
                // Accepting the second element passes it on to Accept, which begins placement.
                Accepted = true;
            }
        }

        public void LocateReset()
        {
        }

        public void Cleanup()
        {
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {

        }

        public void Start()
        {
            // The shared fields are cleared first because Accept tests them for null, and elements
            // left from an earlier run would otherwise be paired again.
            ElementCount = 0;
            Program.fdotpmt.separation_firstline = null;
            Program.fdotpmt.separation_secondline = null;
            // Only lines, arcs and complex strings are offered to the locate, matching the kinds
            // LocateFilter records.
            LocateCriteria routine = Program.microstation.CommandState.CreateLocateCriteria(false);
            routine.IncludeType(MsdElementType.msdElementTypeLine);
            routine.IncludeType(MsdElementType.msdElementTypeArc);
            routine.IncludeType(MsdElementType.msdElementTypeComplexString);
            Program.microstation.CommandState.SetLocateCriteria(routine);
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Separation Stripes");
            Program.microstation.ShowPrompt("Select First Element");
        }
    }
}
