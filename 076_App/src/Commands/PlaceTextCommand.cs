using App;
using App.LinkedFiles;
using App.LinkedFiles.TextFile;
using System;

namespace App.Commands
{
    /// <summary>
    /// Command to place Text
    /// </summary>
    public class PlaceTextCommand : Bentley.MstnPlatformNET.WinForms.Adapter, Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents
    {
        /// <summary>
        /// One cell built per run and moved in place on every pass, so the rotation applied on the
        /// first pass stays in it.
        /// </summary>
        internal Bentley.Interop.MicroStationDGN.CellElement TextCellElement = null;
        /// <summary>
        /// Reset hands this same object back, so any change made to it while adding graphics is
        /// what the main form receives.
        /// </summary>
        internal App.LinkedFiles.LinkedFile LinkedFile = null;
        App.LinkedFiles.TextFile.ElementFactory elementFactory = null;
        /// <summary>
        /// Used to Initialize Windows Form Designer
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private Bentley.Interop.MicroStationDGN.Point3d? lastPoint;
        /// <summary>
        /// Create TextCommand object
        /// </summary>
        public PlaceTextCommand() =>
            InitializeComponent();
        /// <summary>
        /// Starts up this command
        /// </summary>
        public void RunCommand(App.LinkedFiles.LinkedFile linkedFile)
        {
            try
            {
                LinkedFile = linkedFile;
                elementFactory = new App.LinkedFiles.TextFile.ElementFactory();
                // Unlike the table command, there is no empty check here; the rest of the command
                // assumes this returned a cell.
                TextCellElement = elementFactory.CreateTextCellElement(LinkedFile);
                // Start a primitive Command
                AddInMain.ComApp.CommandState.StartPrimitive(this);
                // Set the command name
                AddInMain.ComApp.CommandState.CommandName = "Place Text";
                // Set the Caption with Command name
                this.Text = "Place Text";
                // Attach Form to Microstation to Microstation using Bentley's AttachToToolSettings
                AttachToToolSettings(AddInMain.MyAddIn); //Using Bentley's API. SEe Microstation Help
                // Start Dynamics
                AddInMain.ComApp.CommandState.StartDynamics();
                Application.MainForm.PlacementCommandStarted();
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
                // Falling back to the default command ensures a failed start does not leave this
                // command half-active.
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
            AddInMain.ComApp.ShowCommand("Place text");
            // Show the command prompt
            AddInMain.ComApp.ShowPrompt("Select datapoint");
        }
        // Reset the command state.
        public void Reset()
        {
            // Reset is the cancel path; it reports the linked file used for placement.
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
            // Placement ends after the first accepted point.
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
            // The rotation runs only on the first pass, because it accumulates in the element;
            // repeating it would rotate again each time the mouse moves.
            if (lastPoint == null)
            {
                // We can drag an element around and keep it oriented in the view where it was "picked up" from.
                // Get the inverse rotation matrix of the view
                var rotationMatrix = view.Rotation;
                var rotationMatrix2 = AddInMain.ComApp.Matrix3dInverse(ref rotationMatrix);
                // Build up a transform matrix from this rotation
                var transformMatrix = AddInMain.ComApp.Transform3dFromMatrix3d(ref rotationMatrix2);
                // Transform the element
                TextCellElement.Transform(ref transformMatrix);
            }
            // Only used as a first-pass flag here, since the offset below is taken from the
            // element origin.
            lastPoint = point;

            // Get the offset of the the mouse from initial placement
            var offsetPoint = new Bentley.Interop.MicroStationDGN.Point3d();
            // The offset is absolute: it moves the cell origin onto the cursor. For example, an
            // origin at (4,4,0) and a point at (10,6,0) give a move of (6,2,0).
            offsetPoint.X = point.X - TextCellElement.Origin.X;
            offsetPoint.Y = point.Y - TextCellElement.Origin.Y;
            offsetPoint.Z = point.Z - TextCellElement.Origin.Z;
            // Move the Cell Element using the offset
            TextCellElement.Move(ref offsetPoint);
            TextCellElement.Redraw(draw_mode);
            if (add_to_dgn)
            {
                elementFactory.AddGraphicsToActiveModel(TextCellElement, LinkedFile);
                // Set after the graphics are added, so an exception from the factory leaves
                // placement unaccepted.
                Application.MainForm.PlacementCommandAccepted = true;
            }
        }
        #endregion
        #region Windows Forms Designer generated code 
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // TextCommand
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(181, 28);
            this.Name = "PlaceTextCommand";
            this.Text = "Place Text";
            this.ResumeLayout(false);

        }
        #endregion
    }
}
