namespace PlaceBlockGroup
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Bentley.Interop.MicroStationDGN;

    /// <summary>
    /// contains utilities for extracting line elements from line strings
    /// and finding the closests line to a point
    /// </summary>
    internal class LineStrings
    {
        /// <summary>
        /// Extracts lines from a linestring
        /// </summary>
        /// <param name="linestring">lineElement</param>
        /// <returns>List of line elements that were extracted</returns>
        private static List<LineElement> LinesFromLineString(LineElement linestring)
        {
            List<LineElement> linesInLineString = new List<LineElement>();
            var vertexCollection = linestring.GetVertices();
            // One segment per pair of neighbouring vertices: a string with n vertices gives n - 1
            // lines, and one with fewer than two vertices gives none.
            for (int i = 1; i < linestring.VerticesCount; i++)
            {
                linesInLineString.Add(Program.microstation.CreateLineElement2(null, vertexCollection[i - 1], vertexCollection[i]));
            }

            return linesInLineString;
        }

       
        /// <summary>
        /// Tells you whether a point is collinear to a line element
        /// </summary>
        /// <param name="line">Line element</param>
        /// <param name="pointonline">Point that's suspected of being on that line</param>
        /// <returns></returns>
        private static bool PointsAreCollinear(LineElement line, Point3d pointonline)
        {
            var z1 = line.StartPoint;
            var z2 = pointonline;
            var z3 = line.EndPoint;
            // This is half the signed area of the triangle start, point, end using X and Y only,
            // so Z is ignored; e.g. (0,0), (1,1), (2,0) gives area 1, not collinear.
            double area = 0.5 * ((z1.X - z2.X) * (z2.Y - z3.Y) - (z2.X - z3.X) * (z1.Y - z2.Y));
            // The fixed tolerance is in drawing units, so the test is stricter or looser depending
            // on the file's scale.
            if (Math.Abs(area) < 0.00001)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Checks to see if the length of the line is greater than the distance between the points
        /// </summary>
        /// <param name="line">Line element</param>
        /// <param name="pointonline">point thats on the line</param>
        /// <returns></returns>
        private static bool linelengthgreater(LineElement line, Point3d pointonline)
        {
            // Only the distance from the start point is compared, so a point beyond the start on
            // the extended line still passes; the collinearity test must also hold.
            var distance = Program.microstation.Point3dDistance(line.StartPoint, pointonline);
            if (line.Length >= distance)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Give a LineString and a point, this finds the closest line on the linestring to the point
        /// </summary>
        /// <param name="linestring">line string element</param>
        /// <param name="pointonline">point</param>
        /// <returns>returns the closests line on the string to the point.</returns>
        public static LineElement FindClosestLine2Point(LineElement linestring, Point3d pointonline)
        {
            var lines = LinesFromLineString(linestring);
            foreach (var line in lines)
            {
                // The first segment that matches wins, so at a shared vertex the earlier segment
                // is returned.
                if (linelengthgreater(line, pointonline) && PointsAreCollinear(line, pointonline))
                {
                    // When no segment matches, the first segment is returned; a string with fewer
                    // than two vertices makes lines empty and lines[0] throws.
                    return line;
                }
            }

            //failure return the first line..not good but what else can we do?
            return lines[0];
        }
    }
}
