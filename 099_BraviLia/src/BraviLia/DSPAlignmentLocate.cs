// DSPAlignmentLocate: picks the alignment a sign assembly is turned to ("Relative" rotation with no active alignment
// name), then starts DrawSignPanelsAlignment (declared nowhere in 099; written from MainAssembly's call and
// DrawPostAlignmentLocate, its post twin). The picked element's alignment becomes the current one (m_al) and its id
// the one stored with the placed post.
using System;
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Common;
using Element = Bentley.Interop.MicroStationDGN.Element;

namespace BraviLia
{
    internal class DSPAlignmentLocate : ILocateCommandEvents
    {
        public void Accept(Element e, ref Point3d Point, View View)
        {
            try
            {
                long id = e.ID64;
                ElementId elementId = new ElementId(ref id);
                Bentley.DgnPlatformNET.Elements.Element element = SignsApp.GetActiveDgnModel().FindElementById(elementId);
                var alignment = AlignmentUtility.CreateFromElement(element);
                if (alignment == null)
                {
                    Active.InfoMessage("The selected element is not an alignment.");
                    LocateFailed();
                    return;
                }
                PeltelinSigns.m_al = alignment;
                PeltelinSigns.m_alignmentElementID = id;
                StartPlacement();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        protected virtual void StartPlacement()
        {
            SignsApp.microstation.CommandState.StartPrimitive(new DrawSignPanelsAlignment(), false);
        }

        public void LocateFailed()
        {
            SignsApp.microstation.CommandState.StartLocate(this);
        }

        public void LocateFilter(Element Element, ref Point3d Point, ref bool Accepted)
        {
            // Alignments are lines, arcs and complex strings; other elements are not picked.
            Accepted = Element.IsLineElement() || Element.IsArcElement() || Element.IsComplexStringElement();
        }

        public void LocateReset()
        {
            PeltelinSigns.IsPlacementCmd = false;
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }

        public void Start()
        {
            SignsApp.microstation.CommandState.EnableAccuSnap();
            SignsApp.microstation.ShowCommand("Place Sign Assembly");
            SignsApp.microstation.ShowPrompt("Select Alignment");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }
    }
}
