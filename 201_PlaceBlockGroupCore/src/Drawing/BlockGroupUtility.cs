/*
 * Static helpers behind block-group placement in AutoCAD/Civil 3D. They prompt for a path entity
 * (line, polyline or Civil alignment), pick a representative point on a curve, and turn a point
 * into either station text along an alignment or a coordinate triple. The final placement is
 * handed to PlaceBlockGroup2D. Station text takes one of two layouts, chosen by whether the saved
 * setting userSelectedAlignment contains "Metric". The form calls PromptUserForEntity to get a
 * curve, ReadPointFromCurve and FormatPointString to fill its begin/end fields, and
 * AddBlocksToDrawing last. Curves returned by the prompts are opened read-only through
 * ObjectId.Open, so the caller holds an open object that it has to dispose.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Common;
using System;
using System.Collections.ObjectModel;
using Autodesk.Civil.DatabaseServices;
using Curve = Autodesk.AutoCAD.DatabaseServices.Curve;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline;

namespace PlaceBlockGroupCore.Drawing
{
    /// <summary>
    /// Stateless; every member is static.
    /// </summary>
    public class BlockGroupUtility
    {
        // Get object id for same entities stored in different variables
        public static ObjectId GetObjectId(Entity value)
        {
            // An erased entity, or one with no database, has no id to report, so Null comes back
            // without touching the database.
            if (value.IsErased || value.Database == null)
                return ObjectId.Null;

            var objId = value.ObjectId;
            // The current space is scanned only when the entity carries a Null id. Each record is
            // opened read-only, non-curves are skipped, and the first curve whose ObjectId equals
            // value.ObjectId is taken.
            if (objId == ObjectId.Null)
            {
                var ms = value.Database.CurrentSpaceId.Open(OpenMode.ForRead) as BlockTableRecord;
                if (ms != null)
                {
                    var enumerator = ms.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        var id = enumerator.Current;
                        var curve = id.Open(OpenMode.ForRead) as Curve;
                        if (curve == null)
                            continue;

                        if (curve.ObjectId != value.ObjectId)
                            continue;

                        objId = id;
                        break;
                    }
                }
            }
            return objId;
        }
        
        /// <summary>
        /// Picks one point to stand for the curve, by type. A Line yields the point nearest to its
        /// start shifted one unit in X. A Polyline yields its first vertex with Z = 0. Any other
        /// curve yields the point a tenth of the way through its parameter range. Whenever the
        /// projection onto the curve fails, the start point is used instead.
        /// </summary>
        public static Point3d ReadPointFromCurve(Curve curve)
        {
            Point3d pointFromCurve;
            var line = curve as Line;
            if (line != null)
            {
                // The shifted start is projected back onto the unextended line, so the result
                // always lies on it. For a line at least one unit long running in +X, that is one
                // unit from the start; for a line running along Y, it is the start itself.
                var pointOnCurve = GetPointOnCurve(curve, new Point3d(curve.StartPoint.X+ 1,curve.StartPoint.Y,curve.StartPoint.Z));
                if (pointOnCurve != null)
                    pointFromCurve = (Point3d)pointOnCurve;
                else
                {
                    pointFromCurve = curve.StartPoint;
                }
            }
            else
            {
                var polyline = curve as Polyline;
                if (polyline != null)
                {
                    // GetPoint2dAt(0) gives the vertex in the polyline's own plane, and Z is
                    // forced to 0 rather than taken from the polyline's elevation.
                    var point2d = polyline.GetPoint2dAt(0);
                    pointFromCurve = new Point3d(point2d.X, point2d.Y, 0.0);
                }
                else
                {
                    double minimum;
                    double maximum;
                    minimum = curve.GetParameterAtPoint(curve.StartPoint);
                    maximum = curve.GetParameterAtPoint(curve.EndPoint);
                    double parameter;
                    // Example: start parameter 0 and end parameter 20 give 0 + 20/10 = 2. When the
                    // two are within 0.001, the hundredfold difference is at most 0.1, so its
                    // truncation is 0 and this branch lands on the end parameter.
                    if (Math.Abs(minimum - maximum) > 0.001)
                    {
                        parameter = minimum + (maximum - minimum) / 10.0;
                    }
                    else
                    {
                        var abs = (maximum - minimum) * 100.0;
                        parameter = minimum + (abs - Math.Truncate(abs)) / 100.0;
                    }
                    // Only the projection below is guarded. An exception from GetParameterAtPoint
                    // or GetPointAtParameter propagates to the caller.
                    var pointAtPara = curve.GetPointAtParameter(parameter);
                    var pointOnCurve = GetPointOnCurve(curve, pointAtPara);
                    if (pointOnCurve != null)
                        pointFromCurve = (Point3d)pointOnCurve;
                    else
                    {
                        pointFromCurve = curve.StartPoint;
                    }
                }
            }
            return pointFromCurve;
        }

        /// <summary>
        /// With an alignment, the point becomes station text through GetFormattedStationString; a
        /// point that can't be stationed gets the alignment's starting station. Without one, X, Y
        /// and Z are printed with at most two decimals, e.g. (12.5, 3, 0).
        /// </summary>
        public static String FormatPointString(Point3d pointFromCurve, Alignment alignment)
        {
            string text;
            if (alignment != null)
            {
                BlockGroupUtility.GetStationOnAlignment(alignment, pointFromCurve, out double stationOnAlignment);
                text = string.Format("{0}", BlockGroupUtility.GetFormattedStationString(stationOnAlignment));
            }
            else
            {
                text = string.Format("({0}, {1}, {2})",
                    pointFromCurve.X.ToString("0.##"), pointFromCurve.Y.ToString("0.##"), pointFromCurve.Z.ToString("0.##"));
            }
            return text;
        }

        /// <summary>
        /// Builds "thousands+remainder" station text from a value truncated (never rounded) to one
        /// decimal. Below 999 there is no '+': 5.67 gives "05.6" and 123.45 gives "123.4".
        /// Otherwise the thousands are padded to two digits: 5000 gives "05+000".
        /// </summary>
        static string StringToMetric(double station)
        {
            if (station < 999)
            {
                if (station < 10)
                    return "0" + (Math.Truncate(station * 10) / 10).ToString();
                return (Math.Truncate(station*10)/10).ToString();
            }
            station = SetPointDecimalPlace(station);

            var thousands = station / 1000;
            var wholeThousands = Math.Truncate(thousands);
            var text = SetMetricString((thousands - wholeThousands) * 1000);
            if (wholeThousands < 10.0)
                text = string.Concat("0", wholeThousands, "+", text);
            else
                if (wholeThousands < 100.0)
                    text = string.Concat(wholeThousands, "+", text);
                else
                {
                    // With three or more thousands digits, the hundreds are split off and a '0' is
                    // re-inserted when the rest is below 10. So 105000 is written "1", "0", "5",
                    // giving "105+000", the same digits as wholeThousands.
                    var hundredsDigit = Math.Truncate(wholeThousands/100);
                    var belowHundred = wholeThousands - hundredsDigit*100;
                    if (belowHundred < 10.0)
                        text = string.Concat(hundredsDigit, "0", belowHundred, "+", text);
                    else
                        text = string.Concat(wholeThousands, "+", text);
                }
            return text;
        }

        /// <summary>
        /// Pads the part after '+' to three integer digits: 0 gives "000", 5.5 gives "005.5" and 45
        /// gives "045". From 100 up, the value prints as is.
        /// </summary>
        static string SetMetricString(double remainder)
        {
            if (remainder < 10.0)
                return "00" + (Math.Truncate(remainder * 10) / 10);
            if (remainder < 100.0)
                return "0" + (Math.Truncate(remainder * 10) / 10);
            return remainder.ToString();
        }
        /// <summary>
        /// Writes "hundreds+remainder" with the remainder truncated to one decimal. 1250 gives
        /// "12+50", and 1205.5 gives "12+5.50", because a three-character remainder gets a trailing
        /// 0. The remainder isn't zero-padded, so 1205 gives "12+5".
        /// </summary>
        static string SFToMetric(double station)
        {
            var value = Math.Truncate(station / 100);
            var text = (Math.Truncate((station - value * 100) * 10) / 10).ToString();
            if (text.Length == 3)
                text += "0";
            return $"{value}" + "+" + text;
        }

        /// <summary>
        /// Truncates toward zero at one decimal: 12.39 gives 12.3 and -1.25 gives -1.2.
        /// </summary>
        static double SetPointDecimalPlace(double value)
        {
            return Math.Truncate(value * 10) / 10;
        }

        /// <summary>
        /// The layout depends only on whether userSelectedAlignment contains "Metric"
        /// (case-sensitive). Any other value, including empty, gets the hundreds layout.
        /// </summary>
        public static string GetFormattedStationString(double stationValue)
        {
            if (PlaceBlockGroupCore.Properties.Settings.Default.userSelectedAlignment.Contains("Metric"))
                return StringToMetric(stationValue);
            else
            {
                return SFToMetric(stationValue);
            }
        }

        /// <summary>
        /// station is seeded with the starting station and reset to it on any exception, so callers
        /// always receive a number. The bool only says whether StationOffset succeeded, and the
        /// computed offset is discarded.
        /// </summary>
        public static bool GetStationOnAlignment(Alignment alignment, Point3d pointFromCurve, out double station)
        {
            station = alignment.StartingStation;
            double offset = 0.0;
            try
            {
                alignment.StationOffset(pointFromCurve.X, pointFromCurve.Y, ref station, ref offset);
                return true;
            }
            catch (Exception)
            {
                station = alignment.StartingStation;
                return false;
            }
        }

        /// <summary>
        /// Unlike the single-argument overload, this returns the raw double text rather than
        /// formatted station text. With no alignment, it returns the point's own ToString.
        /// </summary>
        public static string GetFormattedStationString(Alignment alignment, Point3d pt)
        {
            if (alignment == null)
                return pt.ToString();
            GetStationOnAlignment(alignment, pt, out var station);
            return station.ToString();
            
        }

        /// <summary>
        /// Asks for exactly one entity, limited by the filter from
        /// Editor2dUtility.LinesAndPolylinesFilter with Civil alignments accepted, and runs the
        /// prompt under a document lock. It returns false with curve null on cancel, on an empty or
        /// multi-entity selection, or on a zero handle. The pick is cast directly to Curve, which
        /// throws for a non-curve, and is left open read-only for the caller.
        /// </summary>
        public static bool PromptUserForEntity(Document doc, out Curve curve)
        {
            PromptSelectionOptions ppo = new PromptSelectionOptions()
            {
                MessageForAdding = "Select blockGroup path or press Enter using alignment method.",
                MessageForRemoval = "Select blockGroup path or press Enter using alignment method",
                SingleOnly = true,
                AllowDuplicates = false
            };
            AcceptedTypeFilter typefilterIn = new AcceptedTypeFilter()
            {
                TypeFilter = Editor2dUtility.LinesAndPolylinesFilter(),
                AcceptedTypes = AcceptedTypeFilter.TypeAccepted.CivilAlignment
            };
            PromptSelectionResult promptSelectionResult;
            using (doc.LockDocument())
            {
                promptSelectionResult = doc.Editor.GetSelectionEntityOfTypes(ppo, typefilterIn);
            }

            if (promptSelectionResult.Status != PromptStatus.OK)
            {
                curve = null;
                return false;
            }
            SelectionSet value = promptSelectionResult.Value;
            curve = null;
            if (value == null || value.Count != 1)
                return false;
            var selectedObject = value[0];
            if (selectedObject == null || selectedObject.ObjectId.Handle == default(Handle))
                return false;
            curve = (Curve)selectedObject.ObjectId.Open(OpenMode.ForRead);
            return true;
        }

        /// <summary>
        /// Same selection, but on the active document and without a document lock. It also reports
        /// the alignment through AlignmentUtility.GetAlignment and the ObjectId text in id. Every
        /// failure path nulls both curve1 and selAlignment and leaves id unchanged. A non-curve
        /// pick gives a null curve1 instead of throwing, and true is still returned.
        /// </summary>
        public static bool PromptUserForEntity(ref Curve curve1, ref Alignment selAlignment, ref string id)
        {
            var activeDocument = Application.DocumentManager.MdiActiveDocument;
            var editor = activeDocument.Editor;
            var ppo = new PromptSelectionOptions()
            {
                MessageForAdding = "Select blockGroup path or press Enter using alignment method.",
                MessageForRemoval = "Select blockGroup path or press Enter using alignment method",
                SingleOnly = true,
                AllowDuplicates = false
            };
            AcceptedTypeFilter typefilterIn = new AcceptedTypeFilter()
            {
                TypeFilter = Editor2dUtility.LinesAndPolylinesFilter(),
                AcceptedTypes = AcceptedTypeFilter.TypeAccepted.CivilAlignment
            };
            PromptSelectionResult selectionEntityOfTypes = editor.GetSelectionEntityOfTypes(ppo, typefilterIn);
            if (selectionEntityOfTypes.Status != PromptStatus.OK)
            {
                selAlignment = null;
                curve1 = null;
                return false;
            }
            var value = selectionEntityOfTypes.Value;
            if (value == null || value.Count != 1)
            {
                selAlignment = null;
                curve1 = null;
                return false;
            }
            var index = value[0];
            if (index == null || index.ObjectId.Handle == default(Handle))
            {
                selAlignment = null;
                curve1 = null;
                return false;
            }
            var objectId = index.ObjectId;
            AlignmentUtility.GetAlignment(objectId, ref selAlignment);
            id = objectId.ToString();
            var workingDatabase = HostApplicationServices.WorkingDatabase;
            curve1 = objectId.Open(OpenMode.ForRead) as Curve;
            return true;
        }

        /// <summary>
        /// Projects pt onto the curve without extending it. AutoCAD runtime exceptions become null;
        /// other exceptions propagate.
        /// </summary>
        static Point3d? GetPointOnCurve(Curve curve ,Point3d pt)
        {
            Point3d pointOnCurve;
            try
            {
                pointOnCurve = curve.GetClosestPointTo(pt, false);
            }
            catch (Autodesk.AutoCAD.Runtime.Exception)
            {
                return null;
            }
            return new Point3d?(pointOnCurve);
        }
        
        /// <summary>
        /// PlaceBlockGroup2D.Init has to run first, with a DrawingWindow wrapping the active
        /// document's window handle. The placement itself is delegated with all arguments
        /// unchanged. Any exception is logged with its message and stack trace, then rethrown.
        /// </summary>
        public static void AddBlocksToDrawing(Curve curveEntity, ObservableCollection<Block> upstreamblockCol, ObservableCollection<Block> centerblockCol, ObservableCollection<Block> downstreamblockCol, Point3d beginPoint, Point3d endPoint, Point3d ptWhichSide)
        {
            try
            {
                LogUtility.LogInfo("BlockGroup::AddBlocksToDrawing() START");
                var parentDoc = Application.DocumentManager.MdiActiveDocument;
                var HwndPtr = parentDoc.Window.Handle;
                PlaceBlockGroup2D.Init(new DrawingWindow(HwndPtr));
                PlaceBlockGroup2D.AddBlocksToDrawing(curveEntity, upstreamblockCol, centerblockCol, downstreamblockCol, beginPoint, endPoint, ptWhichSide);
                LogUtility.LogInfo("BlockGroup::AddBlocksToDrawing() FINISHED");
            }
            catch (Exception ex)
            {
                LogUtility.LogError(String.Format("{0} {1}", "BlockGroup::AddBlocksToDrawing()", "" + ex.Message + ex.StackTrace));
                throw ex;
            }
        }

    }
}
