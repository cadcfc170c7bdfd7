// DrawConnector: connects a placed assembly to a placed post by picking both (declared nowhere in 099; written from
// PlacementGuide.DrawConnectorLine, which draws the connector and restarts this command for the next pair when it
// was started from here).
using System;
using Bentley.Interop.MicroStationDGN;
using Common;
using Element = Bentley.Interop.MicroStationDGN.Element;

namespace BraviLia
{
    internal class DrawConnector : ILocateCommandEvents
    {
        private CellElement AssemblyCell { get; set; }

        public void Accept(Element e, ref Point3d Point, View View)
        {
            try
            {
                if (SignsItemTypeLibrary.IsAssemblyElement(e))
                {
                    AssemblyCell = e.AsCellElement();
                    SignsApp.microstation.ShowPrompt("Select Post");
                    return;
                }
                if (AssemblyCell != null && SignsItemTypeLibrary.IsPostElement(e))
                {
                    string assemblyName = new AssemblyItemType(AssemblyCell).Name;
                    PlacementGuide.DrawConnectorLine(AssemblyCell, e.AsCellElement(), assemblyName, true, AssemblyCell.GraphicGroup);
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        public void LocateFailed()
        {
        }

        public void LocateFilter(Element Element, ref Point3d Point, ref bool Accepted)
        {
            // Only sign cells: the assembly first, then a post.
            Accepted = Element.IsCellElement() && (AssemblyCell == null ? SignsItemTypeLibrary.IsAssemblyElement(Element) : SignsItemTypeLibrary.IsPostElement(Element));
        }

        public void LocateReset()
        {
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }

        public void Start()
        {
            SignsApp.microstation.ShowCommand("Connect Assembly");
            SignsApp.microstation.ShowPrompt("Select Assembly");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }
    }
}
