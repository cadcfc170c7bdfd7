/*
 * Runs a COM primitive command that places one signal cell per data click. The constructor builds
 * a template cell from the configured cell name, rotated about Z by RotationAngle. Each Dynamics
 * call moves that template to the cursor, rotates it by the active angle plus ViewRotation,
 * redraws it, and then applies the inverse transform so the template returns to the origin.
 * DataPoint applies the same transform, adds the cell to the active model, reverts the transform,
 * and attaches the signal item type and the annotation flag. Cleanup releases the template, and
 * Reset switches to the default command.
 */
using System;

using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

using Bentley.Interop.MicroStationDGN;
using Settings = Bentley.Interop.MicroStationDGN.Settings;
using Bentley.DgnPlatformNET;


namespace Signals.Draw
{
    /// <summary>
    /// Macro-wrapper around execution of a placement of a single signal item into a DGN file
    /// </summary>
    public class PlaceSignal : IPrimitiveCommandEvents
    {
        /// <summary>
        /// Template cell kept untransformed at the origin between events. UpdateCellElement
        /// rebuilds it and Cleanup releases it.
        /// </summary>
        private CellElement CellElement;

        #region Properties

        /// <summary>
        /// Classic MicroStation application object per COM interface
        /// </summary>
        private Application Application { get; } = Program.Microstation;

        /// <summary>
        /// Name of the alignment to which the item will be related
        /// </summary>
        private string AlignmentName { get; set; } = Signals.Properties.Settings.Default.AlignmentName;

        /// <summary>
        /// Library containing the actual MicroStation cells representing the signals and item types
        /// </summary>
        private string CellLibraryName
        {
            get
            {
                // The library is looked up on every read from the current PayItemType setting, so
                // a changed setting takes effect at the next attach.
                return SignalCellMapping.Instance.GetLibrary((PayItemType)Signals.Properties.Settings.Default.PayItemType);
            }
        }

        /// <summary>
        /// Cell name to be placed
        /// </summary>
        private string CellName { get; set; } = Properties.Settings.Default.CellName;

        /// <summary>
        /// Rotation angle (degrees)
        /// </summary>
        private double RotationAngle { get; set; } = Properties.Settings.Default.RotationAngle;

        /// <summary>
        /// View rotation angle (radians)
        /// </summary>
        private double ViewRotation { get; } = GetViewRotation();

        /// <summary>
        /// Reads the active model's annotation scale factor each time it is accessed.
        /// </summary>
        private double GetAnnoScale { get { return Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor; } }

        #endregion
        #region Construction

        public PlaceSignal()
        {
            // Dynamics rebuilds the template only when CellElement is already non-null, so this is
            // the only place a first template is created. Without it, both Dynamics and DataPoint
            // would return at once.
            UpdateCellElement();
        }

        #endregion
        #region IPrimitiveCommandEvents

        /// <summary>
        /// Typed key-ins are ignored during placement.
        /// </summary>
        public void Keyin(string Keyin)
        {
        }

        public void DataPoint(ref Point3d point, View view)
        {
            if (CellElement == null)
                return;

            Transform3d transform;

            // The draw mode argument does not change the transform; placement and dynamics use the
            // same rotation and origin.
            GetTransform(out transform, ref point, MsdDrawingMode.msdDrawingModeNormal);
            CellElement.Transform(ref transform);
            Application.ActiveModelReference.AddElement(CellElement);

            // We Dynamics a tentative transform applied and now we need to undo it 
            // so we can get a transform that results in a "standard" cell orientation
            transform = Application.Transform3dInverse(ref transform);
            CellElement.Transform(ref transform);

            CellElement.Redraw(MsdDrawingMode.msdDrawingModeNormal);

            // Both calls act on CellElement after its placement transform has been undone.
            AttachItemType();
            SetIsAnnotation();
        }

        /// <summary>
        /// Any error from the property handler is swallowed, so a cell without an IsAnnotation
        /// property is placed without the flag.
        /// </summary>
        private void SetIsAnnotation()
        {
            if (CellElement == null)
                return;
            try
            {
                var propertyHandler = Application.CreatePropertyHandler(CellElement);
                propertyHandler.SelectByAccessString("IsAnnotation");
                propertyHandler.SetValue(true);
            }
            catch { }
        }

        private void AttachItemType()
        {
            var si = new SignalItemType(CellElement);
            si.Attach((PayItemType)Signals.Properties.Settings.Default.PayItemType, Signals.Properties.Settings.Default.Category, Signals.Properties.Settings.Default.Subcategory, 
                      Signals.Properties.Settings.Default.AlignmentName, Signals.Properties.Settings.Default.PayItemDescription, Signals.Properties.Settings.Default.PayItemId,
                      Signals.Properties.Settings.Default.QuantityFactor, Signals.Properties.Settings.Default.ExtraLength);
            si.AppendPayItems(Signals.PlaceSignalForm.AdditionalSignalPayItems);
        }

        public void Reset()
        {
            // Reset ends placement by starting the default command.
            Application.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
            // The COM wrapper is released and the field is nulled, so Dynamics and DataPoint
            // return early for any later event.
            if (CellElement != null)
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(CellElement);
                CellElement = null;
            }
        }

        public void Dynamics(ref Point3d point, View view, MsdDrawingMode drawMode)
        {
            if (CellElement == null)
                return;

            // Picks up a cell name or rotation changed in settings while the command is running.
            UpdateCellElement();

            Transform3d transform;
            GetTransform(out transform, ref point, drawMode);

            CellElement.Transform(ref transform);
            CellElement.Redraw(drawMode);

            // Undoing the transform keeps each frame independent. For example, with no rotation
            // and the cursor at (10,5), the cell moves to (10,5). Without this step, a next frame
            // at (11,5) would leave it at (21,10).
            transform = Application.Transform3dInverse(ref transform);
            CellElement.Transform(ref transform);
        }

        public void Start()
        {
            // Dynamics events begin only after this call.
            Program.Microstation.CommandState.StartDynamics();
        }
        #endregion
        #region Helper Functions

        /// <summary>
        /// Returns the negative of the active view's XY rotation in radians. For a view rotated by
        /// 90 degrees this is about -1.5708, which counters the view so the placed cell's rotation
        /// is measured from the screen. It returns 0 when the view rotation is not a pure XY
        /// rotation.
        /// </summary>
        private static double GetViewRotation()
        {
            var angle = 0.0;
            Angle xyAngle;
            if (Session.GetActiveViewport().GetRotation().IsXYRotation(out xyAngle))
                angle = -xyAngle.Radians;
            return angle;
        }

        private void GetTransform(out Transform3d transform, ref Point3d origin, MsdDrawingMode drawMode)
        {
            Settings settings = Application.ActiveSettings;

            double angle = settings.Angle;
            // ViewRotation is captured once, when the command object is created, so rotating the
            // view afterwards does not change it.
            angle += ViewRotation;

            // Unit scale makes the scaling matrix an identity, so the product below is just the
            // rotation about axis 2, and origin becomes the translation.
            var scaleXYZ = new Point3d { X = 1.0, Y = 1.0, Z = 1.0 };

            // Create a scaling transform.
            var scalingMatrix = Application.Matrix3dFromScaleFactors(scaleXYZ.X, scaleXYZ.Y, scaleXYZ.Z);

            // Create a rotational transform.
            var rotationMatrix = Application.Matrix3dFromAxisAndRotationAngle(2, angle);

            // Product of rotation and scaling matrix with the
            // temporary matrix
            scalingMatrix = Application.Matrix3dFromMatrix3dTimesMatrix3d(ref rotationMatrix, ref scalingMatrix);
            transform = Application.Transform3dFromMatrix3dPoint3d(ref scalingMatrix, ref origin);
        }

        /// <summary>
        /// Attaches the library for the current pay item type. If the configured cell is not
        /// defined there, it attaches Signalization.cel instead. Errors are swallowed, so
        /// CreateCellElement2 then uses whatever library is attached.
        /// </summary>
        private void AttachCellLibrary()
        {
            try
            {
                Application.AttachCellLibrary(CellLibraryName, MsdConversionMode.msdConversionModeAlways);
                if (!CellLibraryUtility.CellDefinedInLibary(CellName))
                    Application.AttachCellLibrary("Signalization.cel", MsdConversionMode.msdConversionModeAlways);
            }
            catch { }
        }

        private void UpdateCellElement()
        {
            // The cached RotationAngle and CellName are compared with the settings to detect
            // changes. For example, changing the rotation setting from 0 to 45 triggers a rebuild,
            // a fresh cell at the origin with unit scale, and a 45-degree turn about Z.
            if (CellElement == null || RotationAngle != Properties.Settings.Default.RotationAngle || !CellName.Equals(Properties.Settings.Default.CellName))
            {
                AttachCellLibrary();
                RotationAngle = Properties.Settings.Default.RotationAngle;
                CellName = Properties.Settings.Default.CellName;

                var origin = new Point3d { X = 0.0, Y = 0.0, Z = 0.0 };
                var scale = new Point3d { X = 1.0, Y = 1.0, Z = 1.0 };
                var identity = Application.Matrix3dIdentity();

                CellElement = Application.CreateCellElement2(CellName, ref origin, ref scale, true, ref identity);
                CellElement.RotateAboutZ(ref origin, Application.Radians(RotationAngle));
            }
        }

        #endregion
    }
}
