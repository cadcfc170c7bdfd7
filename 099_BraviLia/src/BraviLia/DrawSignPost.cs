// DrawSignPost: the post placement command at a typed ("Absolute") angle, started by MainAssembly's Post placement
// (declared nowhere in 099; written from its call and PlacementGuide.DrawSignPosts, which draws and places the
// post cell at the cursor and connects it to the assembly just placed).
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    internal class DrawSignPost : IPrimitiveCommandEvents
    {
        public void Start()
        {
            SignsApp.microstation.ShowCommand("Place Sign Post");
            SignsApp.microstation.ShowPrompt("Enter Data Point");
            SignsApp.microstation.CommandState.StartDynamics();
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            Place(ref Point, View, MsdDrawingMode.Normal);
            // The post ends the assembly's placement: the next post starts from a new assembly.
            SignsApp.Assembly2ConnectCell = null;
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        protected virtual void Place(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            PlacementGuide.DrawSignPosts(ref Point, View, DrawMode, SignsApp.microstation);
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            Place(ref Point, View, DrawMode);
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
