using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

using Common.MicroStation;

using Bentley.GeometryNET;

using Bentley.MstnPlatformNET;

namespace Signals.Draw
{
    /// <summary>
    ///  Place Mast Arm Assembly
    /// </summary>
    public class PlaceMastArmAssembly : DgnElementSetTool
    {
        private Bentley.DgnPlatformNET.Elements.ParametricCellDefinitionElement CellDefinition;
        private Bentley.DgnPlatformNET.Elements.ParametricCellElement CellElement;

        #region Construction

        /// <summary>
        /// Settings hold feet and the cell parameters take metres, so a parsed value is scaled by
        /// 0.3048; unparsable text falls back to 0.6666667 ft, e.g. 0.6666667 * 0.3048 = 0.2032 m.
        /// </summary>
        public double PipeRadius
        {
            get
            {
                double result;
                if (double.TryParse(Properties.Settings.Default.PipeRadius, out result))
                    return 0.3048 * result; // ft -> mtr
                return 0.6666667 * 0.3048;    // 8" -> mtr
            }
        }

        /// <summary>
        /// Same feet-to-metres rule as PipeRadius; the fallback of 30 ft gives 9.144 m.
        /// </summary>
        public double ArmLengthY
        {
            get
            {
                double result;
                if (double.TryParse(Properties.Settings.Default.ArmLengthY, out result))
                    return 0.3048 * result; // ft -> mtr
                return 30.0 * 0.3048;   // 30 ft -> mtr
            }
        }

        public double ArmLengthX
        {
            get
            {
                double result; 
                if (double.TryParse(Properties.Settings.Default.ArmLengthX, out result))
                    return 0.3048 * result; // ft -> mtr
                return 30.0 * 0.3048;   // 30 ft -> mtr
            }
        }

        /// <summary>
        /// Fallback 1.3333333 ft is 16 in, which gives 0.4064 m.
        /// </summary>
        public double ColWidth
        {
            get
            {
                double result;
                if (double.TryParse(Properties.Settings.Default.ColWidth, out result))
                    return 0.3048 * result; // ft -> mtr
                return 1.3333333 * 0.3048;   // 16 in -> mtr
            }
        }

        /// <summary>
        /// Fallback 0.3666667 ft is 4.4 in, which gives about 0.1118 m.
        /// </summary>
        public double ArmRadiusX
        {
            get
            {
                double result;
                if (double.TryParse(Properties.Settings.Default.ArmRadiusX, out result))
                    return 0.3048 * result; // ft -> mtr
                return 0.3666667 * 0.3048;    // 4.4 in -> mtr
            }
        }


        public double ArmRadiusY
        {
            get
            {
                double result;
                if (double.TryParse(Properties.Settings.Default.ArmRadiusY, out result))
                    return 0.3048 * result; // ft -> mtr
                return 0.3666667 * 0.3048;    // 4.4 in -> mtr
            }
        }

        /// <summary>
        /// These three are read once when the tool is built, so a settings change takes effect only
        /// on the next instance.
        /// </summary>
        private string CellName = Properties.Settings.Default.CellName;
        private double RotationBetweenArms = Properties.Settings.Default.RotationBetweenArms;
        private double RotationAngle = Properties.Settings.Default.RotationAngle;

        public PlaceMastArmAssembly() : base(0, 0)
        {
        }
        #endregion
        #region Static Methods

        public static void InstallNewInstance()
        {
            PlaceMastArmAssembly tool = new PlaceMastArmAssembly();
            tool.InstallTool();
        }

        #endregion
        #region Tool Lifecycle

        /// <summary>
        /// A fresh instance replaces this one, so later placements pick up the current settings.
        /// </summary>
        protected override void OnRestartTool()
        {
            InstallNewInstance();
        }

        /// <summary>
        /// Both elements are invalidated and nulled before base.ExitTool, so a second exit finds
        /// nothing left to release.
        /// </summary>
        protected override void ExitTool()
        {
            if (CellElement != null)
            {
                CellElement.Invalidate();
                CellElement = null;
            }

            if (CellDefinition != null)
            {
                CellDefinition.Invalidate();
                CellDefinition = null;
            }

            base.ExitTool();
        }

        #endregion
        #region Tool Overrides

        protected override void OnPostInstall()
        {
            AccuSnap.SnapEnabled = true;
            AccuDraw.SetContext(AccuDrawFlags.SHOW_VEC);
            // The library must be attached before the definition is looked up by CellName.
            ParametricCellUtility.AttachCellLibrary(CellLibraryName);
            CellDefinition = ParametricCellUtility.CreateCellDefination(CellName);
            // With no definition the tool exits at once, and OnDataButton then does nothing.
            if (CellDefinition == null)
                ExitTool();

            BeginDynamics();
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            ExitTool();
            return true;
        }

        public override StatusInt OnElementModify(Element eeh)
        {
            StatusInt status = StatusInt.Success;

            return status;
        }

        /// <summary>
        /// Every click builds a new cell, so each placed assembly is a separate element.
        /// </summary>
        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            if (CellDefinition != null)
            {
                CreateParametricCell(ev);

                DTransform3d transform;
                // TransformElement rebuilds the cell again, so the one created just above is
                // replaced before it is added.
                if (!TransformElement(out transform, ev))
                    // This could mean that zero length or angle entered
                    return false;

                // The element goes into the model before the item type is attached, and the attach
                // works on the element that was added.
                CellElement.AddToModel();

                // Attach and apply Signal Item Type
                var signalItemType = new SignalItemType(CellElement);
                signalItemType.Attach((PayItemType)Signals.Properties.Settings.Default.PayItemType, Signals.Properties.Settings.Default.Category, Signals.Properties.Settings.Default.Subcategory,
                                      Signals.Properties.Settings.Default.AlignmentName, Signals.Properties.Settings.Default.PayItemDescription, Signals.Properties.Settings.Default.PayItemId,
                                      Signals.Properties.Settings.Default.QuantityFactor, Signals.Properties.Settings.Default.ExtraLength);
                // Extra pay items are appended after the main one, in list order; an empty list
                // adds nothing.
                var additionalPayItems = Signals.PlaceSignalForm.AdditionalSignalPayItems;

                foreach (var item in additionalPayItems)
                {
                    signalItemType.AppendPayItem(item.PayItemNumber, item.PayItemDescription, item.QuantityFactor, item.ExtraLength);
                }
            }
            return true;
        }

        /// <summary>
        /// The cell is recreated for every call, so a settings change shows up on the next cursor
        /// move; the transform only translates, because rotation is set on the cell itself.
        /// </summary>
        bool TransformElement(out DTransform3d transform, DgnButtonEvent ev)
        {

            if (CellDefinition != null)
                CreateParametricCell(ev);

            // Transform starts as identity, so a false return still leaves the out value usable.
            transform = DTransform3d.Identity;

            if (CellElement == null)
                return false;

            DPoint3d origin = ev.Point;

            transform.Translation = origin;

            var info = new TransformInfo(transform);
            CellElement.ApplyTransform(info);
            return true;
        }

        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            DTransform3d transform;
            if (!TransformElement(out transform, ev))
                return;

            // Draw the dynamic graphics
            var redraw = new RedrawElems();
            redraw.DrawMode = DgnDrawMode.TEMPORARY_DYNAMICS;
            redraw.DrawPurpose = DrawPurpose.Dynamics;
            redraw.SetDynamicsViewsFromActiveViewSet(ev.Viewport);
            redraw.DoRedraw(CellElement);

            // The inverse takes the cell back to the origin; if the transform can't be inverted,
            // the translation stays on the element.
            DTransform3d inverseTransform;
            if (transform.TryInvert(out inverseTransform))
            {
                var info = new TransformInfo(inverseTransform);
                CellElement.ApplyTransform(info);
            }
        }

        #endregion
        #region Private Helper Functions

        private void SetParametricCellParameters()
        {
            // Parameter names must match the cell definition exactly; "rotation" carries the angle
            // between the arms.
            ParametricCellUtility.SetParameterValue(CellElement, "rotation", RotationBetweenArms);
            ParametricCellUtility.SetParameterValue(CellElement, "ArmLengthY", ArmLengthY);
            ParametricCellUtility.SetParameterValue(CellElement, "ArmLengthX", ArmLengthX);
            ParametricCellUtility.SetParameterValue(CellElement, "ColWidth", ColWidth);
            ParametricCellUtility.SetParameterValue(CellElement, "ArmRadiusX", ArmRadiusX);
            ParametricCellUtility.SetParameterValue(CellElement, "ArmRadiusY", ArmRadiusY);
            ParametricCellUtility.SetParameterValue(CellElement, "PipeRadius", PipeRadius);
        }

        private void CreateParametricCell(DgnButtonEvent ev)
        {
            CellElement = ParametricCellElement.Create(CellDefinition, null, Session.Instance.GetActiveDgnModel());

            // https://communities.bentley.com/communities/community-home/development-zone/microstation/f/forum/137491/parametric-cells-inside-cells-how-to-rotate-the-parent-cell
            // The 2nd parametric cell is contained within the 1st.  It is oriented at the angle required to make the front of it face upward
            // in the current view...so if the 1st parametric cell does not inherit this orientation...actually this wording isn't quite what
            // happens.  If the active view is rotated 90 degrees the 1st parametric orients itself instead of the 2nd.  The root cause
            // appears to be this:  parametric cells purposely do not inherit the "global origin" from the parent model...they do not
            // orient themselves locally...in fact Bentley said that there is no concept of local coordinate system for parametric cells
            // but yet I think ultimately what is happening is the parametric cells are being rotated into various orientations in an effort
            // to evaluate the constraints (they are rotated until the are front facing towards the "screen" in order to evaluate the
            // constraints).  In any case this rotation of the 1st cell by the 90 degrees is undesirable in our case.
            Angle angleXyPlane;
            // The return value is ignored, so a view that isn't a pure XY rotation keeps whatever
            // angle the call leaves behind.
            ev.Viewport.GetRotation().IsXYRotation(out angleXyPlane);
            
            // Subtracting the view angle cancels the view rotation, then the settings angle is
            // added; e.g. a view at 90 with a setting of 30 gives -60.
            CellElement.Rotation = DMatrix3d.XYRotation(new Angle { Degrees = -angleXyPlane.Degrees + RotationAngle });
            ElementUtility.SetLevel(CellElement, Properties.Settings.Default.LevelName);
            SetParametricCellParameters();
        }

        #endregion
        #region Private data

        /// <summary>
        /// Read once per process, so the mast arm library is fixed for every instance of the tool.
        /// </summary>
        private static string CellLibraryName = Signals.SignalCellMapping.Instance.GetLibrary(PayItemType.MastArms);

        #endregion
    }
}
