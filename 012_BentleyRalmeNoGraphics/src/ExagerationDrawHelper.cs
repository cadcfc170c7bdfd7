using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Class incapsulate helper methods for exaggeration drawing
    /// </summary>
    public sealed class ExagerationDrawHelper
        {
        /// <summary>
        /// Private constructor: the class only holds static helpers and constants and is never
        /// instantiated.
        /// </summary>
        private ExagerationDrawHelper () { }

        //View with exaggeration.
        /// <summary>
        /// ViewRatio.
        /// </summary>
        public const double ViewRatio = 14;

        /// <summary>
        /// Line color.
        /// </summary>
        public const int LineColorRGB = 0x0000ff00;

        /// <summary>
        /// Fill color.
        /// </summary>
        public const int FillColorRGB = 0x0000ff00;

        /// <summary>
        /// Line width for exaggeration lines in Exaggeration civil commands.
        /// </summary>
        public const int LineWidth = 2;

        /// <summary>
        /// Line pattern for exaggeration lines in Exaggeration civil commands.
        /// </summary>
        public const int LinePattern = 0;

        /// <summary>
        /// The value of small size.
        /// </summary>
        public const double SmallSize = 1.5;

        public const double StrokeTolerance = 0.001;

        public const int MaxLineWidth = 31;

        private const double ArrowRatio = 5.0;

        /// <summary>
        /// Draws a single Line
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="startPoint">StartPoint</param>
        /// <param name="endpoint">EndPoint</param>
        public static void DrawSingleArrowLine (IDrawGeom drawGeom,
                                                IViewport vp,
                                                DPoint3d startPoint,
                                                DPoint3d endpoint)
            {
            // Always draws the arrowhead, which sits on the end point because DrawArrowHead takes
            // the second point as its tip.
            DrawSingleLineExt (drawGeom, vp, startPoint, endpoint, true);
            }

        /// <summary>
        /// Draws a single Line
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="startPoint">StartPoint</param>
        /// <param name="endpoint">EndPoint</param>
        /// <param name="isArrowHead">is is arrowhead required</param>
        public static void DrawSingleLineExt (IDrawGeom drawGeom,
                                              IViewport vp,
                                              DPoint3d startPoint,
                                              DPoint3d endpoint,
                                              bool isArrowHead)
            {
            // Only the viewport is checked; a null drawGeom fails at the first draw call instead.
            if (vp == null)
                {
                throw new ArgumentNullException ("vp");
                }
            // The two-element order matters: the arrowhead overload treats index 1 as the tip and
            // index 0 as the tail.
            DPoint3d[] linePoints = new DPoint3d[2];
            linePoints[0] = startPoint;
            linePoints[1] = endpoint;
            drawGeom.DrawLineString3d (linePoints);
            if (isArrowHead)
                DrawArrowHead (drawGeom, vp, linePoints, true);
            }

        /// <summary>
        /// Draws a circle.
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="center">Arc center</param>
        /// <param name="radius">Arc radius</param>
        public static void DrawCircle (IDrawGeom drawGeom, IViewport vp, DPoint3d center, double radius)
            {
            DPlacementZX axes = new DPlacementZX (center);
            Angle beginangle = Angle.FromRadians (0);
            Angle sweepangle = Angle.FromRadians (2 * Math.PI);
            //Exaggeration value
            double exaggeration = vp.Scale.Y / vp.Scale.X;
            // The Y radius is divided by the exaggeration so the circle looks round once the view
            // stretches Y. With Scale.Y 10 and Scale.X 1, a radius of 5 becomes a 5 by 0.5 ellipse
            // in world units.
            DEllipse3d arc = new DEllipse3d (axes, radius, radius / exaggeration, beginangle, sweepangle);
            drawGeom.DrawArc2d (arc, false, false, 0);
            }

        /// <summary>
        /// returns the width of an arrow
        /// </summary>
        /// <param name="vp">Viewport object</param>
        public static double GetArrowWidth (IViewport vp)
            {
            // With a positive X scale the width is a fixed screen size: 5 divided by the scale, so
            // at scale 2 the width is 2.5 world units.
            if (0 < vp.Scale.X)
                return ArrowRatio / vp.Scale.X;

            // Fallback when the X scale is zero or negative: the size follows the view diagonal,
            // capped once the diagonal reaches 50. A diagonal of 25 gives 0.5 * 3.5 = 1.75 and a
            // width of 0.175; any diagonal of 50 or more gives 0.35.
            double imbalance = Math.Min (Math.Sqrt (vp.Delta.X * vp.Delta.X + vp.Delta.Y * vp.Delta.Y) / 50, 1) * 3.5;
            return 0.1 * imbalance;
            }

        /// <summary>
        /// Returns the height of an arrow
        /// </summary>
        /// <param name="vp">Viewport object</param>
        public static double GetArrowHeight (IViewport vp)
            {
            // The height is always five times the width, the same ratio DrawArrowHead uses, so
            // both stay in step.
            return ArrowRatio * GetArrowWidth (vp);
            }

        /// <summary>
        /// Draws the arrowhead over the line end
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="linePoints">linePoints</param>
        /// <param name="fill">Flag indicating if arrow should be filled or not</param>
        public static void DrawArrowHead (IDrawGeom drawGeom, IViewport vp, DPoint3d[] linePoints, bool fill)
            {
            // The line is built from tip to tail, so its direction points back along the shaft and
            // the wedge opens behind the tip.
            Line line = new Line (linePoints[1], linePoints[0]);

            DrawArrowHead (drawGeom, vp, linePoints[1], line.Direction, fill);
            }

        /// <summary>
        /// Draws the arrowhead over the line end
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="position">New position point</param>
        /// <param name="direction">Current line direction</param>
        /// <param name="fill">Flag indicating if arrow should be filled</param>
        public static void DrawArrowHead (IDrawGeom drawGeom, IViewport vp, DPoint3d position, double direction, bool fill)
            {
            // The direction is in world terms; it is mapped into the exaggerated view so the
            // arrowhead points along the line as it appears on screen.
            double exaggeration = vp.Scale.Y / vp.Scale.X;

            double width = GetArrowWidth (vp);
            double height = width * ArrowRatio;

            DPoint3d[] wedge = new DPoint3d[3];
            double exagDirection = Geometry.Helper.GetExaggeratedAngle (direction, exaggeration);

            // Half-angle of the wedge. With the height five times the width this is atan(0.2),
            // about 11.3 degrees either side of the line.
            double deltaAngle = Math.Atan (width / height);

            wedge[0] = Geometry.Helper.GetPointAtDistanceAndDirectionExaggeration (
                position, exagDirection - deltaAngle, height, exaggeration);
            // The tip sits in the middle of the three points, so a filled shape is a closed
            // triangle and an open one is a V.
            wedge[1] = position;
            wedge[2] = Geometry.Helper.GetPointAtDistanceAndDirectionExaggeration (
                position, exagDirection + deltaAngle, height, exaggeration);

            if (fill)
                drawGeom.DrawShape3d (wedge, true);
            else
                drawGeom.DrawLineString3d (wedge);
            }

        /// <summary>
        /// Draws a text string at the given position and given angle
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="text">Text to be drawn</param>
        /// <param name="textAngle">The text angle</param>
        /// <param name="justification">justification</param>
        /// <param name="location">Text location</param>
        /// <param name="belowTheLine">Flag, indicating if text should be drawn below the line or above</param>
        public static void DrawText (IDrawGeom drawGeom,
                                     IViewport vp,
                                     string text,
                                     double textAngle,
                                     TextJustification justification,
                                     DPoint3d location, bool belowTheLine)
            {
            // Fixed shifts: 1.25 view-relative units across the line, negative meaning below, and
            // 0.1 along it.
            if (belowTheLine)
                DrawText (drawGeom, vp, text, textAngle, justification, location, -1.25, 0.1);
            else
                DrawText (drawGeom, vp, text, textAngle, justification, location, 1.25, 0.1);
            }

        /// <summary>
        /// Draws a text string at the given position and given angle
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="text">Text to be drawn</param>
        /// <param name="textAngle">The text angle</param>
        /// <param name="justification">justification</param>
        /// <param name="location">Text location</param>
        /// <param name="traverseShift">The value of traverse text shift (i.g. above or below the line)</param>
        /// <param name="offsetShift">The value of offset text shift (i.g. the shift by the line)</param>
        public static void DrawText (IDrawGeom drawGeom,
                                     IViewport vp,
                                     string text,
                                     double textAngle,
                                     TextJustification justification,
                                     DPoint3d location, double traverseShift, double offsetShift)
            {
            DrawText (drawGeom, vp, text, textAngle, justification, location, traverseShift, offsetShift, false);
            }

        /// <summary>
        /// Draws a text string at the given position and given angle.
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="text">Text to be drawn</param>
        /// <param name="textAngle">The text angle</param>
        /// <param name="justification">justification</param>
        /// <param name="location">Text location</param>
        /// <param name="traverseShift">The value of traverse text shift (i.g. above or below the line)</param>
        /// <param name="offsetShift">The value of offset text shift (i.g. the shift by the line)</param>
        /// <param name="rotateToView">Flag, indicating text to be drawn upside down or regular</param>
        public static void DrawText (IDrawGeom drawGeom,
                                     IViewport vp,
                                     string text,
                                     double textAngle,
                                     TextJustification justification,
                                     DPoint3d location, double traverseShift, double offsetShift, bool rotateToView)
            {
            // Wraps the string in a function so every overload shares one body; the text is only
            // read after the visibility check.
            DrawText (drawGeom, vp, () => text, textAngle, justification, location, traverseShift, offsetShift, rotateToView);
            }

        /// <summary>
        /// Draws a text string at the given position and given angle.
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="GetText">function to get text to be drawn</param>
        /// <param name="textAngle">The text angle</param>
        /// <param name="justification">justification</param>
        /// <param name="location">Text location</param>
        /// <param name="traverseShift">The value of traverse text shift (i.g. above or below the line)</param>
        /// <param name="offsetShift">The value of offset text shift (i.g. the shift by the line)</param>
        /// <param name="rotateToView">Flag, indicating text to be drawn upside down or regular</param>
        public static void DrawText (IDrawGeom drawGeom,
                                     IViewport vp,
                                     Func<string> GetText,
                                     double textAngle,
                                     TextJustification justification,
                                     DPoint3d location, double traverseShift, double offsetShift, bool rotateToView)
            {
            // Draw with exageration
            DPoint3d textSize = new DPoint3d (10, 10, 0);
            // Both text dimensions divide by Scale.X, not Scale.Y; the Y stretch is undone later
            // through the matrix.
            DPoint3d scale = vp.Scale;
            textSize.X /= scale.X;
            textSize.Y /= scale.X;
            double pixelSize = vp.GetPixelSizeAtPoint (location);

            double exageration = scale.Y / scale.X;

            // Shifts are relative to the view diagonal, so labels keep the same spacing on screen
            // at any zoom. A diagonal of 280 makes one shift unit 2 world units.
            double viewRatio = Math.Sqrt (vp.Delta.X * vp.Delta.X + vp.Delta.Y * vp.Delta.Y);
            viewRatio /= 140.0;

            double correctedAngle = textAngle;
            DVector3d dirVector = LinearGeometry.Helper.GetDVector3d (correctedAngle, 1.0);
            // Stretches the direction's Y by the exaggeration to get the angle the line shows on
            // screen, not its world angle.
            dirVector.Y *= exageration;
            correctedAngle = LinearGeometry.Helper.GetVectorDirection (dirVector);

            //Check for text upside down, if yes - rotate it
            int traverseShiftKoef;
            // An on-screen angle between 90 and 270 degrees would read upside down, so it is
            // turned half a circle and the across-line shift is mirrored to keep the label on the
            // chosen side.
            if (correctedAngle >= Math.PI / 2 && correctedAngle <= 3 * Math.PI / 2)
                {
                correctedAngle += Math.PI;
                BCMath.NormalizeAngle (correctedAngle);
                traverseShiftKoef = -1;
                }
            else
                {
                traverseShiftKoef = 1;
                }

            if (rotateToView)
                {
                DVector3d view_axis;
                Angle view_angle;
                vp.RotationMatrix.ToAxisAndAngleOfRotation (out view_axis, out view_angle);
                // When the view itself is turned more than a quarter circle, the text is flipped
                // again so it reads right in that view.
                if (view_angle.Radians >= Math.PI / 2 && view_angle.Radians <= 3 * Math.PI / 2)
                    {
                    correctedAngle += Math.PI;
                    BCMath.NormalizeAngle (correctedAngle);
                    }
                }

            // The across-line shift starts from the unexaggerated text angle, not the corrected
            // one; the exaggeration is applied by the point helper.
            double traverseAngle = textAngle + traverseShiftKoef * (Math.PI / 2);
            BCMath.NormalizeAngle (traverseAngle);

            DPoint3d traverseShiftLocation = Geometry.Helper.GetPointAtDistanceAndDirectionExaggeration (location, traverseAngle, viewRatio * traverseShift, exageration);

            traverseShiftLocation = Geometry.Helper.GetPointAtDistanceAndDirectionExaggeration (traverseShiftLocation, textAngle, viewRatio * offsetShift, exageration);

            DRange3d textRangeWorld = DRange3d.FromPoint (traverseShiftLocation);
            // A box of 100 pixels each side of the anchor is tested against the viewport; if none
            // of it is in view, nothing is drawn and GetText is never called.
            textRangeWorld.Extend ((DPoint3d) (traverseShiftLocation - (DPoint3d) new DVector2d (100 * pixelSize, 100 * pixelSize)));
            textRangeWorld.Extend (traverseShiftLocation + (DPoint3d) new DVector2d (100 * pixelSize, 100 * pixelSize));
            DRange3d textRangeView;
            if (!vp.GetRangeInViewportFromRange (textRangeWorld, out textRangeView))
                return;

            TextString textString = new TextString (GetText (), traverseShiftLocation, textSize);

            DMatrix3d matrix = DMatrix3d.Rotation (2, Angle.FromRadians (correctedAngle));
            // Shrinks the text's Y row by the exaggeration so glyphs keep their shape after the
            // view stretches Y.
            matrix.ScaleRowsInPlace (1.0, 1.0 / exageration, 1.0);

            textString.Matrix = matrix;
            textString.Justification = justification;
            drawGeom.DrawTextString (textString);
            }
        /// <summary>
        /// Draws a text string at the given position and given angle.
        /// </summary>
        /// <param name="drawGeom">DrawGeom, existing output context</param>
        /// <param name="vp">Viewport object</param>
        /// <param name="GetText">function to get text to be drawn</param>
        /// <param name="justification">justification</param>
        /// <param name="location">Text location</param>
        /// <param name="traverseShift">The value of traverse text shift (i.g. above or below the line)</param>
        /// <param name="offsetShift">The value of offset text shift (i.g. the shift by the line)</param>
        public static void DrawText3d (IDrawGeom drawGeom,
                             IViewport vp,
                             Func<string> GetText,
                             TextJustification justification,
                             DPoint3d location, double traverseShift, double offsetShift)
            {
            // Draw with exageration
            DPoint3d textSize = new DPoint3d (10, 10, 0);
            DPoint3d scale = vp.Scale;
            // The size is in screen terms: 10 units divided by the X scale, the same as the 2d
            // overload.
            textSize.X /= scale.X;
            textSize.Y /= scale.X;
            double pixelSize = vp.GetPixelSizeAtPoint (location);

            DPoint3d traverseShiftLocation = location;

            DPoint3d origin = traverseShiftLocation;
            double traverseShiftcoeff = Math.Sqrt (vp.Delta.X * vp.Delta.X + vp.Delta.Y * vp.Delta.Y);
            traverseShiftcoeff /= 140.0;

            // Both shifts move the origin straight up in world Y, scaled by the view diagonal over
            // 140; there is no text angle here.
            origin.Y += (offsetShift * traverseShiftcoeff);
            origin.Y += (traverseShift * traverseShiftcoeff);

            // create text local axes
            DMatrix3d matrix = vp.RotationMatrix;
            // The transpose of the view rotation gives text axes that face the viewer.
            DMatrix3d modedMatrix = matrix.Transpose ();

            // transform origin from world frame to local
            DTransform3d conv = DTransform3d.FromMatrixAndFixedPoint (modedMatrix, traverseShiftLocation);
            DPoint3d newOrigin;
            // The shifted origin is turned about the unshifted location, so the offset follows the
            // view's up direction.
            conv.Multiply(out newOrigin, origin);

            DRange3d textRangeWorld = DRange3d.FromPoint (newOrigin);
            textRangeWorld.Extend ((DPoint3d) (newOrigin - (DPoint3d) new DVector2d (100 * pixelSize, 100 * pixelSize)));
            textRangeWorld.Extend (newOrigin + (DPoint3d) new DVector2d (100 * pixelSize, 100 * pixelSize));
            DRange3d textRangeView;
            if (!vp.GetRangeInViewportFromRange (textRangeWorld, out textRangeView))
                return;

            // Passes true as the last argument so the TextString is marked 3d and uses the
            // view-facing matrix.
            TextString textString = new TextString (GetText (), newOrigin, modedMatrix, textSize, true);
            drawGeom.DrawTextString (textString);
            }
        }
    }
