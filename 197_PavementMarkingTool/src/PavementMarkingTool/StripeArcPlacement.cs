/*
 * Runs an interactive two-click command that draws stripes along part of the arc held in
 * Program.fdotpmt.separation_firstline. Start clears the first-point flag and begins dynamics. The
 * first data point is stored, and after that each cursor move previews stripes through Draw. The
 * second data point draws the final stripes and returns control to the default command. Both
 * points are projected onto the source arc, and the arc between them is rebuilt before drawing.
 */
using System;
using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool
{
    public class StripeArcPlacement : IPrimitiveCommandEvents
    {
        private Point3d FirstPoint { get; set; }
        private bool FirstPointEntered { get; set; }

        /// <summary>
        /// Fetched once per instance, so every preview and the final drawing of this command share
        /// one graphic group number.
        /// </summary>
        private int GraphicGroup { get; }
            = Program.microstation.UpdateGraphicGroupNumber();

        public void Keyin( string Keyin ) { }

        public void DataPoint( ref Point3d point, View view )
        {
            // The first click only records the start; nothing is drawn until a second point
            // exists.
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

        private void Draw(ref Point3d point, View view, MsdDrawingMode drawMode )
        {
            if ( !FirstPointEntered )
            {
                return;
            }

            // A cursor sitting on the first point would give a zero-length arc, so nothing is
            // drawn.
            if ( Program.microstation.Point3dEqual( FirstPoint, ref point ) )
            {
                return;
            }


            // establish trimmed arc geometry
            Point3d firstPoint = ArcElement.ProjectPointOnPerpendicular( 
                FirstPoint, Program.microstation.Matrix3dIdentity() );
            Point3d secondPoint = ArcElement.ProjectPointOnPerpendicular( 
                point, Program.microstation.Matrix3dIdentity() );
            double startGap = 
                Program.microstation.Point3dDistance( firstPoint, ArcElement.StartPoint );

            // Orders the projected points by distance to the source arc's start, so the rebuilt
            // arc runs from the nearer point to the farther one whichever was clicked first; gaps
            // of 10 for the first and 3 for the second swap them.
            if ( Program.microstation.Point3dDistance( secondPoint, ArcElement.StartPoint )
                < startGap )
            {
                Point3d tempPoint = firstPoint;
                firstPoint = secondPoint;
                secondPoint = tempPoint;
            }

            ArcElement arc = Program.microstation.CreateArcElement1( null, firstPoint,
                ArcElement.CenterPoint, secondPoint );
            if ( arc.Length == 0 )
            {
                return;
            }

            // The unprojected first click is passed on here, not the start of the rebuilt arc.
            StripeUtility.DrawArcElementStripes( arc, view.Index, FirstPoint, drawMode, GraphicGroup );
        }

        /// <summary>
        /// Re-read on every access, so Draw always works on the current separation_firstline.
        /// </summary>
        private ArcElement ArcElement
            => Program.fdotpmt.separation_firstline.AsArcElement();
    }
}
