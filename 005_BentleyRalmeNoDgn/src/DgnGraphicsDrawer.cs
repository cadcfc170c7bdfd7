/*
 * Builds native graphic element descriptors for one model reference from drawing calls given in
 * metric coordinates, and collects them into an ElementHolder. Each Draw method converts metric
 * points and distances to UORs using the model's UORs per meter and its global origin, passes them
 * to the matching native drawing overload, and on a non-null descriptor appends it and bumps the
 * element count. GetGraphicHandle returns the collected batch and resets the holder and count, so
 * callers draw a batch and then collect it. A small internal preferences class holds default
 * manipulator colors, font, size and shading, set up by its Create factory.
 */
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Dgn
{
    public partial class MstnGraphicDrawer : IGraphicDrawer
    {
        #region Private variables
        /// <summary>
        /// Holds the descriptors and managed elements drawn since the last GetGraphicHandle call; a
        /// fresh holder replaces it each time a batch is collected.
        /// </summary>
        private ElementHolder m_elementHolder;
        /// <summary>
        /// Counts appended items since the last collection; GetGraphicHandle uses it to choose
        /// between returning the holder and returning null.
        /// </summary>
        private int m_elementCount;
        /// <summary>
        /// Native model reference that supplies the unit factors and the global origin, and that
        /// every native drawing overload is given as its target model.
        /// </summary>
        private unsafe Bentley.DgnPlatform.DgnModelRef* m_modelRef;
        #endregion

        #region Construction
        /// <summary>
        /// Private, so instances are created through GetInstance; the holder starts empty and the
        /// count starts at zero.
        /// </summary>
        private unsafe MstnGraphicDrawer(Bentley.DgnPlatform.DgnModelRef* modelRef)
        {
            m_modelRef = modelRef;
            m_elementHolder = new ElementHolder();
        }

        public static unsafe IGraphicDrawer GetInstance(Bentley.DgnPlatform.DgnModelRef* model)
        {
            return new MstnGraphicDrawer(model);
        }
        #endregion

        #region Graphics functions and properties
        public virtual unsafe void DrawLineString(DPoint3d[] points)
        {
            // MSDrawLineString converts the metric points to UORs first; a null descriptor leaves
            // both the holder and the count unchanged.
            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawLineString(points);
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual unsafe void DrawTextBlock(Bentley.DgnPlatformNET.TextBlock textBlock)
        {
            // Passes the native pointer behind the managed TextBlock to the native-pointer
            // overload; no metric-to-UOR conversion is applied on this path.
            Bentley.DgnPlatform.MSElementDescr* elementDescr = DrawTextBlock((Bentley.DgnPlatform.TextBlock*)textBlock.GetNativeP());
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual unsafe void DrawText(DPoint3d origin, double angle, string text)
        {
            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawText(text, origin, angle);
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual unsafe void DrawTextNode(DPoint3d origin, double angle, List<string> text)
        {
            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawTextNode(text, origin, angle);
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual unsafe void DrawShape(DPoint3d[] points)
        {
            // The fill flag 0 is what separates this from DrawFilledShape, which passes 1 for the
            // same points.
            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawShape(points, 0);
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual unsafe void DrawArc(DPoint3d origin, double radius, double startAngle, double sweepAngle)
        {
            // Only the origin and radius are converted to UORs; the start and sweep angles pass
            // through unchanged.
            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawArc(origin, radius, startAngle, sweepAngle);
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual unsafe double GetTextWidth()
        {
            // The native value is in UORs and is divided by UORs per meter, e.g. 5000 UOR at 1000
            // UOR per meter gives 5.0 meters.
            double width = GetTextWidth(m_modelRef);
            return UORSDistanceToMetric(width);
        }

        public virtual unsafe double GetTextHeight()
        {
            double height = GetTextHeight(m_modelRef);
            return UORSDistanceToMetric(height);
        }

        public virtual int ElementCount
        {
            get { return m_elementCount; }
        }

        /// <summary>
        /// The finally block runs after the return value is chosen, so the caller keeps the old
        /// holder while the drawer starts a new empty batch; a second call with no draws in between
        /// returns null.
        /// </summary>
        public virtual object GetGraphicHandle()
        {
            try
            {
                if (m_elementCount > 0)
                    return m_elementHolder;

                return null;
            }
            finally
            {
                m_elementHolder = new ElementHolder();
                m_elementCount = 0;
            }
        }

        public virtual unsafe void DrawMarker(DPoint3d position, double size)
        {
            // The marker is a full circle of radius size (a sweep of 2π) plus a vertical and a
            // horizontal line of length 2·size through its center; if any piece fails, the later
            // pieces are skipped while the earlier ones stay in the holder.
            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawArc(position, size, 0.0, 2.0 * Math.PI);
            if (null == elementDescr)
                return;

            m_elementHolder.Append(elementDescr);
            m_elementCount++;

            // For position (10, 20, 0) and size 2, the vertical line runs from (10, 18) to (10,
            // 22) and the horizontal one from (8, 20) to (12, 20), both at the marker's Z.
            DPoint3d bottom = new DPoint3d(position.X, position.Y - size, position.Z);
            DPoint3d top = new DPoint3d(position.X, position.Y + size, position.Z);
            elementDescr = MSDrawLine(bottom, top);
            if (null == elementDescr)
                return;

            m_elementHolder.Append(elementDescr);
            m_elementCount++;

            DPoint3d left = new DPoint3d(position.X - size, position.Y, position.Z);
            DPoint3d right = new DPoint3d(position.X + size, position.Y, position.Z);
            elementDescr = MSDrawLine(left, right);
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual unsafe void DrawFilledShape(DPoint3d[] points)
        {
            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawShape(points, 1);
            if (null != elementDescr)
            {
                m_elementHolder.Append(elementDescr);
                m_elementCount++;
            }
        }

        public virtual void DrawArrow(DPoint3d startPoint, DPoint3d endPoint)
        {
            // Length is measured in XY only, so a Z difference between the points does not change
            // the arrow size.
            double length = startPoint.DistanceXY(endPoint);
            double direction = BCMath.Direction2d(startPoint.X, startPoint.Y, endPoint.X, endPoint.Y);
            DrawArrow(startPoint, length, direction);
        }

        /// <summary>
        /// The template is a unit shaft along +Y with barbs back to (±0.25, 0.75); the tip is
        /// repeated so that one line string traces the shaft and both barbs.
        /// </summary>
        public virtual unsafe void DrawArrow(DPoint3d origin, double size, double angle)
        {
            DPoint3d[] points = new DPoint3d[]
            {
                new DPoint3d(0.0, 0.0, 0.0),
                new DPoint3d(0.0, 1.0, 0.0),
                new DPoint3d(-0.25, 0.75, 0.0),
                new DPoint3d(0.0, 1.0, 0.0),
                new DPoint3d(0.25, 0.75, 0.0),
                new DPoint3d(0.0, 1.0, 0.0)
            };

            // The rotation and a uniform scale by size form the matrix, and origin is the
            // translation; with size 2, angle 0 and origin (1, 1, 0), the tip maps to (1, 3) and
            // the barbs to (0.5, 2.5) and (1.5, 2.5).
            DMatrix3d matrix = DMatrix3d.XYRotation(Angle.FromRadians(angle));
            matrix.ScaleInPlace(size);

            DTransform3d transform = new DTransform3d();
            transform.Matrix = matrix;
            transform.Translation = origin;

            // The points are transformed in metric space; MSDrawLineString then does the UOR
            // conversion along with the global origin offset.
            for (int i = 0; i < points.Length; i++)
                transform.MultiplyInPlace(ref points[i]);

            Bentley.DgnPlatform.MSElementDescr* elementDescr = MSDrawLineString(points);
            if (null != elementDescr)
                m_elementHolder.Append(elementDescr);

            m_elementCount++;
        }

        /// <summary>
        /// The managed element is appended as given, with no unit conversion or null check, and the
        /// count goes up by one.
        /// </summary>
        public virtual void DrawElement(Bentley.DgnPlatformNET.Elements.Element element)
        {
            m_elementHolder.Append(element);
            m_elementCount++;
        }

        public virtual void DrawComplex(Bentley.DgnPlatformNET.Elements.ChainHeaderElement element)
        {
            // The chain header is cast so that it is stored through the same Element append as
            // DrawElement.
            m_elementHolder.Append((Bentley.DgnPlatformNET.Elements.Element)element);
            m_elementCount++;
        }

        public virtual unsafe Bentley.DgnPlatformNET.DgnModel GetDgnModel()
        {
            // Wraps the native model behind m_modelRef as a managed DgnModel for callers that need
            // the managed API.
            return Convert.DgnModelToManaged(DgnNativeMethods.GetDgnModelP(m_modelRef));
        }
        #endregion

        #region Private methods
        private unsafe double GetUORsPerMeter()
        {
            return DgnNativeMethods.GetUorPerMeter(DgnNativeMethods.GetModelInfo(m_modelRef));
        }

        private static unsafe Bentley.DgnPlatform.MSElementDescr* CreateElementDescr(Bentley.DgnPlatform.MSElement* msElement)
        {
            return DgnNativeMethods.AllocateElementDescr(msElement, null, null);
        }

        private unsafe Bentley.DgnPlatform.MSElementDescr* MSDrawLineString(DPoint3d[] points)
        {
            return DrawLineString(ConvertMetricPointsToUORS(points), m_modelRef);
        }

        private unsafe Bentley.DgnPlatform.MSElementDescr* MSDrawText(string text, DPoint3d origin, double angle)
        {
            // Wrapping the origin in a one-point array reuses the point conversion, so the text
            // origin gets the same global origin offset as drawn geometry.
            DPoint3d uorOrigin = ConvertMetricPointsToUORS(new DPoint3d[] { origin })[0];
            DMatrix3d rotation = DMatrix3d.XYRotation(Angle.FromRadians(angle));
            return DrawText(uorOrigin, rotation, text, m_modelRef);
        }

        private unsafe Bentley.DgnPlatform.MSElementDescr* MSDrawTextNode(List<string> text, DPoint3d origin, double angle)
        {
            DPoint3d uorOrigin = ConvertMetricPointsToUORS(new DPoint3d[] { origin })[0];
            DMatrix3d rotation = DMatrix3d.XYRotation(Angle.FromRadians(angle));
            return DrawTextNode(uorOrigin, rotation, text, m_modelRef);
        }

        private unsafe Bentley.DgnPlatform.MSElementDescr* MSDrawLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            DPoint3d[] uorPoints = ConvertMetricPointsToUORS(new DPoint3d[] { startPoint, endPoint });
            return DrawLine(uorPoints[0], uorPoints[1], m_modelRef);
        }

        private unsafe Bentley.DgnPlatform.MSElementDescr* MSDrawShape(DPoint3d[] points, int filled)
        {
            return DrawShape(ConvertMetricPointsToUORS(points), filled, m_modelRef);
        }

        private unsafe Bentley.DgnPlatform.MSElementDescr* MSDrawArc(DPoint3d origin, double radius, double startAngle, double sweepAngle)
        {
            DPoint3d[] uorOrigin = ConvertMetricPointsToUORS(new DPoint3d[] { origin });
            // A radius is a length, so it is scaled by UORs per meter without the global origin
            // offset that the center gets.
            double uorRadius = MetricDistanceToUORS(radius);
            return DrawArc(uorOrigin[0], uorRadius, startAngle, sweepAngle, m_modelRef);
        }

        /// <summary>
        /// UORs per meter divided by UORs per master unit gives master units per meter; e.g. 10000
        /// and 10000000 give 0.001, so (5, 0, 0) becomes (0.005, 0, 0), with no global origin
        /// offset.
        /// </summary>
        private unsafe DPoint3d[] ConvertMetricPointsToMasterUnits(DPoint3d[] points)
        {
            double factor = DgnNativeMethods.GetUorPerMeter(DgnNativeMethods.GetModelInfo(m_modelRef)) / DgnNativeMethods.GetUorPerMaster(DgnNativeMethods.GetModelInfo(m_modelRef));
            DPoint3d[] result = new DPoint3d[points.Length];
            for (int i = 0; i < points.Length; i++)
            {
                DPoint3d point = points[i];
                result[i] = new DPoint3d(point.X * factor, point.Y * factor, point.Z * factor);
            }
            return result;
        }

        private DPoint3d[] ConvertMetricPointsToUORS(DPoint3d[] points)
        {
            // Each coordinate is scaled and then shifted by the global origin; with 1000 UOR per
            // meter and origin (500, 0, 0), the point (2, 3, 0) becomes (2500, 3000, 0).
            double uorsPerMeter = GetUORsPerMeter();
            DPoint3d globalOrigin = GetGlobalOrigin();
            DPoint3d[] result = new DPoint3d[points.Length];
            for (int i = 0; i < points.Length; i++)
            {
                DPoint3d point = points[i];
                result[i] = new DPoint3d(globalOrigin.X + point.X * uorsPerMeter, globalOrigin.Y + point.Y * uorsPerMeter, globalOrigin.Z + point.Z * uorsPerMeter);
            }
            return result;
        }

        private unsafe double MetricDistanceToMasterUnits(double distance)
        {
            double factor = DgnNativeMethods.GetUorPerMeter(DgnNativeMethods.GetModelInfo(m_modelRef)) / DgnNativeMethods.GetUorPerMaster(DgnNativeMethods.GetModelInfo(m_modelRef));
            return factor * distance;
        }

        /// <summary>
        /// A plain scale with no origin offset, which suits lengths such as radii but not
        /// positions.
        /// </summary>
        private unsafe double MetricDistanceToUORS(double distance)
        {
            return DgnNativeMethods.GetUorPerMeter(DgnNativeMethods.GetModelInfo(m_modelRef)) * distance;
        }

        private unsafe double UORSDistanceToMetric(double distance)
        {
            // The reciprocal of UORs per meter, so it undoes MetricDistanceToUORS for lengths.
            double factor = 1.0 / DgnNativeMethods.GetUorPerMeter(DgnNativeMethods.GetModelInfo(m_modelRef));
            return factor * distance;
        }

        private unsafe double MasterUnitToMetricDistance(double distance)
        {
            // Uses the inverse of the MetricDistanceToMasterUnits factor, turning master units
            // back into meters.
            double factor = DgnNativeMethods.GetUorPerMaster(DgnNativeMethods.GetModelInfo(m_modelRef)) / DgnNativeMethods.GetUorPerMeter(DgnNativeMethods.GetModelInfo(m_modelRef));
            return factor * distance;
        }

        private unsafe Bentley.DgnPlatform.DgnModelRef* GetModelRef()
        {
            return m_modelRef;
        }
        #endregion
    }

    internal class MstnManipulatorPreferences
    {
        #region Construction
        private MstnManipulatorPreferences()
        {
        }

        /// <summary>
        /// The private constructor makes this factory the only way to get preferences, and the
        /// private setter on ManipulatorFont means the font is set only here.
        /// </summary>
        internal static MstnManipulatorPreferences Create()
        {
            MstnManipulatorPreferences options = new MstnManipulatorPreferences();

            options.NormalManipulatorColor = TransparentColor.FromRgb(255, 128, 0);
            options.ReadOnlyManipulatorColor = TransparentColor.FromArgb(System.Drawing.Color.LightGray);
            options.SelectedInPropertyPaneManipulatorColor = TransparentColor.White;
            options.SelectedManipulatorColor = TransparentColor.Orange;
            options.PassiveManipulatorColor = TransparentColor.Red;
            options.ManipulatorFont = "Arial";
            options.ManipulatorFontSize = 1.0;
            options.ManipulatorSize = 10;
            options.UseShadedManipulators = true;
            options.ManipulatorTransparency = 30;

            return options;
        }
        #endregion

        #region Public properties
        public TransparentColor NormalManipulatorColor { get; set; }

        public TransparentColor ReadOnlyManipulatorColor { get; set; }

        public TransparentColor SelectedInPropertyPaneManipulatorColor { get; set; }

        public TransparentColor SelectedManipulatorColor { get; set; }

        /// <summary>
        /// Backed by an explicit field rather than an auto-property, with a public getter and
        /// setter.
        /// </summary>
        public TransparentColor PassiveManipulatorColor { get { return m_passiveManipulatorColor; } set { m_passiveManipulatorColor = value; } }

        public string ManipulatorFont { get { return m_manipulatorFont; } private set { m_manipulatorFont = value; } }

        public double ManipulatorFontSize { get; set; }

        public double ManipulatorSize { get; set; }

        public bool UseShadedManipulators { get; set; }

        public double ManipulatorTransparency { get; set; }
        #endregion

        #region Private variables
        private TransparentColor m_passiveManipulatorColor;
        private string m_manipulatorFont;
        #endregion
    }
}
