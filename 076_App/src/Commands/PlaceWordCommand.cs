using App;
using App.LinkedFiles;
using App.LinkedFiles.WordFile;
using System;

namespace App.Commands
{
    /// <summary>
    /// Command to place a Word document
    /// </summary>
    public class PlaceWordCommand : Bentley.MstnPlatformNET.WinForms.Adapter, Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents
    {
        internal Bentley.Interop.MicroStationDGN.CellElement WordCellElement = null;
        internal App.LinkedFiles.LinkedFile LinkedFile = null;
        App.LinkedFiles.WordFile.ElementFactory elementFactory = null;
        /// <summary>
        /// Only its nullness matters; the first Draw rotates the element to the view.
        /// </summary>
        private Bentley.Interop.MicroStationDGN.Point3d? lastPoint;
        /// <summary>
        /// Create PlaceWordCommand object
        /// </summary>
        public PlaceWordCommand()
        { }
        /// <summary>
        /// Starts up this command
        /// </summary>
        public void RunCommand(App.LinkedFiles.LinkedFile linkedFile)
        {
            try
            {
                LinkedFile = linkedFile;
                elementFactory = new App.LinkedFiles.WordFile.ElementFactory();
                var cells = elementFactory.CreateWordElements(LinkedFile);
                // Returning here skips starting the command, so the main form is never told
                // placement began.
                if (cells.Length == 0) return;
                // Only the first cell is placed; any further cells returned by the factory are
                // ignored.
                WordCellElement = cells[0];
                // Start a primitive Command
                AddInMain.ComApp.CommandState.StartPrimitive(this);
                // Set the command name
                AddInMain.ComApp.CommandState.CommandName = "Place Word Document";
                // Set the Caption with Command name
                this.Text = "Place Word Document";
                // Attach Form to Microstation to Microstation using Bentley's AttachToToolSettings
                AttachToToolSettings(AddInMain.MyAddIn); //Using Bentley's API. SEe Microstation Help
                // Start Dynamics
                AddInMain.ComApp.CommandState.StartDynamics();
                Application.MainForm.PlacementCommandStarted();
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
                AddInMain.ComApp.CommandState.StartDefaultCommand();
            }
        }

        #region Command Events

        /// <summary>
        /// Called at Start of primitive command
        /// </summary>
        public void Start()
        {
            // Show the command name in the command prompt
            AddInMain.ComApp.ShowCommand("Place Word Document");
            // Show the command prompt
            AddInMain.ComApp.ShowPrompt("Select datapoint");
        }
        // Reset the command state.
        public void Reset()
        {
            // The live linked file is passed on cancel, with no saved copy.
            Application.MainForm.PlacementCommandExited(LinkedFile);
        }

        /// <summary>
        /// Called when primitive command senses a datapoint
        /// </summary>
        /// <param name="point"></param>
        /// <param name="view"></param>
        public void DataPoint(ref Bentley.Interop.MicroStationDGN.Point3d point, Bentley.Interop.MicroStationDGN.View view)
        {
            var msdDrawingMode = Bentley.Interop.MicroStationDGN.MsdDrawingMode.Normal;
            Draw(ref point, view, msdDrawingMode, true);
            // The command ends after the single placing click.
            AddInMain.ComApp.CommandState.StartDefaultCommand();
        }
        public void Keyin(string Keyin)
        {
        }
        /// <summary>
        /// Called when primitive command has to draw graphics
        /// </summary>
        /// <param name="point"></param>
        /// <param name="view"></param>
        /// <param name="draw_mode"></param>
        public void Dynamics(ref Bentley.Interop.MicroStationDGN.Point3d point, Bentley.Interop.MicroStationDGN.View view, Bentley.Interop.MicroStationDGN.MsdDrawingMode draw_mode)
        {
            Draw(ref point, view, draw_mode, false);
        }

        /// <summary>
        /// Called when primitive command exits
        /// </summary>
        public void Cleanup()
        {
            // AttachteTo to MicroStation using Bentley's API. See Microstation Help
            DetachFromMicroStation();
            Application.MainForm.PlacementCommandCleanup();
        }
        #endregion
        #region Custom Methods

        private void Draw(ref Bentley.Interop.MicroStationDGN.Point3d point, Bentley.Interop.MicroStationDGN.View view, Bentley.Interop.MicroStationDGN.MsdDrawingMode draw_mode,
        bool add_to_dgn)
        {
            // The view rotation is applied once, on the first pass, and kept in the element for
            // later passes.
            if (lastPoint == null)
            {
                // We can drag an element around and keep it oriented in the view where it was "picked up" from.
                // Get the inverse rotation matrix of the view
                var rotationMatrix = view.Rotation;
                var rotationMatrix2 = AddInMain.ComApp.Matrix3dInverse(ref rotationMatrix);
                // Build up a transform matrix from this rotation
                var transformMatrix = AddInMain.ComApp.Transform3dFromMatrix3d(ref rotationMatrix2);
                // Transform the element
                WordCellElement.Transform(ref transformMatrix);
            }
            lastPoint = point;

            // Get the offset of the the mouse from initial placement
            var offsetPoint = new Bentley.Interop.MicroStationDGN.Point3d();
            // The element origin is moved onto the cursor each pass, so the offset depends only on
            // the current point and origin.
            offsetPoint.X = point.X - WordCellElement.Origin.X;
            offsetPoint.Y = point.Y - WordCellElement.Origin.Y;
            offsetPoint.Z = point.Z - WordCellElement.Origin.Z;
            // Move the Cell Element using the offset
            WordCellElement.Move(ref offsetPoint);
            WordCellElement.Redraw(draw_mode);
            if (add_to_dgn)
            {
                // Graphics are added only on a data point; dynamics passes redraw but never add.
                elementFactory.AddGraphicsToActiveModel(WordCellElement, LinkedFile);
                Application.MainForm.PlacementCommandAccepted = true;
            }
        }
        #endregion
    }
}
