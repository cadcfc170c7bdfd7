/*
 * Draws compass markers that show the view's orientation: a tinted disc with a centre dot, plus
 * ticks or guide lines coloured per axis. Sizes are given as a fixed amount divided by the
 * viewport's scale, so the graphics are sized to the current view on each call. Every draw step is
 * preceded by a SetSymbology call on the viewport, so the order of those calls decides the colour,
 * transparency and weight of each piece. Colours are kept in fields, can be changed through the
 * properties and are read when drawing, so a change applies to the next draw.
 */
using System;

using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
{
    public class Compass
    {
        private enum Style
        {
            Solid = 0,

            Dashed = 5
        }

        /// <summary>
        /// Line weights passed to SetSymbology as int; axis ticks and the arrow use Normal when
        /// compassRadius is 20 or less and VeryBold above that.
        /// </summary>
        private enum Weight
        {
            Thin = 1,

            Normal = 2,

            Bold = 3,

            VeryBold = 4,

            FatDot = 8
        }

        /// <summary>
        /// Per-axis and fill colours read by the draw methods, changeable through the public
        /// properties.
        /// </summary>
        private TransparentColor m_xAxisColor = TransparentColor.FromArgb(System.Drawing.Color.LightCoral);
        private TransparentColor m_yAxisColor = TransparentColor.FromArgb(System.Drawing.Color.YellowGreen);
        private TransparentColor m_zAxisColor = TransparentColor.FromArgb(System.Drawing.Color.Purple);
        private TransparentColor m_fillColor = TransparentColor.FromArgb(System.Drawing.Color.CornflowerBlue);
        private TransparentColor m_dynamicsStandardColor = TransparentColor.FromArgb(System.Drawing.Color.Silver);
        private TransparentColor m_dynamicsHiliteColor = TransparentColor.FromArgb(System.Drawing.Color.WhiteSmoke);
        private TransparentColor m_dynamicsLockedColor = TransparentColor.FromArgb(System.Drawing.Color.Blue);

        public Compass() { }

        public TransparentColor XAxisColor
        {
            get { return m_xAxisColor; }
            set { m_xAxisColor = value; }
        }

        public TransparentColor YAxisColor
        {
            get { return m_yAxisColor; }
            set { m_yAxisColor = value; }
        }

        public TransparentColor ZAxisColor
        {
            get { return m_zAxisColor; }
            set { m_zAxisColor = value; }
        }

        public TransparentColor FillColor
        {
            get { return m_fillColor; }
            set { m_fillColor = value; }
        }

        public TransparentColor DynamicsStandardColor
        {
            get { return m_dynamicsStandardColor; }
            set { m_dynamicsStandardColor = value; }
        }

        public TransparentColor DynamicsHiliteColor
        {
            get { return m_dynamicsHiliteColor; }
            set { m_dynamicsHiliteColor = value; }
        }

        public TransparentColor DynamicsLockedColor
        {
            get { return m_dynamicsLockedColor; }
            set { m_dynamicsLockedColor = value; }
        }
        /// <summary>
        /// Draws a flat compass at refPoint.Z: a disc, an outline and a centre dot, compassPoints
        /// evenly spaced ticks rotated by adjustmentAngle, an arrow pointing to +Y, and X and Y
        /// ticks in their own colours.
        /// </summary>
        public void DrawXYCompass(IDrawGeom drawGeom, IViewport viewport, DPoint3d refPoint, double adjustmentAngle, int compassPoints, double compassRadius)
        {
            // Scale the given radius to the view, e.g. 40 at scale 2 gives a disc of radius 20.
            double radius = compassRadius / viewport.Scale.X;

            // The filled disc uses transparency 150; the outline and a filled centre dot of one
            // tenth the radius follow at 50.
            viewport.SetSymbology(TransparentColor.FromTrgb(m_fillColor, 150), TransparentColor.FromTrgb(m_fillColor, 150), (int)Weight.Thin, 0);
            drawGeom.DrawArc2d(new DEllipse3d(refPoint.X, refPoint.Y, radius, 0, 0, radius), false, true, refPoint.Z);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_fillColor, 50), TransparentColor.FromTrgb(m_fillColor, 50), (int)Weight.Thin, 0);
            drawGeom.DrawArc2d(new DEllipse3d(refPoint.X, refPoint.Y, radius, 0, 0, radius), false, false, refPoint.Z);
            drawGeom.DrawArc2d(new DEllipse3d(refPoint.X, refPoint.Y, radius / 10, 0, 0, radius / 10), false, true, refPoint.Z);

            DPoint3d[] linePoints = new DPoint3d[2];
            // Ticks run from 0.8 to 1.2 times the radius, so they cross the disc edge.
            double tickInner = 0.8 * compassRadius / viewport.Scale.X;
            double tickOuter = 1.2 * compassRadius / viewport.Scale.X;
            double x, y;

            for (int i = 0; i < compassPoints; ++i)
            {
                // Tick i sits at i times 2π/compassPoints plus adjustmentAngle; with 4 points and
                // no adjustment the angles are 0, π/2, π and 3π/2. With compassPoints 0 the loop
                // does not run.
                double angle = (i * (2 * Math.PI / compassPoints)) + adjustmentAngle;

                x = refPoint.X + (tickInner * Math.Cos(angle));
                y = refPoint.Y + (tickInner * Math.Sin(angle));
                linePoints[0] = new DPoint3d(x, y, 0.0);

                x = refPoint.X + (tickOuter * Math.Cos(angle));
                y = refPoint.Y + (tickOuter * Math.Sin(angle));
                linePoints[1] = new DPoint3d(x, y, 0.0);

                drawGeom.DrawLineString2d(linePoints, refPoint.Z);
            }

            // The arrow shaft points straight to +Y, not rotated by adjustmentAngle, from
            // tickInner to 1.6 times the radius; boxDiffer, 0.4 times the radius, is how far each
            // head stroke reaches back.
            double boxIn = 1.6 * compassRadius / viewport.Scale.X;
            double boxDiffer = boxIn - tickOuter;

            viewport.SetSymbology(TransparentColor.FromTrgb(m_fillColor, 50), TransparentColor.FromTrgb(m_fillColor, 50), (int)(compassRadius <= 20 ? Weight.Normal : Weight.VeryBold), 0);
            double x1 = refPoint.X + (tickInner * Math.Cos(Math.PI / 2));
            double y1 = refPoint.Y + (tickInner * Math.Sin(Math.PI / 2));
            linePoints[0] = new DPoint3d(x1, y1, 0.0);
            double x2 = refPoint.X + (boxIn * Math.Cos(Math.PI / 2));
            double y2 = refPoint.Y + (boxIn * Math.Sin(Math.PI / 2));
            linePoints[1] = new DPoint3d(x2, y2, 0.0);
            drawGeom.DrawLineString2d(linePoints, refPoint.Z);

            // Both head strokes end at the shaft tip kept in linePoints[1] and start boxDiffer
            // below it, one to the left and one to the right, so each leans at 45 degrees.
            x1 = linePoints[1].X - boxDiffer;
            y1 = linePoints[1].Y - boxDiffer;
            linePoints[0] = new DPoint3d(x1, y1, 0.0);
            drawGeom.DrawLineString2d(linePoints, refPoint.Z);
            x2 = linePoints[1].X + boxDiffer;
            linePoints[0] = new DPoint3d(x2, y1, 0.0);
            drawGeom.DrawLineString2d(linePoints, refPoint.Z);

            // The X and Y axis ticks are drawn again over the regular ticks, at adjustmentAngle
            // and adjustmentAngle plus π/2, in their own colours and heavier weight.
            viewport.SetSymbology(TransparentColor.FromTrgb(m_xAxisColor, 50), TransparentColor.FromTrgb(m_xAxisColor, 50), (int)(compassRadius <= 20 ? Weight.Normal : Weight.VeryBold), 0);
            x = refPoint.X + (tickInner * Math.Cos(adjustmentAngle));
            y = refPoint.Y + (tickInner * Math.Sin(adjustmentAngle));
            linePoints[0] = new DPoint3d(x, y, 0.0);
            x = refPoint.X + (tickOuter * Math.Cos(adjustmentAngle));
            y = refPoint.Y + (tickOuter * Math.Sin(adjustmentAngle));
            linePoints[1] = new DPoint3d(x, y, 0.0);

            drawGeom.DrawLineString2d(linePoints, refPoint.Z);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_yAxisColor, 50), TransparentColor.FromTrgb(m_yAxisColor, 50), (int)(compassRadius <= 20 ? Weight.Normal : Weight.VeryBold), 0);
            x = refPoint.X + (tickInner * Math.Cos((Math.PI / 2) + adjustmentAngle));
            y = refPoint.Y + (tickInner * Math.Sin((Math.PI / 2) + adjustmentAngle));
            linePoints[0] = new DPoint3d(x, y, 0.0);
            x = refPoint.X + (tickOuter * Math.Cos((Math.PI / 2) + adjustmentAngle));
            y = refPoint.Y + (tickOuter * Math.Sin((Math.PI / 2) + adjustmentAngle));
            linePoints[1] = new DPoint3d(x, y, 0.0);

            drawGeom.DrawLineString2d(linePoints, refPoint.Z);
        }
        
        /// <summary>
        /// Draws a compass whose disc is built from the view rotation, while its ticks follow world
        /// +X and +Z out from refPoint.
        /// </summary>
        public void DrawXZCompass(IDrawGeom drawGeom, IViewport viewport, DPoint3d refPoint, double compassRadius)
        {
            double radius = compassRadius / viewport.Scale.X;

            DMatrix3d matrix = viewport.RotationMatrix;

            // Outside the top view the rotation matrix is inverted, and the disc is spanned by the
            // first two columns of the result; in the top view the matrix is used as it is.
            if (viewport.ViewRotation != ViewRotationType.Top)
                matrix.TryInvert(out matrix);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_fillColor, 150), TransparentColor.FromTrgb(m_fillColor, 150), (int)Weight.Thin, 0);
            drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * radius, matrix.ColumnY * radius), false, true);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_fillColor, 50), TransparentColor.FromTrgb(m_fillColor, 50), (int)Weight.Thin, 0);
            drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * radius, matrix.ColumnY * radius), false, false);
            drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * (radius / 10), matrix.ColumnY * (radius / 10)), false, true);

            DPoint3d[] linePoints = new DPoint3d[2];
            double tickInner = 0.8 * compassRadius / viewport.Scale.X;
            double tickOuter = 1.2 * compassRadius / viewport.Scale.X;

            // Axis ticks are 3D lines in world coordinates, 0.8 to 1.2 radii from refPoint, with X
            // along +X and Z along +Z.
            viewport.SetSymbology(TransparentColor.FromTrgb(m_xAxisColor, 50), TransparentColor.FromTrgb(m_xAxisColor, 50), (int)(compassRadius <= 20 ? Weight.Normal : Weight.VeryBold), 0);
            linePoints[0] = new DPoint3d(refPoint.X + tickInner, refPoint.Y, refPoint.Z);
            linePoints[1] = new DPoint3d(refPoint.X + tickOuter, refPoint.Y, refPoint.Z);
            drawGeom.DrawLineString3d(linePoints);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_zAxisColor, 50), TransparentColor.FromTrgb(m_zAxisColor, 50), (int)(compassRadius <= 20 ? Weight.Normal : Weight.VeryBold), 0);
            linePoints[0] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z + tickInner);
            linePoints[1] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z + tickOuter);
            drawGeom.DrawLineString3d(linePoints);
        }

        /// <summary>
        /// Same steps as DrawXZCompass, but the coloured ticks run along world +Y and +Z.
        /// </summary>
        public void DrawZYCompass(IDrawGeom drawGeom, IViewport viewport, DPoint3d refPoint, double compassRadius)
        {
            double radius = compassRadius / viewport.Scale.Y;

            DMatrix3d matrix = viewport.RotationMatrix;

            if (viewport.ViewRotation != ViewRotationType.Top)
                matrix.TryInvert(out matrix);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_fillColor, 150), TransparentColor.FromTrgb(m_fillColor, 150), (int)Weight.Thin, 0);
            drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * radius, matrix.ColumnY * radius), false, true);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_fillColor, 50), TransparentColor.FromTrgb(m_fillColor, 50), (int)Weight.Thin, 0);
            drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * radius, matrix.ColumnY * radius), false, false);
            drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * (radius / 10), matrix.ColumnY * (radius / 10)), false, true);

            DPoint3d[] linePoints = new DPoint3d[2];
            double tickInner = 0.8 * compassRadius / viewport.Scale.X;
            double tickOuter = 1.2 * compassRadius / viewport.Scale.X;

            viewport.SetSymbology(TransparentColor.FromTrgb(m_yAxisColor, 50), TransparentColor.FromTrgb(m_yAxisColor, 50), (int)(compassRadius <= 20 ? Weight.Normal : Weight.VeryBold), 0);
            linePoints[0] = new DPoint3d(refPoint.X, refPoint.Y + tickInner, refPoint.Z);
            linePoints[1] = new DPoint3d(refPoint.X, refPoint.Y + tickOuter, refPoint.Z);
            drawGeom.DrawLineString3d(linePoints);

            viewport.SetSymbology(TransparentColor.FromTrgb(m_zAxisColor, 50), TransparentColor.FromTrgb(m_zAxisColor, 50), (int)(compassRadius <= 20 ? Weight.Normal : Weight.VeryBold), 0);
            linePoints[0] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z + tickInner);
            linePoints[1] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z + tickOuter);
            drawGeom.DrawLineString3d(linePoints);
        }

        /// <summary>
        /// Draws a Z reference marker of fixed size, a disc of radius 20 divided by the X scale in
        /// the Z colour with a centre dot one fifth that size, plus guide lines in front, back,
        /// left and right views.
        /// </summary>
        public void DrawZReferenceCompass(IDrawGeom drawGeom, IViewport viewport, DPoint3d refPoint)
        {
            double radius = (20.0 / viewport.Scale.X);
            // Views other than top build the disc from the inverted rotation; the top view draws a
            // flat XY circle at refPoint.Z.
            if (viewport.ViewRotation != ViewRotationType.Top)
            {
                DMatrix3d matrix = viewport.RotationMatrix;
                matrix.TryInvert(out matrix);

                viewport.SetSymbology(TransparentColor.FromTrgb(m_zAxisColor, 150), TransparentColor.FromTrgb(m_zAxisColor, 150), (int)Weight.Thin, 0);
                drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * radius, matrix.ColumnY * radius), false, true);

                viewport.SetSymbology(TransparentColor.FromTrgb(m_zAxisColor, 50), TransparentColor.FromTrgb(m_zAxisColor, 50), (int)Weight.Thin, 0);
                drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * radius, matrix.ColumnY * radius), false, false);
                drawGeom.DrawArc3d(new DEllipse3d(refPoint, matrix.ColumnX * (radius / 5), matrix.ColumnY * (radius / 5)), false, true);
            }
            else
            {
                viewport.SetSymbology(TransparentColor.FromTrgb(m_zAxisColor, 150), TransparentColor.FromTrgb(m_zAxisColor, 150), (int)Weight.Thin, 0);
                drawGeom.DrawArc2d(new DEllipse3d(refPoint.X, refPoint.Y, radius, 0, 0, radius), false, true, refPoint.Z);

                viewport.SetSymbology(TransparentColor.FromTrgb(m_zAxisColor, 50), TransparentColor.FromTrgb(m_zAxisColor, 50), (int)Weight.Thin, 0);
                drawGeom.DrawArc2d(new DEllipse3d(refPoint.X, refPoint.Y, radius, 0, 0, radius), false, false, refPoint.Z);
                drawGeom.DrawArc2d(new DEllipse3d(refPoint.X, refPoint.Y, radius / 5, 0, 0, radius / 5), false, true, refPoint.Z);
            }

            // In front and back views a level line at refPoint.Z runs from the viewport origin
            // across Delta.X in X, and a vertical line through refPoint spans one radius above and
            // below it. Both keep the last symbology set, the Z colour at 50.
            if ((viewport.ViewRotation == ViewRotationType.Back) || (viewport.ViewRotation == ViewRotationType.Front))
            {
                DPoint3d[] linePoints = new DPoint3d[2];
                linePoints[0] = new DPoint3d(viewport.Origin.X, viewport.Origin.Y, refPoint.Z);
                linePoints[1] = new DPoint3d(viewport.Origin.X + viewport.Delta.X, viewport.Origin.Y, refPoint.Z);
                drawGeom.DrawLineString3d(linePoints);
                linePoints[0] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z - radius);
                linePoints[1] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z + radius);
                drawGeom.DrawLineString3d(linePoints);
            }
            else if ((viewport.ViewRotation == ViewRotationType.Left) || (viewport.ViewRotation == ViewRotationType.Right))
            {
                DPoint3d[] linePoints = new DPoint3d[2];
                linePoints[0] = new DPoint3d(viewport.Origin.X, viewport.Origin.Y, refPoint.Z);
                linePoints[1] = new DPoint3d(viewport.Origin.X, viewport.Origin.Y + viewport.Delta.X, refPoint.Z);
                drawGeom.DrawLineString3d(linePoints);
                linePoints[0] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z - radius);
                linePoints[1] = new DPoint3d(refPoint.X, refPoint.Y, refPoint.Z + radius);
                drawGeom.DrawLineString3d(linePoints);
            }
        }
    }
}
