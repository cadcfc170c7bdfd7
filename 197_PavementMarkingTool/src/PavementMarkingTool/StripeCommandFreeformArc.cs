/*
 * Runs a three-click command that draws freeform stripes along an arc through a start point, a
 * point on the arc and an end point. Snap lock is saved and forced on in Start and restored in
 * Cleanup. Once two points are clicked, each cursor move previews an arc that ends at the cursor.
 * The third click draws the final arc in normal mode and calls Reset, which drops the arc, clears
 * element data and returns to the default command.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    public class StripeCommandFreeformArc : IPrimitiveCommandEvents
    {
        // graphic group for temp element drawing
        private int GraphicGroup { get; }
            = Program.microstation.UpdateGraphicGroupNumber();

        private bool IsSnapEnabled { get; set; }
        /// <summary>
        /// Set only by data points, so previews reuse the view of the latest click.
        /// </summary>
        private int ViewIndex { get; set; }
        private List<Point3d> Points
            = new List<Point3d>();

        private ArcElement RouteLine { get; set; }

        public void Keyin( string Keyin ) { }

        public void DataPoint( ref Point3d point, View view )
        {
            ViewIndex = view.Index;
            Points.Add( point );

            if ( Points.Count == 1 )
            {
                Program.microstation.ShowPrompt( "Select point on arc" );
            }
            else if ( Points.Count == 2 )
            {
                Program.microstation.ShowPrompt( "Select final point of arc" );
            }
            else if ( Points.Count == 3 )
            {
                // Reset follows at once, so no fourth point is ever collected.
                DrawStripesOnRouteLine(MsdDrawingMode.msdDrawingModeNormal);
                Reset();
            }
        }

        public void Reset()
        {
            RouteLine = null;
            StripeUtility.ClearElementData();
            Program.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
            Program.microstation.ActiveSettings.SnapLockEnabled = IsSnapEnabled;
        }

        public void Dynamics( ref Point3d point, View view, MsdDrawingMode drawMode )
        {
            DrawStripesOnRouteLine( drawMode, point ); 
        }

        public void Start()
        {
            IsSnapEnabled = Program.microstation.ActiveSettings.SnapLockEnabled;
            Program.microstation.ActiveSettings.SnapLockEnabled = true;
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand( "Draw Stripes Freeform Arc" );
            Program.microstation.ShowPrompt( "Select first point of arc" );
            Program.microstation.CommandState.StartDynamics();
        }

        private void DrawStripesOnRouteLine(MsdDrawingMode drawMode, Point3d point = new Point3d() )
        {
            try
            {
                // With one point there is no arc to preview yet.
                if ( Points.Count < 2 )
                {
                    return;
                }

                // While only two points exist, the cursor position serves as the arc's end; after
                // the third click the stored end point is used.
                if ( Points.Count == 2 )
                {
                    RouteLine = Program.microstation.CreateArcElement3( null, Points[0], Points[1], point );
                }
                else
                {
                    RouteLine = Program.microstation.CreateArcElement3(null, Points[0], Points[1], Points[2] );
                }

                // The point on the arc is passed along with the arc on every call.
                StripeUtility.DrawFreeform(RouteLine, ViewIndex, Points[1], drawMode, GraphicGroup);
            }
            catch ( Exception ex )
            {
                Program.LogEx( ex );
            }
        }
    }
}
