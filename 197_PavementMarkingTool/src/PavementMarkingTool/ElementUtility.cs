using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PavementMarkingTool
{
    internal static class ElementUtility
    {
        /// <summary>
        /// Convert the points into a simple line to be used in the pav mark tool
        /// </summary>
        /// <param name="startPoint"></param>
        /// <param name="endPoint"></param>
        /// <param name="level"></param>
        /// <returns></returns>
        public static LineElement CreateLineFromPoints(Point3d startPoint, Point3d endPoint, string level)
        {
            LineElement de = Program.microstation.CreateLineElement2(null, ref startPoint, ref endPoint);
            de.Level = Levels.LevelFromName(level);
            de.LineWeight = Program.microstation.ByLevelLineWeight();
            de.Color = Program.microstation.ByLevelColor();
            de.LineStyle = Program.microstation.ByLevelLineStyle();
            return de;
        }

        /// <summary>
        /// Generates a unit vector for the two points supplied
        /// </summary>
        /// <param name="p0"></param>
        /// <param name="p1"></param>
        /// <returns></returns>
        public static Point3d UnitVector(Point3d p0, Point3d p1)
        {
            Point3d vector = Program.microstation.Point3dSubtract(ref p0, ref p1);
            return Program.microstation.Point3dNormalize(ref vector);
        }

        /// <summary>
        /// Projects the supplied point onto the line element then draws a vector at 90 degrees from the line at an offset to the point
        /// </summary>
        /// <param name="point"></param>
        /// <param name="lineElement"></param>
        /// <param name="offset"></param>
        /// <returns></returns>
        public static Point3d GetOffsetPoint(Point3d point, LineElement lineElement, double offset)
        {
            // The foot of the perpendicular from the point to the line is the base for the offset.
            Point3d intersectionPoint = lineElement.ProjectPointOnPerpendicular(ref point, Program.microstation.Matrix3dIdentity());
            Point3d unitVector = UnitVector(point, intersectionPoint);
            // The result lies on the perpendicular through the point at the given distance from
            // the line, on the side away from the point for positive offsets since the unit vector
            // points from the point toward the line.
            return Program.microstation.Point3dAddScaled(ref intersectionPoint, ref unitVector, offset);
        }

        /// <summary>
        /// turns a list of lines into a continuos line and returns it.
        /// </summary>
        /// <param name="lines"></param>
        /// <returns></returns>
        public static LineElement RebuildLinesWithMiter(List<LineElement> lines, string level, string side, MsdDrawingMode drawMode, int graphicGroup)
        {
            if (lines.Count == 0)
                return null;

            //create a list of points with mitered intersections
            List<Point3d> intersectionpoints = new List<Point3d>();
            intersectionpoints.Add(lines[0].StartPoint);
            for (int i = 1; i < lines.Count; i++)
            {
                // Both segments are extended as long rays so their crossing can be found even when
                // it lies beyond either original segment end.
                LineElement lecurrent = ProjectLineAtStartPoint(lines[i - 1]);
                LineElement lenext = ProjectLineAtEndPoint(lines[i]);
                Point3d[] intersectionPointArray = lecurrent.GetIntersectionPoints(lenext, Program.microstation.Matrix3dIdentity());
                // When the rays do not meet, for example with parallel segments, that joint is
                // dropped and the result runs straight to the next found corner.
                if (intersectionPointArray.Length > 0)
                    intersectionpoints.Add(intersectionPointArray[0]);
            }
            // The first start point and last end point are kept as-is; only interior corners are
            // replaced by intersections.
            intersectionpoints.Add(lines[lines.Count - 1].EndPoint);

            //create a new lineelemnt from the points
            LineElement mitred = Program.microstation.CreateLineElement1(null, intersectionpoints.ToArray());
            AddElementToDrawing(mitred, level, side, graphicGroup, drawMode);
            return mitred;
        }

        public static Element AddElementToDrawing(Element element, string level, string side, int graphicGroup, MsdDrawingMode DrawMode)
        {
            // The element is always redrawn in the given mode; only normal mode also writes it to
            // the model.
            element.Redraw(DrawMode);
            if (DrawMode == MsdDrawingMode.msdDrawingModeNormal)
            {
                element.Level = Levels.LevelFromName(level);
                // The element must be in the model before the graphic group is set and rewritten,
                // and before the pay item is attached.
                Program.microstation.ActiveModelReference.AddElement(element);
                element.GraphicGroup = graphicGroup;
                element.Rewrite();
                PayItemItemTypes PayItem = new PayItemItemTypes(side);
                PayItem.Attach(element);
            }
            return element;
        }

        /// <summary>
        /// Project the supplied line at the end point as a ray.
        /// </summary>
        /// <param name="line"></param>
        /// <returns></returns>
        public static LineElement ProjectLineAtEndPoint(LineElement line)
        {
            //unit vector between start and end points
            Point3d lineStart = line.StartPoint; Point3d lineEnd = line.EndPoint;
            // Subtracting end from start gives a direction from end back toward start, so the ray
            // is long enough, 10000 units, to reach the previous segment's ray.
            Point3d unitVector = Program.microstation.Point3dSubtract(ref lineStart, ref lineEnd);
            unitVector = Program.microstation.Point3dNormalize(ref unitVector);

            //find a point on a vector from the end point
            Point3d point1 = Program.microstation.Point3dAddScaled(ref lineEnd, ref unitVector, 10000);

            //project the line
            return Program.microstation.CreateLineElement2(null, ref lineEnd, ref point1);
        }

        /// <summary>
        /// Project the supplied line at the start point as a ray.
        /// </summary>
        /// <param name="line"></param>
        /// <returns></returns>
        public static LineElement ProjectLineAtStartPoint(LineElement line)
        {
            //unit vector between start and end points
            Point3d lineStart = line.StartPoint; Point3d lineEnd = line.EndPoint;
            // Subtracting start from end points along the line, so this ray runs from the start
            // point forward through and past the end point.
            Point3d unitVector = Program.microstation.Point3dSubtract(ref lineEnd, ref lineStart);
            unitVector = Program.microstation.Point3dNormalize(ref unitVector);

            //find a point on a vector from the start point
            Point3d point1 = Program.microstation.Point3dAddScaled(ref lineStart, ref unitVector, 10000);

            //project the line
            return Program.microstation.CreateLineElement2(null, ref lineStart, ref point1);
        }

        /// <summary>
        /// Generates a unit vector for the line supplied by:
        /// 1. moving the start point arbitrarily out 1 DGN unit
        /// 2. finding the normal to the line given the 3 points
        /// 3. making the normal a unit vector
        /// </summary>
        /// <param name="line"></param>
        /// <returns></returns>
        public static Point3d UnitVector(LineElement line)
        {
            // Raising a copy of the start point one unit in Z gives a vertical second direction,
            // so the cross product is horizontal and perpendicular to the line in plan.
            Point3d raisedStart = line.StartPoint; raisedStart.Z++;
            // For a line lying in the XY plane the result has zero Z; a vertical line gives a zero
            // normal and normalising it has no defined direction.
            Point3d normal = Program.microstation.Point3dCrossProduct3Points(line.StartPoint, raisedStart, line.EndPoint);
            return Program.microstation.Point3dNormalize(ref normal);
        }

        /// <summary>
        /// Move the supplied line to be a a given distance from it.
        /// </summary>
        /// <param name="line"></param>
        /// <param name="linestring"></param>
        /// <param name="point"></param>
        /// <param name="scale"></param>
        /// <returns></returns>
        public static LineElement CreateLineAtOffset(LineElement line, LineElement linestring, Point3d point, double scale)
        {
            //create a unit vector for the line
            Point3d uv = UnitVector(line);
            // The sign chooses which side of the line the offset goes to, based on where the pick
            // point lies relative to the closest segment of the string.
            double directionFactor = GetDirectionFactor(uv, point, linestring);
            Point3d sp = Program.microstation.Point3dAddScaled(line.StartPoint, ref uv, directionFactor * scale);
            Point3d ep = Program.microstation.Point3dAddScaled(line.EndPoint, ref uv, directionFactor * scale);
            return Program.microstation.CreateLineElement2(null, ref sp, ref ep);
        }

        /// <summary>
        /// Move the supplied line to be a a given distance from it.
        /// </summary>
        /// <param name="lineElement"></param>
        /// <param name="unitVector"></param>
        /// <param name="offset"></param>
        /// <returns></returns>
        public static LineElement CreateLineAtOffset(LineElement lineElement, Point3d unitVector, double offset, string level)
        {
            // Both ends move by the same vector, so the new line is parallel to the original.
            Point3d sp = Program.microstation.Point3dAddScaled(lineElement.StartPoint, ref unitVector, offset);
            Point3d ep = Program.microstation.Point3dAddScaled(lineElement.EndPoint, ref unitVector, offset);
            LineElement line = Program.microstation.CreateLineElement2(null, ref sp, ref ep);
            line.Level = Levels.LevelFromName(level);
            return line;
        }

        /// <summary>
        /// Used to determin if the new element must be moved up or down accordingly
        /// </summary>
        /// <param name="uv">Unit vecotr of original line element</param>
        /// <param name="point">point to determine direction from</param>
        /// <param name="linestring">linestring for find closet point</param>
        /// <returns></returns>
        public static double GetDirectionFactor(Point3d uv, Point3d point, LineElement linestring)
        {
            Point3d directionVector = UnitVectorFromLineToPoint(linestring, point);

            //left and down
            if (uv.Y >= 0 && directionVector.Z > 0)
                return -1;
            //down and right
            else if (uv.Y >= 0 && directionVector.Z < 0)
                return 1;
            //up and right
            else if (uv.Y <= 0 && directionVector.Z < 0)
                return 1;
            //left and up
            else
                return -1;
        }

        public static Point3d UnitVectorFromLineToPoint(LineElement linestring, Point3d point)
        {
            LineElement linedInString = linestring;
            // A simple two-point line is used whole; a longer string is reduced to the segment
            // whose start vertex is nearest the point.
            if (linedInString.VerticesCount > 2)
                linedInString = FindClosestLineToPoint(linestring, point);
            // The vector runs from the pick point to its foot on the segment; its Z sign is what
            // the direction test uses.
            return UnitVector(point, linedInString.ProjectPointOnPerpendicular(ref point, Program.microstation.Matrix3dIdentity()));
        }

        public static Point3d[] GetLineVerticiesClosestToPoints(LineElement lineElement, Point3d startPoint, Point3d endPoint)
        {
            // Returns the vertices covering the segments nearest the two points, in string order
            // whichever point comes first.
            Point3d[] vertices = lineElement.GetVertices();
            int startIndex = FindClosestLineIndexToPoint(lineElement, startPoint);
            int endIndex = FindClosestLineIndexToPoint(lineElement, endPoint);
            if (startIndex > endIndex)
            {
                int tmp = startIndex;
                startIndex = endIndex;
                endIndex = tmp;
            }
            // The range runs one past endIndex so the last chosen segment's end vertex is
            // included; e.g. indices 2 and 4 give 4 - 2 + 2 = 4 vertices, 2 to 5.
            int arrSize = endIndex - startIndex + 2;
            Point3d[] subVerticies = new Point3d[arrSize];
            for (int i = 0, j = startIndex; i < arrSize; i++, j++)
            {
                // Reads vertices[endIndex + 1], which exists because each segment index i has end
                // vertex i + 1 in the vertex array.
                subVerticies[i] = vertices[j];
            }
            return subVerticies;
        }

        public static LineElement FindClosestLineToPoint(LineElement lineElement, Point3d point)
        {
            int index = FindClosestLineIndexToPoint(lineElement, point);
            return LinesFromLineString(lineElement)[index];
        }

        public static int FindClosestLineIndexToPoint(LineElement lineString, Point3d point)
        {
            int index = 0;
            List<LineElement> linestringverticies = LinesFromLineString(lineString);
            List<double> distances = new List<double>();
            foreach (LineElement item in linestringverticies)
                distances.Add(Program.microstation.Point3dDistance(item.StartPoint, point));

            if (distances.Count < 1)
                return index;

            double distance = distances[0];
            for (int i = 1; i < distances.Count; i++)
            {
                // A strict comparison keeps the earliest index on ties.
                if (distance > distances[i])
                {
                    distance = distances[i];
                    index = i;
                }
            }
            return index;
        }

        public static List<LineElement> LinesFromLineString(LineElement linestring)
        {
            List<LineElement> lines = new List<LineElement>();
            Point3d[] linestringvertices = linestring.GetVertices();
            // A string with n vertices yields n - 1 segments; fewer than two vertices yields an
            // empty list.
            for (int i = 1; i < linestring.VerticesCount; i++)
                lines.Add(Program.microstation.CreateLineElement2(null, ref linestringvertices[i - 1], ref linestringvertices[i]));

            return lines;
        }

        public static List<Element> GetElementsFromComplexString(ComplexStringElement complexStringElement, bool convertLineString = true)
        {
            List<Element> elements = new List<Element>();
            ElementEnumerator ee = complexStringElement.GetSubElements();
            ee.Reset();
            while (ee.MoveNext())
            {
                Element item = (Element)ee.Current;
                // Non-graphical parts of the complex string are skipped.
                if (!item.IsGraphical)
                    continue;

                if (item.IsArcElement())
                    elements.Add(item);
                else if (item.IsLineElement())
                {
                    // When set, each line string is split into single two-point lines so every
                    // piece can be offset and mitred alone.
                    if (convertLineString)
                    {
                        foreach(LineElement line in LinesFromLineString(item.AsLineElement()))
                            elements.Add(line);
                    }
                    else
                        elements.Add(item);
                }
            }
            return elements;
        }

        /// <summary>
        /// Move the supplied line to be a a given distance from it.
        /// </summary>
        /// <param name="line"></param>
        /// <param name="elementCollection"></param>
        /// <param name="point"></param>
        /// <param name="scale"></param>
        /// <returns></returns>
        public static LineElement CreateLineAtOffset(LineElement line, List<Element> elementCollection, Point3d point, double scale)
        {
            //create a unit vector for the line
            Point3d uv = UnitVector(line);
            double directionFactor = GetDirectionFactor(uv, point, elementCollection);
            Point3d sp = Program.microstation.Point3dAddScaled(line.StartPoint, ref uv, directionFactor * scale);
            Point3d ep = Program.microstation.Point3dAddScaled(line.EndPoint, ref uv, directionFactor * scale);
            LineElement le = Program.microstation.CreateLineElement2(null, ref sp, ref ep);
            le.LineWeight = Program.microstation.ByLevelLineWeight();
            le.Color = Program.microstation.ByLevelColor();
            le.LineStyle = Program.microstation.ByLevelLineStyle();
            return le;
        }

        public static Element CreateElementAtOffset(Element element, List<Element> elementCollection, Point3d point, double spacing)
        {
            if (element.IsArcElement())
                return CreateArcAtOffset(element.AsArcElement(), elementCollection, point, spacing);
            else if(element.IsLineElement())
                return CreateLineAtOffset(element.AsLineElement(), elementCollection, point, spacing);
            return null;
        }

        public static ArcElement CreateArcAtOffset(ArcElement arc, List<Element> elementCollection, Point3d point, double scale)
        {
            //create a unit vector for the line
            Point3d uv = UnitVector(arc, arc.StartPoint);
            double directionFactor = GetDirectionFactor(uv, point, elementCollection);
            // The offset side is flipped for clockwise arcs so the offset stays on the same side
            // of travel as it does for lines.
            if(ArcIsClockWise(arc))
                directionFactor = -1 * directionFactor;//reverse direction factor if arc is clockwise

            Point3d sp = Program.microstation.Point3dAddScaled(arc.StartPoint, ref uv, directionFactor * scale);

            // The new arc passes through the offset start, middle and end points, so it stays
            // concentric with the original arc.
            Point3d mp = arc.PointAtDistance(0.5 * arc.Length);
            uv = UnitVector(arc, mp);
            Point3d mc = Program.microstation.Point3dAddScaled(ref mp, ref uv, directionFactor * scale);

            uv = UnitVector(arc, arc.EndPoint);
            Point3d ep = Program.microstation.Point3dAddScaled(arc.EndPoint, ref uv, directionFactor * scale);

            ArcElement offsetArc = Program.microstation.CreateArcElement3(null, ref sp, ref mc, ref ep);
            offsetArc.LineWeight = Program.microstation.ByLevelLineWeight();
            offsetArc.Color = Program.microstation.ByLevelColor();
            offsetArc.LineStyle = Program.microstation.ByLevelLineStyle();
            return offsetArc;
        }

        /// <summary>
        /// Generates a unit vector from the supplied point towards the arc center.
        /// </summary>
        /// <param name="arc"></param>
        /// <returns></returns>
        public static Point3d UnitVector(ArcElement arc, Point3d p)
        {
            // The vector points from the given point toward the centre, so a positive scale moves
            // toward the centre and shrinks the radius.
            Point3d v = arc.CenterPoint, v2 = p;
            Point3d vector = Program.microstation.Point3dSubtract(ref v, ref v2);
            return Program.microstation.Point3dNormalize(ref vector);
        }

        /// <summary>
        /// Used to determin if the new element must be moved up or down accordingly
        /// </summary>
        /// <param name="uv">Unit vecotr of original line element</param>
        /// <param name="point">point to determine direction from</param>
        /// <param name="elementCollection">collection for find closet point</param>
        /// <returns></returns>
        public static double GetDirectionFactor(Point3d uv, Point3d point, List<Element> elementCollection)
        {
            Point3d directionVector = UnitVectorFromElementToPoint(point, elementCollection);

            //left and down
            if (uv.Y >= 0 && directionVector.Z > 0)
                return -1;
            //down and right
            else if (uv.Y >= 0 && directionVector.Z < 0)
                return 1;
            //up and right
            else if (uv.Y <= 0 && directionVector.Z < 0)
                return 1;
            //left and up
            else
                return -1;
        }

        /// <summary>
        /// Given an arc it uses three point calc to determine if PI of  triangle is on left or right
        /// If arc is clockwise this would be seen as counterclock wise
        /// </summary>
        /// <param name="arc"></param>
        /// <returns></returns>
        public static bool ArcIsClockWise(ArcElement arc)
        {
            Point3d a = arc.StartPoint, o = arc.CenterPoint, end = arc.EndPoint;
            // This is the Z of the cross product of centre-to-start and centre-to-end in plan; a
            // positive value means a counter-clockwise turn of less than half a circle from start
            // to end.
            if ((a.X - o.X) * (end.Y - o.Y) - (a.Y - o.Y) * (end.X - o.X) > 0)
                return false;
            return true;
        }

        public static Point3d UnitVectorFromElementToPoint(Point3d point, List<Element> elementCollection)
        {
            Element element = FindClosestElementToPoint(point, elementCollection);
            if (element.IsLineElement())
            {
                Point3d pointOnLineCurveAtPerpendicular = element.AsLineElement().ProjectPointOnPerpendicular2(ref point, Program.microstation.Matrix3dIdentity());
                // The sign of the resulting normal's Z tells which side of the element the pick
                // point lies on, which GetDirectionFactor reads.
                Point3d normal = Program.microstation.Point3dCrossProduct3Points(pointOnLineCurveAtPerpendicular, point, element.AsLineElement().EndPoint);
                return Program.microstation.Point3dNormalize(ref normal);
            }
            else{
                Point3d pointOnArcAtPerpendicular = element.AsArcElement().ProjectPointOnPerpendicular2(ref point, Program.microstation.Matrix3dIdentity());
                Point3d normal = Program.microstation.Point3dCrossProduct3Points(pointOnArcAtPerpendicular, point, element.AsArcElement().EndPoint);
                return Program.microstation.Point3dNormalize(ref normal);
            }
        }

        public static bool PointIsInsideArcSweepAngle(ArcElement arcElement, Point3d point)
        {
            Point3d arcSP_UV = UnitVector(arcElement.CenterPoint, arcElement.StartPoint);
            Point3d p_UV = UnitVector(arcElement.CenterPoint, point);
            Point3d arcEP_UV = UnitVector(arcElement.CenterPoint, arcElement.EndPoint);
            double a1 = Program.microstation.Point3dAngleBetweenVectorsXY(arcSP_UV, arcEP_UV);
            double a2 = Program.microstation.Point3dAngleBetweenVectorsXY(arcSP_UV, p_UV);
            // A zero sweep between start and end is treated as no arc, so no point is inside.
            if(a1 == 0)
                return false;
            if (a2 == 0)
                return true;
            // A negative angle means clockwise; the point must then lie between zero and the sweep
            // on the negative side.
            if (a1 < 0) //clockwise
                return (a2 < 0 && a2 > a1);
            return (a2 > 0 && a2 <= a1);
        }

        public static Element FindClosestElementToPoint(Point3d point, ComplexStringElement complexStringElement)
        {
            //make everything linear
            List<Element> linearElements = GetElementsFromComplexString(complexStringElement);
            return FindClosestElementToPoint(point, linearElements);
        }

        public static Element FindClosestElementToPoint(Point3d point, List<Element> elementCollection)
        {
            List<LineElement> linearElements = new List<LineElement>();
            foreach (var element in elementCollection)
            {
                if (element.IsLineElement())
                    linearElements.Add(element.AsLineElement());
                else
                {
                    // The first arc whose sweep contains the point wins at once, ahead of any
                    // closer line.
                    if (element.IsArcElement() && PointIsInsideArcSweepAngle(element.AsArcElement(), point))
                        return element;//inside arcs sweep angel, return this arc as the element
                }
            }

            //not inside an arcs sweep angel so just find closet point
            int index = 0;
            List<double> distances = new List<double>();
            foreach (var item in linearElements)
            {
                // Distance is measured from the point to its perpendicular foot on each line.
                distances.Add(Program.microstation.Point3dDistance(item.ProjectPointOnPerpendicular(ref point, Program.microstation.Matrix3dIdentity()), point));
            }

            // With no lines and no arc containing the point, the first element is returned; an
            // empty collection throws here.
            if (distances.Count < 1)
                return elementCollection[0];

            double distance = distances[0];
            for (int i = 1; i < distances.Count; i++)
            {
                if (distance > distances[i])
                {
                    distance = distances[i];
                    index = i;
                }
            }
            return linearElements[index];
        }

        /// <summary>
        /// Takes a list of line elements and arc elements to create a complex string.
        /// </summary>
        /// <param name="elements"></param>
        /// <param name="level"></param>
        /// <param name="side"></param>
        /// <param name="graphicGroup"></param>
        /// <param name="drawMode"></param>
        /// <returns></returns>
        public static Element RebuildElementsWithMiter(List<Element> elements, string level, string side, MsdDrawingMode drawMode, int graphicGroup)
        {
            if (elements.Count == 0)
                return null;

            // Any element that is neither a line nor an arc rejects the whole list.
            if (!ElementsAreLinesAndArcs(elements))
                return null;

            List<Point3d> intersectionpoints = new List<Point3d>();
            if (elements[0].IsLineElement())
                intersectionpoints.Add(elements[0].AsLineElement().StartPoint);
            else
                intersectionpoints.Add(elements[0].AsArcElement().StartPoint);

            List<ChainableElement> newChains = new List<ChainableElement>();
            Element element = elements[0];
            for (int i = 1; i < elements.Count; i++)
            {
                // Only a line followed by a line is mitred; any joint touching an arc keeps the
                // original end point of the current element.
                if (element.IsLineElement() && elements[i].IsLineElement())
                {
                    // The current element is extended from its start point and the next element
                    // back from its end point, so their crossing is the mitred corner.
                    LineElement lelt = ProjectLineAtStartPoint(element.AsLineElement());
                    LineElement lein = ProjectLineAtEndPoint(elements[i].AsLineElement());
                    Point3d[] intersectionPointArray = lelt.GetIntersectionPoints(lein, Program.microstation.Matrix3dIdentity());
                    // Parallel or collinear lines give no intersection, and then no corner point
                    // is added for that joint.
                    if (intersectionPointArray.Length > 0)
                        intersectionpoints.Add(intersectionPointArray[0]);
                }
                else if(element.IsLineElement())
                    intersectionpoints.Add(element.AsLineElement().EndPoint);
                else { 
                    // An arc contributes its midpoint and end point as-is, so arcs are never
                    // trimmed or extended by the mitre; only line-to-line joints are.
                    intersectionpoints.Add(element.AsArcElement().PointAtDistance(0.5 * element.AsArcElement().Length));
                    intersectionpoints.Add(element.AsArcElement().EndPoint);
                }
                element = elements[i];
            }

            // The last element supplies the closing point, or midpoint and end for an arc.
            if (elements[elements.Count - 1].IsLineElement())
                intersectionpoints.Add(elements[elements.Count - 1].AsLineElement().EndPoint);
            else
            {
                //pont at half the legth of the arc
                intersectionpoints.Add(elements[elements.Count - 1].AsArcElement().PointAtDistance(0.5 * elements[elements.Count - 1].AsArcElement().Length));
                intersectionpoints.Add(elements[elements.Count - 1].AsArcElement().EndPoint);
            }

            if (intersectionpoints.Count > 1)
            {
                int curIdx = 0;
                for (int i = 0; i < elements.Count; i++)
                {
                    if (elements[i].IsLineElement())
                    {
                        // The point list can be shorter than the element walk expects when two
                        // lines did not intersect, so building stops rather than reading past the
                        // end.
                        if (curIdx + 1 > intersectionpoints.Count - 1)
                            break;
                        // A line takes two consecutive points and advances by one, so its end
                        // point becomes the start of the next piece and the chain stays connected.
                        LineElement newLine = Program.microstation.CreateLineElement2(null, intersectionpoints[curIdx], intersectionpoints[curIdx + 1]);
                        newChains.Add(newLine);
                        curIdx = curIdx + 1;
                    }
                    else
                    {
                        // An arc takes three consecutive points (start, mid, end) and advances the
                        // index by two, so its end point is shared as the start of the next piece.
                        if (curIdx + 2 > intersectionpoints.Count - 1)
                            break;
                        ArcElement newArc = Program.microstation.CreateArcElement3(null, intersectionpoints[curIdx], intersectionpoints[curIdx + 1], intersectionpoints[curIdx + 2]);
                        newChains.Add(newArc);
                        curIdx = curIdx + 2;
                    }
                }
            }

            if (newChains.Count > 0)
            {
                try
                {
                    // Creation failures are logged and the method returns null instead of
                    // throwing.
                    ComplexStringElement finalString = Program.microstation.CreateComplexStringElement1(newChains.ToArray());
                    if (finalString != null)
                        return AddElementToDrawing(finalString, level, side, graphicGroup, drawMode);
                }
                catch (Exception ex)
                {
                    Program.LogEx(ex);
                }
            }
            return null;
        }

        public static bool ElementsAreLinesAndArcs(List<Element> elements)
        {
            foreach (var element in elements)
            {
                if(!element.IsLineElement() && !element.IsArcElement())
                    return false;
            }
            return true;
        }

        #region HighLight Elements In Drawing
        /// <summary>
        /// Clears HiLite for all elements in active model
        /// </summary>
        public static void RemoveAllHighlightsFromDrawing()
        {
            try
            {
                ModelElementsCollection elements = Program.ActiveDgnModel.GetGraphicElements();

                //Remove Highlight For Entire Agenda
                using (Bentley.DgnPlatformNET.ElementAgendaDisplayable elementAgenda = new ElementAgendaDisplayable())
                {
                    // Every graphic element in the model is added so a single call clears all
                    // highlighting.
                    foreach (var element in elements)
                        ((ElementAgenda)elementAgenda).Insert(element, true);
                    elementAgenda.ClearHilite();
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Highlights the supplied element.
        /// </summary>
        /// <param name="element"></param>
        public static void HighlightElement(Bentley.DgnPlatformNET.Elements.Element element)
        {
            if (element == null)
                return;
            using(Bentley.DgnPlatformNET.ElementAgendaDisplayable elementAgenda = new ElementAgendaDisplayable())
            {
                ((ElementAgenda)elementAgenda).Insert(element, true);
                elementAgenda.Hilite();
            }
        }

        /// <summary>
        /// Clears the highlight of the supplied element.
        /// </summary>
        /// <param name="element"></param>
        public static void ClearHighlightElement(Bentley.DgnPlatformNET.Elements.Element element)
        {
            if (element == null)
                return;
            using(Bentley.DgnPlatformNET.ElementAgendaDisplayable elementAgenda = new ElementAgendaDisplayable())
            {
                ((ElementAgenda)elementAgenda).Insert(element, true);
                elementAgenda.ClearHilite();
            }
        }
        #endregion

        /// <summary>
        /// Sets the level of the supplied interop element.
        /// </summary>
        /// <param name="elem"></param>
        /// <param name="levelName"></param>
        public static void SetLevel(Element elem, string levelName)
        {
            SetLevel(Common.ElementUtility.GetElement(elem), levelName);
        }

        /// <summary>
        /// Sets an element's level
        /// </summary>
        /// <param name="element"></param>
        /// <param name="levelName"></param>
        public static void SetLevel(Bentley.DgnPlatformNET.Elements.Element element, string levelName)
        {
            LevelId level = Levels.GetLevelIdByName(levelName);
            ElementPropertiesSetter elementPropSetter = new ElementPropertiesSetter();
            // An unknown level name leaves the element unchanged.
            if (level != LevelId.Invalid)
            {
                elementPropSetter.SetLevel(level);
                elementPropSetter.Apply(element);
            }
        }

        /// <summary>
        /// Sets the symbology of the supplied interop element by Level.
        /// </summary>
        /// <param name="elem"></param>
        /// <param name="levelName"></param>
        public static void SetSymbologyByLevel(Element elem, string levelName)
        {
            SetSymbologyByLevel(Common.ElementUtility.GetElement(elem), levelName);
        }

        /// <summary>
        /// Sets an element's symbology by Level
        /// </summary>
        /// <param name="element"></param>
        /// <param name="levelName"></param>
        public static void SetSymbologyByLevel(Bentley.DgnPlatformNET.Elements.Element element, string levelName)
        {
            LevelId level = Levels.GetLevelIdByName(levelName);

            ElementPropertiesSetter elementPropSetter = new ElementPropertiesSetter();
            // An unknown level name still resets weight, colour and style to by-level, keeping the
            // current level.
            if (level != LevelId.Invalid)
                elementPropSetter.SetLevel(level);
            elementPropSetter.SetWeight(SymbologyValue.WeightByLevel);
            elementPropSetter.SetColor(SymbologyValue.ColorByLevel);
            elementPropSetter.SetLinestyle((int)SymbologyValue.StyleByLevel, null);
            elementPropSetter.Apply(element);
        }

        public static double AnnotationScaleFactor()
        {
            return Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
        }

        /// <summary>
        /// Clones an Element
        /// </summary>
        /// <param name="elementToCopy"></param>
        /// <returns></returns>
        public static Bentley.DgnPlatformNET.Elements.Element Clone(this Bentley.DgnPlatformNET.Elements.Element elementToCopy)
        {
            Bentley.DgnPlatformNET.Elements.Element clonedElement;
            using (ElementCopyContext copier = new ElementCopyContext(Program.ActiveDgnModel))
            {
                // The copy is made in memory only and not written to the model; annotation scaling
                // is turned off so the copy keeps the source size.
                copier.WriteElements = false;
                copier.DisableAnnotationScaling = true;
                clonedElement = copier.DoCopy(elementToCopy);
            }
            return clonedElement;
        }
    }
}
