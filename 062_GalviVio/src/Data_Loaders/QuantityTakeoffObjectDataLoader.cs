/*
 * Fills a QuantityTakeoffObjectData for one drawing object. LoadGeometryData sets its count,
 * sample points, length and area. The station-offset loaders project those sample points onto a
 * baseline alignment to get a station range and an offset range, so they only see points once
 * DataPoints has been filled. The XData loaders copy raw extended-data values into their holder
 * objects. Sample points come from CollectPoints, which picks a method by entity type and
 * otherwise explodes the entity and recurses into the pieces, all inside a lock on the active
 * document and a transaction on its database.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using GalviVio.Data_Classes;
using System.Drawing;
using System.Windows.Forms;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace GalviVio.Data_Loaders
{
    internal class QuantityTakeoffObjectDataLoader
    {
        /// <summary>
        /// When true, GetObjectDataPoints draws a magenta point entity at every collected sample in
        /// the current space, so the sampling can be seen in the drawing; when false nothing is
        /// written.
        /// </summary>
        private static bool debug = false;

        /// <summary>
        /// Keeps the lowest and highest station and the most negative and most positive signed
        /// offset over all sample points. For example, points at stations 120, 80 and 150 with
        /// offsets -5, 3 and 2 give StartStation 80, EndStation 150, MinOffset -5 and MaxOffset 3.
        /// </summary>
        internal static void LoadMinMaxStationAndOffset(Alignment baselineAlignment, QuantityTakeoffObjectData quantityTakeoffObjectData)
        {
            double station = 0;
            double offset = 0;

            double tempMinStation = 0;
            double tempMaxStation = 0;
            double tempMinOffset = 0;
            double tempMaxOffset = 0;

            // Seeds the extremes from the first point that projects, so the zero starting values
            // never win a comparison.
            bool firstSet = true;

            // With no sample points the data object is left untouched.
            if (quantityTakeoffObjectData.DataPoints.Count > 0)
            {
                foreach (Point3d dataPoint in quantityTakeoffObjectData.DataPoints)
                {
                    try
                    {
                        // StationOffset fills station and offset through ref. A point the
                        // alignment cannot project throws, and the catch below skips only that
                        // point.
                        baselineAlignment.StationOffset(dataPoint.X, dataPoint.Y, ref station, ref offset);
                        // Passes the raw station through the alignment's station string with
                        // equations and back through Utilities.ConvertStationToDouble, so the
                        // comparisons use that converted value rather than the raw distance.
                        station = Utilities.ConvertStationToDouble(baselineAlignment.GetStationStringWithEquations(station));

                        if (firstSet)
                        {
                            tempMinStation = station;
                            tempMaxStation = station;
                            tempMinOffset = offset;
                            tempMaxOffset = offset;

                            firstSet = false;
                        }

                        if (station <= tempMinStation)
                        {
                            tempMinStation = station;
                        }

                        if (station >= tempMaxStation)
                        {
                            tempMaxStation = station;
                        }

                        if (offset <= tempMinOffset)
                        {
                            tempMinOffset = offset;
                        }

                        if (offset >= tempMaxOffset)
                        {
                            tempMaxOffset = offset;
                        }
                    }
                    catch (Exception) { }
                }

                // If every point threw, none of the four properties is changed.
                if (firstSet) { return; }

                quantityTakeoffObjectData.StartStation = tempMinStation;
                quantityTakeoffObjectData.EndStation = tempMaxStation;
                quantityTakeoffObjectData.MinOffset = tempMinOffset;
                quantityTakeoffObjectData.MaxOffset = tempMaxOffset;
            }
        }

        /// <summary>
        /// Works like LoadMinMaxStationAndOffset, except that offsets are compared by magnitude but
        /// stored with their sign: offsets -5, 3 and 2 give MinOffset 2 and MaxOffset -5. Because
        /// the tests use &lt;= and &gt;=, a later point of equal magnitude replaces an earlier one,
        /// so -3 followed by 3 leaves 3.
        /// </summary>
        internal static void LoadMinMaxStationAndOffsetAbs(Alignment baselineAlignment, QuantityTakeoffObjectData quantityTakeoffObjectData)
        {
            double station = 0;
            double offset = 0;

            double tempMinStation = 0;
            double tempMaxStation = 0;
            double tempMinOffset = 0;
            double tempMaxOffset = 0;

            bool firstSet = true;

            if (quantityTakeoffObjectData.DataPoints.Count > 0)
            {
                foreach (Point3d dataPoint in quantityTakeoffObjectData.DataPoints)
                {
                    try
                    {
                        baselineAlignment.StationOffset(dataPoint.X, dataPoint.Y, ref station, ref offset);
                        station = Utilities.ConvertStationToDouble(baselineAlignment.GetStationStringWithEquations(station));

                        if (firstSet)
                        {
                            tempMinStation = station;
                            tempMaxStation = station;
                            tempMinOffset = offset;
                            tempMaxOffset = offset;

                            firstSet = false;
                        }

                        if (station <= tempMinStation)
                        {
                            tempMinStation = station;
                        }

                        if (station >= tempMaxStation)
                        {
                            tempMaxStation = station;
                        }

                        if (Math.Abs(offset) <= Math.Abs(tempMinOffset))
                        {
                            tempMinOffset = offset;
                        }

                        if (Math.Abs(offset) >= Math.Abs(tempMaxOffset))
                        {
                            tempMaxOffset = offset;
                        }
                    }
                    catch (Exception) { }
                }

                if (firstSet) { return; }

                quantityTakeoffObjectData.StartStation = tempMinStation;
                quantityTakeoffObjectData.EndStation = tempMaxStation;
                quantityTakeoffObjectData.MinOffset = tempMinOffset;
                quantityTakeoffObjectData.MaxOffset = tempMaxOffset;
            }
        }

        /// <summary>
        /// Counts the object once and records its sample points, its length (a curve's full length) and its area
        /// (a closed curve's or a hatch's); other objects keep zero length and area.
        /// </summary>
        internal static void LoadGeometryData(DBObject dbObject, QuantityTakeoffObjectData quantityTakeoffObjectData)
        {
            // Every object counts as one item, whatever its type.
            quantityTakeoffObjectData.Count = 1;
            // Needs an active document, because point collection locks it and opens its current
            // space.
            quantityTakeoffObjectData.DataPoints = GetObjectDataPoints(dbObject);

            if (dbObject is Curve curve)
            {
                quantityTakeoffObjectData.Length = curve.GetDistanceAtParameter(curve.EndParam);
                if (curve.Closed)
                {
                    // An open curve does not set Area here, so Area keeps whatever value the data
                    // object already held.
                    quantityTakeoffObjectData.Area = curve.Area;
                }
            }
            else if (dbObject is Hatch hatch)
            {
                quantityTakeoffObjectData.Area = hatch.Area;
            }
        }

        /// <summary>
        /// Appends every value of the object's XData under the application name below to the
        /// holder's list, in stored order; the first value is the application-name entry itself. An
        /// object without that XData adds nothing. The list is not cleared first, so a second call
        /// on the same holder duplicates the values.
        /// </summary>
        internal static void LoadEntityManagerXData(DBObject dbObject, EntityManagerXData entityManagerXData)
        {
            ResultBuffer resultBuffer = dbObject.GetXDataForApplication("ZalroRa");

            if (resultBuffer != null)
            {
                // Working with entity manager data
                ResultBufferEnumerator resultBufferEnumerator = resultBuffer.GetEnumerator();

                while (resultBufferEnumerator.MoveNext())
                {
                    TypedValue typedValue = resultBufferEnumerator.Current;
                    entityManagerXData.EntityManagerXDataList.Add(typedValue);
                }
            }
        }

        /// <summary>
        /// Follows the same pattern as LoadEntityManagerXData, for the pay item XData application.
        /// </summary>
        internal static void LoadEntityPayItemXData(DBObject dbObject, EntityPayItemXData payItemXData)
        {
            ResultBuffer resultBuffer = dbObject.GetXDataForApplication("AeccUiQTOEntityPayItemData");

            // If the object has pay item data xrecord, record the value here
            if (resultBuffer != null)
            {
                // Working with entity pay item data
                ResultBufferEnumerator resultBufferEnumerator = resultBuffer.GetEnumerator();

                while (resultBufferEnumerator.MoveNext())
                {
                    TypedValue typedValue = resultBufferEnumerator.Current;
                    payItemXData.EntityPayItemDataList.Add(typedValue);
                }
            }
        }

        /// <summary>
        /// Follows the same pattern again, for pay item formula parameters; values accumulate on
        /// the holder across calls.
        /// </summary>
        internal static void LoadPayItemFormulaParametersXData(DBObject dbObject, PayItemFormulaParametersXData formulaParameterXData)
        {
            ResultBuffer resultBuffer = dbObject.GetXDataForApplication("AeccUiQTOPayItemFormulaParameters");

            // If the object has pay item formula parameters, record the values here
            if (resultBuffer != null)
            {
                // Working with pay item formula parameters
                ResultBufferEnumerator resultBufferEnumerator = resultBuffer.GetEnumerator();

                while (resultBufferEnumerator.MoveNext())
                {
                    TypedValue typedValue = resultBufferEnumerator.Current;
                    formulaParameterXData.FormulaParametersList.Add(typedValue);
                }
            }
        }

        /// <summary>
        /// Returns the sample points of obj from CollectPoints. The current space is opened for
        /// write so debug markers can be appended, and committing keeps them in the drawing.
        /// </summary>
        private static Point3dCollection GetObjectDataPoints(DBObject obj)
        {
            Document document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database database = document.Database;

            using (document.LockDocument())
            {
                using (Transaction tr = database.TransactionManager.StartTransaction())
                {
                    BlockTableRecord btr = tr.GetObject(database.CurrentSpaceId, OpenMode.ForWrite) as BlockTableRecord;

                    Point3dCollection dataPoints = CollectPoints(obj as Entity);

                    if (debug == true)
                    {
                        foreach (Point3d point in dataPoints)
                        {
                            DBPoint dbPoint = new DBPoint(point)
                            {
                                Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Magenta)
                            };

                            btr.AppendEntity(dbPoint);
                            tr.AddNewlyCreatedDBObject(dbPoint, true);
                        }
                    }

                    tr.Commit();

                    return dataPoints;
                }
            }
        }

        /// <summary>
        /// Chooses points by entity type, testing in this order. Block references and structures
        /// give their position, pipes give both end points, and curves other than polylines give
        /// parameter samples. Points give their position; text, mtext, faces and solids give corner
        /// points. Anything else gives the points of its exploded pieces, found by recursion. The
        /// first three branches return at once.
        /// </summary>
        private static Point3dCollection CollectPoints(Entity ent)
        {
            Point3dCollection points = new Point3dCollection();
            if (ent is BlockReference)
            {
                Point3d point = ((BlockReference)ent).Position;
                points.Add(point);
                return points;
            }

            if (ent is Structure)
            {
                Point3d point = ((Structure)ent).Position;
                points.Add(point);
                return points;
            }

            if (ent is Pipe)
            {
                Point3d point1 = ((Pipe)ent).StartPoint;
                Point3d point2 = ((Pipe)ent).EndPoint;
                points.Add(point1);
                points.Add(point2);
                return points;
            }

            // Polylines are kept out of this branch so they reach the explode branch, where each
            // segment becomes a line or arc that is sampled on its own.
            if (ent is Curve && !(ent is Polyline || ent is Polyline2d || ent is Polyline3d))
            {
                #region Get Points on Line

                // divide line into equal spaces
                int divFactor = ent is Line ? 2 : 20; //Line always gets 2
                // Takes divFactor samples evenly spaced in parameter, with step factor /
                // (divFactor - 1), and adds the start and end points again. A line from parameter
                // 0 to 10 is sampled at 0 and 10, giving four points with both ends doubled; an
                // arc gives 20 samples plus its two ends, 22 points.
                double factor = ((Curve)ent).EndParam - ((Curve)ent).StartParam;
                points.Add(((Curve)ent).StartPoint);
                for (int i = 0; i < divFactor; i++)
                {
                    // A sample that fails to evaluate is dropped, and the other samples are kept.
                    try
                    {
                        Point3d point = ((Curve)ent).GetPointAtParameter(((Curve)ent).StartParam + (i * factor / (divFactor - 1)));
                        points.Add(point);
                    }
                    catch { }
                }
                points.Add(((Curve)ent).EndPoint);
                return points;

                #endregion
            }

            if (ent is DBPoint)
            {
                #region DBPoints have one vertex

                points.Add(((DBPoint)ent).Position);

                #endregion
            }
            else if (ent is DBText)
            {
                #region Get points from text bounds

                GetPointsFromBounds((DBText)ent, points);

                #endregion
            }
            else if (ent is MText)
            {
                #region Get points from mtext bounds

                foreach (Point3d pt in ((MText)ent).GetBoundingPoints())
                {
                    points.Add(pt);
                }

                #endregion
            }
            else if (ent is Face)
            {
                #region Points from face

                Face face = (Face)ent;
                // Stops at the first vertex index that throws and keeps the corners already added;
                // the solid branch below works the same way.
                try { for (short i = 0; i < 4; i++) { points.Add(face.GetVertexAt(i)); } }
                catch { }

                #endregion
            }
            else if (ent is Solid)
            {
                #region Points from Solid

                Solid s = (Solid)ent;
                try { for (short i = 0; i < 4; i++) { points.Add(s.GetPointAt(i)); } }
                catch { }

                #endregion
            }
            else
            {
                // Receives new objects from Explode that are not in the database; each is disposed
                // after its points are read.
                DBObjectCollection exploded = new DBObjectCollection();

                if (ent is Hatch)
                {
                    #region Explode Hatch into hatchplines

                    Hatch hatch = (Hatch)ent;
                    try
                    {
                        double area = hatch.Area; // dynamically establish pattern scale
                        // Picks a pattern scale and spacing by area band. An area of 5000 falls in
                        // the second band and gets 5, so larger hatches get wider spacing. The
                        // hatch passed in is then given the predefined pattern and re-evaluated
                        // with these settings, so the pieces exploded below supply its points.
                        if (area <= 1000) { hatch.PatternScale = hatch.PatternSpace = 1; }
                        else if (area <= 10000) { hatch.PatternScale = hatch.PatternSpace = 5; }
                        else if (area <= 100000) { hatch.PatternScale = hatch.PatternSpace = 10; }
                        else if (area <= 1000000) { hatch.PatternScale = hatch.PatternSpace = 50; }
                        else { hatch.PatternScale = hatch.PatternSpace = 100; }
                        hatch.SetHatchPattern(HatchPatternType.PreDefined, "ANSI37");
                        hatch.EvaluateHatch(true);
                    }
                    catch (System.Exception ex)
                    {
                        // A failure here is shown to the user, and the explode below still runs on
                        // the hatch as it is.
                        MessageBox.Show("Unable to Clone Hatch for Perimeter Point Processing!\n\nMessage: " + ex.Message,
                            "CollectPoints", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    #endregion
                }

                try
                {
                    // An entity that cannot be exploded raises an AutoCAD runtime exception, which
                    // the first catch below swallows, so it adds no points. That catch must stay
                    // ahead of the System.Exception catch, because the runtime exception derives
                    // from it.
                    ent.Explode(exploded);

                    if (exploded.Count > 0)
                    {
                        #region Collect points from exploded entity components

                        try
                        {
                            foreach (DBObject dbObj in exploded)
                            {
                                Entity dbEnt = dbObj as Entity;
                                // Invisible pieces add no points, but every piece is disposed.
                                if (dbEnt != null && dbEnt.Visible)
                                {
                                    foreach (Point3d ptExp in CollectPoints(dbEnt)) { points.Add(ptExp); }
                                }
                                dbObj.Dispose();
                            }
                        }
                        catch (System.Exception ex)
                        {
                            MessageBox.Show("Unable to get Points from Exploded Entity Components!\n\nMessage: " + ex.Message,
                                "CollectPoints", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }

                        #endregion
                    }
                }
                catch (Autodesk.AutoCAD.Runtime.Exception) { }
                catch (System.Exception ex)
                {
                    MessageBox.Show("Unexpected Exception!\n\nMessage: " + ex.Message + "\n\nType:" + ex.GetType(),
                        "CollectPoints", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            // The point, text, mtext, face, solid and explode branches all return from here.
            return points;
        }

        /// <summary>
        /// Adds the four corners of a text's box; invisible text or text without bounds adds
        /// nothing. The box size comes from the bounds of an unrotated copy at the origin with a Z
        /// normal and the same string, style, height, width factor, oblique angle and justification
        /// modes.
        /// </summary>
        private static void GetPointsFromBounds(DBText txt, Point3dCollection pts)
        {
            if (txt.Bounds.HasValue && txt.Visible)
            {
                DBText clone = new DBText()
                {
                    Normal = Vector3d.ZAxis,
                    Position = Point3d.Origin,
                    TextString = txt.TextString,
                    TextStyleId = txt.TextStyleId
                };

                clone.LineWeight = txt.LineWeight;
                clone.Thickness = clone.Thickness; //to trick db to override default from current layer
                clone.HorizontalMode = txt.HorizontalMode;
                clone.VerticalMode = txt.VerticalMode;
                clone.WidthFactor = txt.WidthFactor;
                clone.Height = txt.Height;
                clone.IsMirroredInX = clone.IsMirroredInX;
                clone.IsMirroredInY = clone.IsMirroredInY;
                clone.Oblique = txt.Oblique;

                if (clone.Bounds.HasValue)
                {
                    Point3d pt1 = clone.Bounds.Value.MaxPoint;
                    // Builds the corners (0,0), (0,h), (w,h) and (w,0) from the copy's bounds
                    // maximum (w,h).
                    Point2d[] pts2d = new Point2d[] { Point2d.Origin, new Point2d(0, pt1.Y), new Point2d(pt1.X, pt1.Y), new Point2d(pt1.X, 0) };
                    // Each corner is rotated by the text's rotation about the origin, then placed
                    // on the plane through the text's position with its normal. With rotation π/2,
                    // the corner (10, 0) becomes (0, 10) in the plane's coordinates before
                    // mapping.
                    Plane pln = new Plane(txt.Position, txt.Normal);
                    //rotate bounding points and project onto plane with geometry

                    foreach (Point2d pt2D in pts2d) { pts.Add(pln.EvaluatePoint(pt2D.RotateBy(txt.Rotation, Point2d.Origin))); }
                }
            }
        }
    }
}
