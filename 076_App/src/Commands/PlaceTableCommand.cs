using App;
using App.LinkedFiles;
using App.LinkedFiles.ExcelFile;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace App.Commands
{
    /// <summary>
    /// Command to place Excel Table
    /// </summary>
    public class PlaceTableCommand : Bentley.MstnPlatformNET.WinForms.Adapter, Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents
    {
        /// <summary>
        /// The cells are built once per run and then transformed and moved in place on every
        /// dynamics pass, so they always carry the accumulated rotation and offset.
        /// </summary>
        List<Bentley.Interop.MicroStationDGN.CellElement> cellElements = null;
        App.LinkedFiles.LinkedFile linkedFile = null;
        /// <summary>
        /// A clone taken before placement starts, so Reset can hand back the linked file as it was
        /// even after Draw has zeroed its ElementID.
        /// </summary>
        App.LinkedFiles.LinkedFile savedLinkedFile = null;
        App.LinkedFiles.ExcelFile.ElementFactory elementFactory = null;
        /// <summary>
        /// Used to Initialize Windows Form Designer
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Null until the first Draw, which uses that as the signal to rotate the cells to the view
        /// and to move them by the full point rather than by a delta.
        /// </summary>
        private Bentley.Interop.MicroStationDGN.Point3d? lastPoint;
        /// <summary>
        /// Create PlaceTableCommand object
        /// </summary>
        public PlaceTableCommand() =>
            InitializeComponent();
        /// <summary>
        /// Starts up this command
        /// </summary>
        public void RunCommand(App.LinkedFiles.LinkedFile linkedFile)
        {
            try
            {
                this.linkedFile = linkedFile;
                savedLinkedFile = linkedFile.Clone();
                lastPoint = null;
                elementFactory = new App.LinkedFiles.ExcelFile.ElementFactory();
                this.cellElements = elementFactory.CreateExcelElements(this.linkedFile);
                // An empty result means nothing to place, so no primitive command is started and
                // the main form is never told placement began.
                if (cellElements.Count == 0)
                {
                    return;
                }// if
                // Start a primitive Command
                AddInMain.ComApp.CommandState.StartPrimitive(this);
                // Set the command name
                AddInMain.ComApp.CommandState.CommandName = "Place Excel Table";
                // Set the Caption with Command name
                this.Text = "Place Excel Table";
                // Attach Form to Microstation to Microstation using Bentley's AttachToToolSettings
                AttachToToolSettings(AddInMain.MyAddIn); //Using Bentley's API. SEe Microstation Help
                // Start Dynamics
                AddInMain.ComApp.CommandState.StartDynamics();
                Application.MainForm.PlacementCommandStarted();
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
                // Falling back to the default command keeps a half-started placement from staying
                // active after a failure.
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
            AddInMain.ComApp.ShowCommand("Place table");
            // Show the command prompt
            AddInMain.ComApp.ShowPrompt("Select datapoint");
        }
        // Reset the command state.
        public void Reset()
        {
            // Reset passes the saved clone, not the live linked file, so a cancelled placement
            // reports the pre-placement state.
            Application.MainForm.PlacementCommandExited(savedLinkedFile);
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
            // One data point both adds the elements and ends the command; there is no second
            // placement from the same run.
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

        private void Draw(ref Bentley.Interop.MicroStationDGN.Point3d point, Bentley.Interop.MicroStationDGN.View view, Bentley.Interop.MicroStationDGN.MsdDrawingMode draw_mode, bool add_to_dgn)
        {
            // Get the offset of the the mouse from initial placement
            var offsetPoint = new Bentley.Interop.MicroStationDGN.Point3d();
            // The cells move relatively: each pass shifts them by the change since the previous
            // point. For example, after a first point of (10,5,0), a move to (12,8,0) shifts them
            // by (2,3,0).
            if (lastPoint != null)
            {
                offsetPoint.X = point.X - lastPoint.Value.X;
                offsetPoint.Y = point.Y - lastPoint.Value.Y;
                offsetPoint.Z = point.Z - lastPoint.Value.Z;
            }
            else
            {
                // On the first pass the cells are still at their built position, taken as the
                // origin, so the whole point is used as the offset.
                offsetPoint = point;

                // Initial drawing, so rotate to conform to the view...
                // Get the inverse rotation matrix of the view
                Bentley.Interop.MicroStationDGN.Matrix3d rotationMatrix = view.Rotation;
                // Applying the inverse of the view rotation turns the cells to face the view they
                // are placed in; this is done once, since the transform stays in the cells.
                var rotationMatrix2 = AddInMain.ComApp.Matrix3dInverse(ref rotationMatrix);
                // Build up a transform matrix from this rotation
                var transformMatrix = AddInMain.ComApp.Transform3dFromMatrix3d(ref rotationMatrix2);
                // Now rotate the entities...
                foreach (var cellElement in cellElements)
                    cellElement.Transform(ref transformMatrix);
            }
            // This must be updated before the move loop so the next pass measures its delta from
            // this point.
            lastPoint = point;

            // Move the Cell Element using the offset
            foreach (var cellElement in cellElements)
            {
                // Move the Cell Element using the offset
                cellElement.Move(ref offsetPoint);
                // Redraw the Cell Element using the Drawing Mode specified by the DataPoint and Dynamics events.
                cellElement.Redraw(draw_mode);
                // If this is a DataPoint, then add the Cell Element to the active Model.
                if (add_to_dgn)
                {
                    // Cells with this description are added directly; all others go through the
                    // factory so they are linked to the file.
                    if (cellElement.Description == "PELTELIN.LDM.Sheet")
                    {
                        AddInMain.ComApp.ActiveModelReference.AddElement(cellElement);
                    }
                    else
                    {
                        // The ID is cleared before each non-sheet cell is added, so every such
                        // cell is added as a new element rather than reusing an earlier ID.
                        linkedFile.ElementID = 0;
                        elementFactory.AddGraphicsToActiveModel(cellElement, linkedFile);
                    }
                }
            }
            // Set only once every cell has been added, so the main form sees the placement as
            // accepted.
            if (add_to_dgn)
                Application.MainForm.PlacementCommandAccepted = true;
        }
        #endregion
        #region Windows Forms Designer generated code 
        protected override void Dispose(bool disposing)
        {
            // Only designer components are released here; the cell elements and linked files are
            // not disposed.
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
