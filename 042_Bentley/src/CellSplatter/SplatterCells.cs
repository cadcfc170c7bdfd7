using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using CellSplatterData;
using Point3d = Bentley.Interop.MicroStationDGN.Point3d;


namespace CellSplatter
{
    /// <summary>
    /// Places symbols from a cell library, either scattered inside a polygon or at one point,
    /// through the MicroStation COM application.
    /// </summary>
    public class SplatterCells
    {

        /// <summary>
        /// The polygon points must already be in master units, because the random origins go
        /// straight to CreateCellElement2. An empty list throws at the first index read.
        /// </summary>
        public static void PlaceCells(CellSplatterFormData cellSplatterFormData, CellData cellData, List<DPoint3d> poloygonPoints)
        {
            // The library is attached before any cell is created so that CellName can be found.
            Utilities.ComApp.AttachCellLibrary(cellData.CellLibraryPath, MsdConversionMode.Never);

            // get the min and max X cood values and min and max Y cood values from the polygon for use when placing the cells randomly
            double minX = poloygonPoints[0].X;
            double maxX = poloygonPoints[0].X;
            double minY = poloygonPoints[0].Y;
            double maxY = poloygonPoints[0].Y;


            // This is the axis-aligned bounding box of the outline. Random candidates are drawn
            // inside it, then tested against the true polygon.
            foreach (var point in poloygonPoints)
            {
                if (point.X <= minX) minX = point.X;
                if (point.X >= maxX) maxX = point.X;
                if (point.Y <= minY) minY = point.Y;
                if (point.Y >= maxY) maxY = point.Y;
            }

            // An outline whose points all lie on one line has no interior, so nothing can be placed.
            if (!HasInterior(poloygonPoints)) return;

            // create a random number generator
            var rand = new Random((int)DateTime.Now.Ticks);

            // create a polygon to check if point is within for cell placement
            var polygon = new Polygon(poloygonPoints);

            // create the cells the specified number
            for (var i = 0; i < cellSplatterFormData.Quanity;)
            {
                // create a point
                var pointX = GetRandomDouble(rand, minX, maxX);
                var pointY = GetRandomDouble(rand, minY, maxY);
                var point = new DPoint3d(pointX, pointY);
                var thePoint = new Point3d();
                thePoint.X = pointX;
                thePoint.Y = pointY;

                // The counter advances only after a cell has been added. A candidate that falls
                // outside or lands on the edge is simply redrawn, so Quanity counts placed
                // cells; an exception ends placement. A Quanity of zero or less places nothing.
                try
                {
                    // Only a strict In result places a cell. A point classified as On the boundary
                    // is treated as a miss.
                    if (polygon.PointInOnOutXY(point) == CurveVector.InOutClassification.In)
                    {
                        double scale = cellSplatterFormData.Scale;
                        var rotation = 0.0;
                        if (cellSplatterFormData.RandomScale)
                        {
                            // The scale is drawn uniformly between Scale and MaximumScale, the
                            // same helper as for the coordinates.
                            scale = GetRandomDouble(rand, cellSplatterFormData.Scale, cellSplatterFormData.MaximumScale);
                        }
                        if (cellSplatterFormData.RandomAngle)
                        {
                            // Rotation is in radians over a full turn, 0 up to but not including
                            // 2π.
                            rotation = GetRandomDouble(rand, 0, 2 * Math.PI);
                        }
                        var theScale = new Point3d();
                        theScale.X = scale;
                        theScale.Y = scale;
                        // Z scale stays at 1, so only the plan size of the symbol changes.
                        theScale.Z = 1;
                        // Axis index 2 is the Z axis, so symbols turn within the XY plane.
                        var theRotation = Utilities.ComApp.Matrix3dFromAxisAndRotationAngle(2, rotation);
                        var cell = Utilities.ComApp.CreateCellElement2(cellData.CellName, ref thePoint, ref theScale, true, ref theRotation);


                        // Add the element to the model
                        Utilities.ComApp.ActiveModelReference.AddElement(cell);
                        cell.Redraw(MsdDrawingMode.Normal);
                        i++;
                    }

                }
                catch (Exception ex)
                {
                    // The message is discarded and placement stops.
                    var x = ex.Message;
                    break;
                }

            }
        }

        /// <summary>
        /// The point arrives in units of resolution and is divided down to master units here. Scale
        /// is fixed at Scale and rotation at zero.
        /// </summary>
        public static void PlaceCell(CellSplatterFormData cellSplatterFormData, CellData cellData, DPoint3d dPoint3d)
        {

            var scale = cellSplatterFormData.Scale;
            double rotation = 0;
            // For example, with 1000 UORs per master unit an X of 5000 becomes 5.
            var workingUnit = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            var thePoint = new Point3d
            {
                X = dPoint3d.X / workingUnit,
                Y = dPoint3d.Y / workingUnit,
                Z = dPoint3d.Z / workingUnit
            };
            try
            {
                Utilities.ComApp.AttachCellLibrary(cellData.CellLibraryPath, MsdConversionMode.Never);
                var theScale = new Point3d();
                theScale.X = scale;
                theScale.Y = scale;
                theScale.Z = 1;
                var theRotation = Utilities.ComApp.Matrix3dFromAxisAndRotationAngle(2, rotation);
                var cell = Utilities.ComApp.CreateCellElement2(cellData.CellName, ref thePoint, ref theScale, true, ref theRotation);
                // Add the element to the model
                Utilities.ComApp.ActiveModelReference.AddElement(cell);
                cell.Redraw(MsdDrawingMode.Normal);
            }
            catch (Exception ex)
            {
                var x = ex.Message;
            }

        }

        /// <summary>
        /// Divides X and Y by UorPerMaster, so 12000 UORs at 1000 per master gives 12. Z is dropped
        /// and becomes 0.
        /// </summary>
        public static List<DPoint3d> ConvertUnitsOfResolutionToFeet(DPoint3d[] points)
        {
            var listOfPolygonPoints = new List<DPoint3d>();
            var modelToFeet = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            foreach (var thePoint in points)
            {
                var dPoint3d = new DPoint3d(thePoint.X/ modelToFeet, thePoint.Y/ modelToFeet);
                listOfPolygonPoints.Add(dPoint3d);
            }

            return listOfPolygonPoints;
        }

        private static bool HasInterior(List<DPoint3d> points)
        {
            for (var k = 2; k < points.Count; k++)
            {
                var cross = (points[k - 1].X - points[0].X) * (points[k].Y - points[0].Y) -
                            (points[k - 1].Y - points[0].Y) * (points[k].X - points[0].X);
                if (cross != 0) return true;
            }
            return false;
        }

        private static double GetRandomDouble(Random random, double minimum, double maximum)
        {
            // Maps NextDouble's [0,1) range onto [minimum, maximum). For example, 0.25 with a
            // range of 2 to 10 gives 4.
            return random.NextDouble() * (maximum - minimum) + minimum;
        }


        /// <summary>
        /// Determines if given points are inside polygon or not
        /// </summary>
        /// <param name="vertices">the vertices of polygon</param>
        /// <param name="point">given point</param>
        /// <returns>is given point inside polygon or not</returns>
        public static bool IsPointInPolygon(Point3d point, Point3d[] vertices)
        {
            // This is an even-odd ray test. Each edge crossing the horizontal line through the
            // point, to its left, flips the result. An empty array returns false.
            var result = false;
            var j = vertices.Count() - 1;
            for (var i = 0; i < vertices.Count(); i++)
            {
                // The half-open Y test counts a shared vertex once, and it also skips horizontal
                // edges, so the division below never divides by zero.
                if (vertices[i].Y < point.Y && vertices[j].Y >= point.Y ||
                    vertices[j].Y < point.Y && vertices[i].Y >= point.Y)
                {
                    if (vertices[i].X +
                        (point.Y - vertices[i].Y) / (vertices[j].Y - vertices[i].Y) * (vertices[j].X -
                                                                                       vertices[i].X) <
                        point.X)
                    {
                        result = !result;
                    }
                }
                // j trails i, so the first edge joins the last vertex back to the first.
                j = i;
            }
            return result;
        }
    }

}
