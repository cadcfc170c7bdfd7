using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    /// <summary>
    /// The two-pick striping tools' common steps (StripeLinePlacement, StripeComplexStringPlacement): the first pick is
    /// kept, the span to the point shown in dynamics and stripes placed at the second pick.
    /// </summary>
    public abstract class StripeSpanPlacement : IPrimitiveCommandEvents
    {
        protected Point3d FirstPoint { get; private set; }
        private bool FirstPointEntered { get; set; }

        protected int GraphicGroup { get; }
            = Program.microstation.UpdateGraphicGroupNumber();

        public void Keyin( string Keyin ) { }

        public void DataPoint( ref Point3d point, View view )
        {
            if ( !FirstPointEntered )
            {
                FirstPoint = point;
                FirstPointEntered = true;
                Program.microstation.ShowPrompt( "Select Second Point" );
                return;
            }

            Draw( ref point, view, MsdDrawingMode.msdDrawingModeNormal );
            Program.microstation.CommandState.StartDefaultCommand();
        }

        public void Reset()
        {
            StripeUtility.ClearElementData();
            Program.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup() { }

        public void Dynamics( ref Point3d point, View view, MsdDrawingMode drawMode )
        {
            Draw( ref point, view, drawMode );
        }

        public void Start()
        {
            FirstPointEntered = false;
            Program.microstation.ShowCommand( "Draw Stripes" );
            Program.microstation.ShowPrompt( "Select First Point" );
            Program.microstation.CommandState.StartDynamics();
        }

        private void Draw( ref Point3d point, View view, MsdDrawingMode drawMode )
        {
            if ( !FirstPointEntered || Program.microstation.Point3dEqual( FirstPoint, ref point ) )
            {
                return;
            }
            DrawSpan( point, view, drawMode );
        }

        /// <summary>Draws the stripes of the span from the first pick to the point.</summary>
        protected abstract void DrawSpan( Point3d point, View view, MsdDrawingMode drawMode );
    }
}
