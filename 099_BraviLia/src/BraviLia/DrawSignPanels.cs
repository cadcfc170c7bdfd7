// DrawSignPanels: the sign placement command at a typed ("Absolute") angle, started by MainAssembly's Sign placement
// (declared nowhere in 099; written from its call and PlacementGuide.DrawSignPanel, which draws and places the
// assembly cell at the cursor).
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal class DrawSignPanels : IPrimitiveCommandEvents
    {
        public void Start()
        {
            // The assembly cell is built once from the current assembly; every dynamic frame and the
            // data point work on copies of it.
            PlacementGuide.AssemblyCell = new BuildSignCells().BuildAssemblyCell(PeltelinSigns.CurAssembly);
            if (PlacementGuide.AssemblyCell == null)
            {
                Active.InfoMessage("Sign assembly cells could not be built. Check the panel cell folder.");
                PeltelinSigns.IsPlacementCmd = false;
                SignsApp.microstation.CommandState.StartDefaultCommand();
                return;
            }
            SignsApp.microstation.ShowCommand("Place Sign Assembly");
            SignsApp.microstation.ShowPrompt("Enter Data Point");
            SignsApp.microstation.CommandState.StartDynamics();
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            Place(ref Point, View);
            PeltelinSigns.IsPlacementCmd = false;
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        protected virtual void Place(ref Point3d Point, View View)
        {
            PlacementGuide.DrawSignPanel(ref Point, View, MsdDrawingMode.Normal, SignsApp.microstation);
        }

        public virtual void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            PlacementGuide.DrawSignPanel(ref Point, View, DrawMode, SignsApp.microstation);
        }

        public void Keyin(string Keyin)
        {
        }

        public void Reset()
        {
            PeltelinSigns.IsPlacementCmd = false;
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }
    }
}
