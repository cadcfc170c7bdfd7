/*
 * Keeps a square as a center point and side length over a raster in the design, sizes it from the
 * raster's extent through PdfHelper, and builds its closed five-vertex outline for both a
 * transient overlay preview and the raster's clip boundary. SetSize or SetGeometryFromVertices
 * must run before the outline is built, because size starts at zero and would give a degenerate
 * square. FitInsidePdf and SetGeometryFromVertices rewrite the same point and size that later
 * calls read.
 */
using Bentley.Interop.MicroStationDGN;

namespace KeyMapPdf
{
    public class ClipSquare
    {
        Point3d point;
        double size;

        /// <summary>
        /// Overlay preview container; hasTransient records that one was created.
        /// </summary>
        TransientElementContainer transient;
        bool hasTransient;

        private Point3d p3d(double x, double y, double z)
        {
            return new Point3d() { X = x, Y = y, Z = z };
        }

        public void SetPoint(Point3d point)
        {
            this.point = point;
        }
        public Point3d GetPoint()
        {
            return p3d(this.point.X, this.point.Y, this.point.Z);
        }

        public void SetSize(Raster pdfRaster, double sizePercentage)
        {
            this.size = PdfHelper.GetScaledPdfSize(pdfRaster, sizePercentage);
        }

        public double GetSize()
        {
            return this.size;
        }

        public void Clip(Raster pdfRaster, Application app)
        {
            Point3d[] points = CreateSquareVertices();

            ShapeElement square = app.CreateShapeElement1(null, ref points, MsdFillMode.msdFillModeNotFilled);
            square.Color = 0;
            square.LineWeight = 4;

            // The boundary is given in raster coordinates, and the view is then fitted.
            pdfRaster.SetClipBoundary(square, MsdReferenceSystem.msdRasterCoordinates);

            app.CadInputQueue.SendCommand("fit all;selview 1", false);
        }

        public Point3d[] CreateSquareVertices()
        {
            Point3d[] vertices = new Point3d[5];

            double x = this.point.X;
            double y = this.point.Y;
            double z = this.point.Z;

            // Half the side; e.g. center (10,20) and size 4 give s = 2 and corners (8,22),
            // (12,22), (12,18), (8,18).
            double s = this.size / 2;

            vertices[0] = p3d(x - s, y + s, z);
            vertices[1] = p3d(x + s, y + s, z);
            vertices[2] = p3d(x + s, y - s, z);
            vertices[3] = p3d(x - s, y - s, z);
            // Repeating the first corner closes the shape, so five vertices describe four sides.
            vertices[4] = vertices[0];

            return vertices;
        }

        public void CreateTransientSquare(Application app)
        {
            Point3d[] points = this.CreateSquareVertices();
            ShapeElement square = app.CreateShapeElement1(null, ref points, MsdFillMode.msdFillModeNotFilled);
            // Replaces any earlier container reference without resetting it.
            transient = app.CreateTransientElementContainer1(square, MsdTransientFlags.msdTransientFlagsDisplayOnlyForCurrentModel,
                MsdViewMask.msdViewMaskAll, MsdDrawingMode.msdDrawingModeOverlay);
            hasTransient = true;
        }

        public void ResetTransient()
        {
            // Reset leaves both the container and the flag set, so HasTransient stays true
            // afterwards.
            if (this.HasTransient())
            {
                this.transient.Reset();
            }
        }

        public bool HasTransient()
        {
            // True only when a container exists and the flag is set.
            return this.transient == null || !this.hasTransient ? false : true;
        }

        public void FitInsidePdf(Raster raster)
        {
            Point3d origin = raster.GeoReferenceInformation.Origin;
            double left = origin.X;
            double bottom = origin.Y;
            // Extent is used as width and height, so the right and top edges are the origin plus
            // the extent.
            double right = raster.GeoReferenceInformation.Extent.X;
            double top = raster.GeoReferenceInformation.Extent.Y;

            #region adjustment

            // Left is checked before right and top before bottom, so a square larger than the
            // raster ends flush with the left and top edges; Z is untouched. Example: origin
            // (100,200), extent (50,40), size 10 and center (98,238) move the center to (105,235).
            double adjustmentX = this.point.X - (this.size / 2);
            bool leftOutside = adjustmentX < origin.X;
            if (leftOutside)
            {
                this.point.X = left + (this.size / 2);
            }
            else
            {
                double adjustmentRight = (this.point.X + (this.size / 2));
                if (adjustmentRight > (left + right))
                {
                    this.point.X = (left + right) - (this.size / 2);
                }
            }

            double adjustmentTop = (this.point.Y + (this.size / 2));
            bool topOutside = adjustmentTop > (bottom + top);
            if (topOutside)
            {
                this.point.Y = (bottom + top) - (this.size / 2);
            }
            else
            {
                double adjustmentBottom = this.point.Y - (this.size / 2);
                if (adjustmentBottom < bottom)
                {
                    this.point.Y = bottom + (this.size / 2);
                }
            }
          
            #endregion
        }

        public void SetGeometryFromVertices(Point3d[] points)
        {
            Point3d lowerLeft = new Point3d()
            {
                X = points[0].X,
                Y = points[0].Y,
                Z = points[0].Z
            };
            Point3d TopRight = new Point3d()
            {
                X = points[0].X,
                Y = points[0].Y,
                Z = points[0].Z
            };

            // Only the first four points are scanned, so at least four are required; a fifth
            // closing point would only repeat the first.
            for (int i = 1; i < 4; i++)
            {
                if (points[i].X < lowerLeft.X)
                { lowerLeft.X = points[i].X; }
                if (points[i].Y < lowerLeft.Y)
                { lowerLeft.Y = points[i].Y; }

                if (points[i].X > TopRight.X)
                { TopRight.X = points[i].X; }
                if (points[i].Y > TopRight.Y)
                { TopRight.Y = points[i].Y; }
            }

            // The side comes from the width alone, and the center's Z is left as it was; e.g.
            // corners (8,22), (12,22), (12,18), (8,18) give size 4 and center (10,20).
            this.size = TopRight.X - lowerLeft.X;
            this.point.X = lowerLeft.X + (this.size / 2);
            this.point.Y = lowerLeft.Y + (this.size / 2);
        }
    }
}
