/*
 * Runs an interactive command that builds a polyline from successive data points and draws
 * freeform stripes along it. Start saves the snap lock setting, turns snap lock and AccuSnap on
 * and starts dynamics, and Cleanup puts the saved value back. Each data point appends a vertex,
 * and each cursor move previews stripes on the vertices plus the cursor. Reset draws the final
 * stripes on the clicked vertices only, clears element data and ends the command.
 */
using System;
using Bentley.Interop.MicroStationDGN;
using System.Collections.Generic;
using Bentley.MstnPlatformNET;

namespace PavementMarkingTool
{
    // adding freeform stripe
    public class StripeCommandFreeform : IPrimitiveCommandEvents
    {
        // graphic group for temp element drawing
        private int GraphicGroup { get; }
            = Program.microstation.UpdateGraphicGroupNumber();

        /// <summary>
        /// Taken from the latest data point or cursor move and used for every stripe drawing.
        /// </summary>
        private int ViewIndex { get; set; }
        private bool IsSnapEnabled { get; set; }
        private List<Point3d> Points
            = new List<Point3d>();

        private LineElement RouteLine { get; set; }

        public void Keyin( string Keyin ) { }

        public void DataPoint( ref Point3d point, View view )
        {
            ViewIndex = view.Index;

            Points.Add( point );
            if ( Points.Count > 0 )
            {
                // Setting RouteLine here marks that at least one point was clicked, which is what
                // lets Reset draw the final stripes.
                RouteLine = Program.microstation.CreateLineElement1( 
                    null, new List<Point3d>( Points ) { point }.ToArray() );                    
                Program.microstation.ShowPrompt( "Select Next Point" );
            }
        }

        public void Reset()
        {          
            // With no clicked point, Reset only clears data and ends the command.
            if ( RouteLine != null )
            {
                DrawStripesOnRouteLine(MsdDrawingMode.msdDrawingModeNormal); 
            }
            StripeUtility.ClearElementData();
            Program.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
            Program.microstation.ActiveSettings.SnapLockEnabled = IsSnapEnabled;
        }

        public void Dynamics( ref Point3d point, View view, MsdDrawingMode drawMode )
        {
            ViewIndex = view.Index;
            DrawStripesOnRouteLine( drawMode, point ); 
        }

        public void Start()
        {
            IsSnapEnabled = Program.microstation.ActiveSettings.SnapLockEnabled;
            Program.microstation.ActiveSettings.SnapLockEnabled = true;
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand( "Draw Stripes Freeform Line" );
            Program.microstation.ShowPrompt( "Select First Point" );
            Program.microstation.CommandState.StartDynamics();
        }

        /// <summary>
        /// The point parameter matters only in preview modes; the normal-mode call from Reset
        /// leaves it at its default, and it is not added to the vertices.
        /// </summary>
        private void DrawStripesOnRouteLine(MsdDrawingMode drawMode, Point3d point = new Point3d() )
        {
            try
            {
                if ( Points.Count == 0 )
                {
                    return;
                }

                List<Point3d> list = new List<Point3d>( Points );
                if ( drawMode != MsdDrawingMode.msdDrawingModeNormal )
                {
                    list.Add( point );
                }

                RouteLine = Program.microstation.CreateLineElement1(null, list.ToArray() );
                StripeUtility.DrawFreeform( RouteLine, ViewIndex, drawMode, GraphicGroup );
            }
            catch ( Exception ex )
            {
                Program.LogEx( ex );
            }
        }
    }
}
