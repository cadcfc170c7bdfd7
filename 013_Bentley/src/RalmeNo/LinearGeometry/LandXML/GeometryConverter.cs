/*
 * Turns alignment XML into linear and profile geometry. GetGeometry walks the children of every
 * CoordGeom element (Line, Curve, Spiral, IrregularLine and Chain). It reads each point either
 * from inline coordinates or from a named CgPoint looked up in a shared list, scales it by the
 * static unit factor and collects the segments into a LinearComplex. GetVerticalGeometry reads
 * ProfAlign or ProfSurf children into VPIInfo records, derives grades between neighbouring
 * records, and then emits parabolas, vertical arcs and tangent lines into a ProfileComplex. The
 * int overloads return 0 or -1, and the wrappers turn -1 into null. The unit factor is static, so
 * it must be set before converting and it applies to every instance at once.
 */
namespace Bentley.RalmeNo.LinearGeometry.LandXML
{
    using System;
    using System.Collections.Generic;
    using System.Xml;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Globalization;

    using Bentley.GeometryNET;
   
    /// <summary>
    /// An instance holds only the inner spiral type and the minimum length. The unit factor lives
    /// in a static field, so changing it through one converter changes it for all of them.
    /// </summary>
    public sealed class GeometryConverter
    {
        /// <summary>
        /// Constructor of GeometryConverter class.
        /// </summary>
        public GeometryConverter()
        {}
        /// <summary>
        /// Every horizontal coordinate, spiral radius and spiral length read by GetGeometry is
        /// multiplied by this factor. The default of 1.0 leaves file values unchanged, and the
        /// vertical profile never uses it.
        /// </summary>
        private static double s_conversion = 1.0;
        /// <summary>
        /// To a conversion factor from master units to meters.
        /// </summary>
        public static double MasterToMeterConversion
        {
            set { s_conversion = value; }
            get { return s_conversion; }
        }

        /// <summary>
        /// To a conversion factor from meters to master units.
        /// </summary>
        public static double MeterToMasterConversion
        {
            // Both properties share the one field, so this setter stores the reciprocal. For
            // example, setting 1000 stores 0.001, after which MasterToMeterConversion reads 0.001
            // and this getter reads 1000 again.
            set { s_conversion = 1.0 / value; }
            get { return 1.0 / s_conversion; }
        }
        /// <summary>
        /// Used only when a Spiral has spiType "cubic". If InnerSpiralType is never set, the field
        /// keeps the enum's default value.
        /// </summary>
        SpiralType m_spiralType;
        /// <summary>
        /// Sets the spiral type of inner spirals of complex elements. It will be used for IntlineComplex to curveComplex conversions.
        /// </summary>
        public SpiralType InnerSpiralType
        {
            set { m_spiralType = value; }
        }
        /// <summary>
        /// Serves both as the shortest length an element may have and as a tolerance in coordinate
        /// and station comparisons. Some comparisons use raw attribute values before scaling and
        /// others use scaled coordinates, so the same number acts in both unit systems.
        /// </summary>
        private double m_minimumLength = .0001;
        
        /// <summary>
        /// Converts valid XML element of coordinate geometry type to corresponding linear element in the closure version.
        /// If element isn't valid for conversion the null value is returned.
        /// </summary>
        /// <param name="misavan"> instance of XML element</param>
        /// <returns> the corresponding linear element in the closure version or null value</returns>
        public LinearElement GetGeometry(XmlElement misavan)
        {
            LinearElement ret = null;
            // Hands over to the ref overload and keeps its result only on success. The out element
            // stays null when conversion fails.
            if (0 == GetGeometry(ref ret, misavan))
                return ret;
            return null;
        }
        /// <summary>
        /// Converts valid XML element of coordinate geometry type to corresponding linear element in the closure version.
        /// Returns -1 value if element isn't valid for conversion otherwise 0.
        /// </summary>
        /// <param name="linearElement"> instance of linear element</param>
        /// <param name="misavan"> instance of XML element</param>
        /// <returns> returns -1 value if element isn't valid for conversion otherwise 0</returns>
        public int GetGeometry(ref LinearElement linearElement, XmlElement misavan)
        {
            // GetElementsByTagName searches all descendants, not just direct children. Every
            // CoordGeom under misavan is therefore processed, in document order.
            XmlNodeList nodes = misavan.GetElementsByTagName("CoordGeom"); // <-these were children of <Alignment>
            XmlNodeList pntNodes = null;
            // Gathers segments from all CoordGeom nodes in the order they are read. The list
            // becomes the content of the final LinearComplex.
            List<LinearElement> profile = new List<LinearElement>();
            bool invalidElement = false;
            // No CoordGeom at all marks the element invalid, so the loop body below is skipped and
            // the method returns -1.
            if (nodes == null || nodes.Count == 0)
                invalidElement = true;
            foreach (XmlElement node in nodes)
            {
                // Enumerating an XmlElement yields its direct child nodes, which include text and
                // comment nodes as well as elements.
                IEnumerator geoms = node.GetEnumerator();
                // The CgPoint list is cached per CoordGeom. It is fetched lazily on the first
                // pntRef lookup and then reused for the remaining children.
                pntNodes = null;
                // Coordinate tokens are split on space, tab and line feed.
                Char[] split = {' ', '\x9', '\xa' };
                // Once an earlier CoordGeom has set invalidElement, later CoordGeom nodes are not
                // parsed at all. The do-while then stops as soon as any child sets the flag.
                if (!invalidElement && geoms.MoveNext())
                    do
                    {
                        XmlElement geom = geoms.Current as XmlElement;
                        // In a do-while loop, continue jumps to the loop condition, so non-element
                        // nodes are skipped and MoveNext still advances.
                        if (geom == null) continue;
                        // GetAttribute returns an empty string for a missing attribute, so an
                        // element without a length attribute passes the length tests below.
                        string szLength = geom.GetAttribute("length");
                        if (geom.Name == "Line")
                        {
                            // A Line is kept when its length is absent or exceeds the minimum. A
                            // shorter Line is dropped silently, without marking the element
                            // invalid; for example, length "0.00005" is skipped.
                            if (szLength == null || szLength.Length == 0 || Convert.ToDouble(szLength, CultureInfo.InvariantCulture) > m_minimumLength)
                            {
                                DPoint3d start = new DPoint3d();
                                DPoint3d end = new DPoint3d();
                                // Takes the first Start descendant. Its text holds inline
                                // coordinates; when it has one token or none, its pntRef attribute
                                // names a CgPoint instead.
                                XmlElement sub = (XmlElement)geom.GetElementsByTagName("Start")[0];
                                String szLine = sub.InnerText;
                                szLine = szLine.Trim();
                                String[] splarr = szLine.Split(split);
                                if (splarr.Length <= 1)
                                {
                                    String szPointName = sub.GetAttribute("pntRef");
                                    if (szPointName != null && szPointName.Length > 0)
                                    {
                                        // Named points are searched among all CgPoint elements
                                        // below the grandparent of misavan, not below misavan
                                        // itself.
                                        if (pntNodes == null)
                                            pntNodes =
                                                ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                    "CgPoint");
                                        int i = 0;
                                        bool found = false;
                                        // Linear search that stops at the first CgPoint whose name
                                        // matches. Later duplicates are ignored, and the break
                                        // ends the search after the last entry.
                                        if (pntNodes.Count > 0)
                                            while (!found)
                                            {
                                                sub = (XmlElement)pntNodes[i];
                                                if (sub.GetAttribute("name") == szPointName)
                                                {
                                                    found = true;
                                                    szLine = sub.InnerText;
                                                    szLine = szLine.Trim();
                                                    splarr = szLine.Split(split);
                                                }
                                                i++;
                                                if (i >= pntNodes.Count) break;
                                            }
                                    }
                                }
                                // The first token is read as Y and the second as X, with an
                                // optional third token as Z. For example, "1000.5 2000.25 15"
                                // gives X=2000.25, Y=1000.5 and Z=15.
                                if (splarr.Length > 1)
                                {
                                    start.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                    start.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                    if (splarr.Length == 3)
                                        start.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                    else
                                        start.Z = 0.0;
                                }
                                
                                // The End point is resolved the same way as Start, by inline text
                                // first and then pntRef, reusing the cached CgPoint list.
                                sub = (XmlElement)geom.GetElementsByTagName("End")[0];
                                szLine = sub.InnerText;
                                szLine = szLine.Trim();
                                splarr = szLine.Split(split);
                                if (splarr.Length <= 1)
                                {
                                    String szPointName = sub.GetAttribute("pntRef");
                                    if (szPointName != null && szPointName.Length > 0)
                                    {
                                        if (pntNodes == null)
                                            pntNodes =
                                                ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                    "CgPoint");
                                        int i = 0;
                                        bool found = false;
                                        if (pntNodes.Count > 0)
                                            while (!found)
                                            {
                                                sub = (XmlElement)pntNodes[i];
                                                if (sub.GetAttribute("name") == szPointName)
                                                {
                                                    found = true;
                                                    szLine = sub.InnerText;
                                                    szLine = szLine.Trim();
                                                    splarr = szLine.Split(split);
                                                }
                                                i++;
                                                if (i >= pntNodes.Count) break;
                                            }
                                    }
                                }
                                if (splarr.Length > 1)
                                {
                                    end.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                    end.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                    if (splarr.Length == 3)
                                        end.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                    else
                                        end.Z = 0.0;
                                }
                                // The single-argument overload scales X and Y and sets Z to 0. Any
                                // elevation parsed above therefore does not reach the Line.
                                ConvertMasterToDPoint3d(ref start);
                                ConvertMasterToDPoint3d(ref end);
                                profile.Add(new Line(start, end));
                            }
                        }
                        else if (geom.Name == "Curve")
                        {
                            if (szLength == null || szLength.Length == 0 || Convert.ToDouble(szLength, CultureInfo.InvariantCulture) > m_minimumLength)
                            {
                                DPoint3d start = new DPoint3d();
                                DPoint3d end = new DPoint3d();
                                DPoint3d vertex = new DPoint3d();
                                // Rotation is counter-clockwise only for rot="ccw". Any other
                                // value, or a missing attribute, gives clockwise.
                                Hand hand = Hand.Clockwise;
                                hand = geom.GetAttribute("rot") == "ccw" ? Hand.CounterClockwise : Hand.Clockwise;
                                bool chord = false;
                                // Marks the arc as chord-defined only when crvType is exactly
                                // "chord".
                                chord = geom.GetAttribute("crvType") == "chord" ? true : chord;
                                XmlElement sub = (XmlElement)geom.GetElementsByTagName("Start")[0];
                                String szCurve = sub.InnerText;
                                szCurve = szCurve.Trim();
                                String[] splarr = szCurve.Split(split);
                                if (splarr.Length <= 1)
                                {
                                    String szPointName = sub.GetAttribute("pntRef");
                                    if (szPointName != null && szPointName.Length > 0)
                                    {
                                        if (pntNodes == null)
                                            pntNodes =
                                                ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                    "CgPoint");
                                        int i = 0;
                                        bool found = false;
                                        if (pntNodes.Count > 0)
                                            while (!found)
                                            {
                                                sub = (XmlElement)pntNodes[i];
                                                if (sub.GetAttribute("name") == szPointName)
                                                {
                                                    found = true;
                                                    szCurve = sub.InnerText;
                                                    szCurve = szCurve.Trim();
                                                    splarr = szCurve.Split(split);
                                                }
                                                i++;
                                                if (i >= pntNodes.Count) break;
                                            }
                                    }
                                }
                                if (splarr.Length > 1)
                                {
                                    start.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                    start.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                    if (splarr.Length == 3)
                                        start.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                    else
                                        start.Z = 0.0;
                                }
                                sub = (XmlElement)geom.GetElementsByTagName("End")[0];
                                szCurve = sub.InnerText;
                                szCurve = szCurve.Trim();
                                splarr = szCurve.Split(split);
                                if (splarr.Length <= 1)
                                {
                                    String szPointName = sub.GetAttribute("pntRef");
                                    if (szPointName != null && szPointName.Length > 0)
                                    {
                                        if (pntNodes == null)
                                            
                                            pntNodes = ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                    "CgPoint");
                                        int i = 0;
                                        bool found = false;
                                        if (pntNodes.Count > 0)
                                            while (!found)
                                            {
                                                sub = (XmlElement)pntNodes[i];
                                                if (sub.GetAttribute("name") == szPointName)
                                                {
                                                    found = true;
                                                    szCurve = sub.InnerText;
                                                    szCurve = szCurve.Trim();
                                                    splarr = szCurve.Split(split);
                                                }
                                                i++;
                                                if (i >= pntNodes.Count) break;
                                            }
                                    }
                                }
                                if (splarr.Length > 1)
                                {
                                    end.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                    end.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                    if (splarr.Length == 3)
                                        end.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                    else
                                        end.Z = 0.0;
                                }
                                // The Center point is stored in vertex and resolved just like
                                // Start and End.
                                sub = (XmlElement)geom.GetElementsByTagName("Center")[0];
                                szCurve = sub.InnerText;
                                szCurve = szCurve.Trim();
                                splarr = szCurve.Split(split);
                                if (splarr.Length <= 1)
                                {
                                    String szPointName = sub.GetAttribute("pntRef");
                                    if (szPointName != null && szPointName.Length > 0)
                                    {
                                        if (pntNodes == null)
                                            pntNodes =
                                                ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                    "CgPoint");
                                        int i = 0;
                                        bool found = false;
                                        if (pntNodes.Count > 0)
                                            while (!found)
                                            {
                                                sub = (XmlElement)pntNodes[i];
                                                if (sub.GetAttribute("name") == szPointName)
                                                {
                                                    found = true;
                                                    szCurve = sub.InnerText;
                                                    szCurve = szCurve.Trim();
                                                    splarr = szCurve.Split(split);
                                                }
                                                i++;
                                                if (i >= pntNodes.Count) break;
                                            }
                                    }
                                }
                                if (splarr.Length > 1)
                                {
                                    vertex.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                    vertex.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                    if (splarr.Length == 3)
                                        vertex.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                    else
                                        vertex.Z = 0.0;
                                }
                                ConvertMasterToDPoint3d(ref start);
                                ConvertMasterToDPoint3d(ref end);
                                ConvertMasterToDPoint3d(ref vertex);
                                CircularArc arc;
                                // Distinct end points give an arc through start and end about the
                                // center, in the given hand. When start and end coincide in XY,
                                // the code instead builds a full circle whose radius is the XY
                                // distance from center to start, with angles 0 and 2π.
                                if (!start.EqualsXY(end))
                                    arc = CircularArc.Create7(vertex, start, end, hand);
                                else
                                    arc = CircularArc.Create1(vertex, vertex.DistanceXY(start), 0, Math.PI * 2);
                                // An arc that comes back null is left out without invalidating the
                                // element. The chord flag is set only on arcs that are added.
                                if (arc != null)
                                {
                                    if (chord)
                                        arc.IsChordDefined = true;
                                    profile.Add(arc);
                                }
                            }
                        }
                        else if (geom.Name == "Spiral")
                        {
                            // A Spiral needs a length attribute. Without one it is skipped
                            // silently, and a length not above the minimum is skipped as well.
                            if (szLength.Length != 0)
                                if (Convert.ToDouble(szLength, CultureInfo.InvariantCulture) > m_minimumLength)
                                {
                                    double _length = Convert.ToDouble(szLength, CultureInfo.InvariantCulture);
                                    SpiralType type;
                                    // Maps spiType onto SpiralType. "cubic" takes the
                                    // InnerSpiralType setting, and an unknown or missing spiType
                                    // falls back to Clothoid.
                                    if (geom.GetAttribute("spiType") == "clothoid")
                                        type = SpiralType.Clothoid;
                                    else if (geom.GetAttribute("spiType") == "biquadratic")
                                        type = SpiralType.Biquadratic;
                                    else if (geom.GetAttribute("spiType") == "bloss")
                                        type = SpiralType.Bloss;
                                    else if (geom.GetAttribute("spiType") == "sinusoid")
                                        type = SpiralType.Sinusoid;
                                    else if (geom.GetAttribute("spiType") == "cosine")
                                        type = SpiralType.Cosine;
                                    else if (geom.GetAttribute("spiType") == "cubic")
                                        type = m_spiralType;
                                    else
                                        type = SpiralType.Clothoid;
                                    DPoint3d start = new DPoint3d();
                                    XmlElement sub;
                                    sub = (XmlElement) geom.GetElementsByTagName("Start")[0];
                                    String szSpiral = sub.InnerText;
                                    szSpiral = szSpiral.Trim();
                                    String[] splarr = szSpiral.Split(split);
                                    if (splarr.Length <= 1)
                                    {
                                        String szPointName = sub.GetAttribute("pntRef");
                                        if (szPointName != null && szPointName.Length > 0)
                                        {
                                            if (pntNodes == null)
                                                pntNodes =
                                                ((XmlElement)(misavan.ParentNode.ParentNode)).GetElementsByTagName(
                                                    "CgPoint");
                                            int i = 0;
                                            bool found = false;
                                            if (pntNodes.Count > 0)
                                                while (!found)
                                                {
                                                    sub = (XmlElement)pntNodes[i];
                                                    if (sub.GetAttribute("name") == szPointName)
                                                    {
                                                        found = true;
                                                        szSpiral = sub.InnerText;
                                                        szSpiral = szSpiral.Trim();
                                                        splarr = szSpiral.Split(split);
                                                    }
                                                    i++;
                                                    if (i >= pntNodes.Count) break;
                                                }
                                        }
                                    }
                                    if (splarr.Length > 1)
                                    {
                                        start.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                        start.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                        if (splarr.Length == 3)
                                            start.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                        else
                                            start.Z = 0.0;
                                    }
                                    // Start is scaled before the PI is read, so both points are in
                                    // the same units when the bearing is computed.
                                    ConvertMasterToDPoint3d(ref start);
                                    DPoint3d pi = new DPoint3d();
                                    sub = (XmlElement) geom.GetElementsByTagName("PI")[0];
                                    szSpiral = sub.InnerText;
                                    szSpiral = szSpiral.Trim();
                                    splarr = szSpiral.Split(split);
                                    if (splarr.Length <= 1)
                                    {
                                        String szPointName = sub.GetAttribute("pntRef");
                                        if (szPointName != null && szPointName.Length > 0)
                                        {
                                            if (pntNodes == null)
                                                pntNodes =
                                                    ((XmlElement)(misavan.ParentNode.ParentNode)).GetElementsByTagName(
                                                        "CgPoint");
                                            int i = 0;
                                            bool found = false;
                                            if (pntNodes.Count > 0)
                                                while (!found)
                                                {
                                                    sub = (XmlElement)pntNodes[i];
                                                    if (sub.GetAttribute("name") == szPointName)
                                                    {
                                                        found = true;
                                                        szSpiral = sub.InnerText;
                                                        szSpiral = szSpiral.Trim();
                                                        splarr = szSpiral.Split(split);
                                                    }
                                                    i++;
                                                    if (i >= pntNodes.Count) break;
                                                }
                                        }
                                    }
                                    if (splarr.Length > 1)
                                    {
                                        pi.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                        pi.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                        if (splarr.Length == 3)
                                            pi.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                        else
                                            pi.Z = 0.0;
                                    }
                                    ConvertMasterToDPoint3d(ref pi);
                                    // read the initial radius
                                    szSpiral = geom.GetAttribute("radiusStart");
                                    double radius0 = 0;
                                    if (szSpiral != "INF" && szSpiral != "-INF")
                                    {
                                        double tmp = Convert.ToDouble(szSpiral, CultureInfo.InvariantCulture);
                                        radius0 = s_conversion * tmp;
                                    }
                                    szSpiral = geom.GetAttribute("radiusEnd");
                                    double radius1 = 0;
                                    if (szSpiral != "INF" && szSpiral != "-INF")
                                    {
                                        double tmp = Convert.ToDouble(szSpiral, CultureInfo.InvariantCulture);
                                        radius1 = s_conversion * tmp;
                                    }
                                    // The spiral length is scaled the same way as the coordinates.
                                    // The raw value was used only for the minimum-length test
                                    // above.
                                    double length = s_conversion * _length;
                                    // Bearing of the line from start to PI, in radians from the X
                                    // axis. For start (0,0) and PI (-10,10), atan(10/-10) is -π/4,
                                    // and adding π for the negative X difference gives 3π/4.
                                    double bearn = 0.0;
                                    if (Math.Abs(pi.X - start.X) < m_minimumLength)
                                    {
                                        // When the PI is directly north or south of the start
                                        // (within the minimum), the division is skipped and the
                                        // bearing is set to ±π/2.
                                        bearn = (pi.Y > start.Y) ? Math.PI / 2.0 : -Math.PI / 2.0;
                                    }
                                    else
                                    {
                                        double tmp = (pi.Y - start.Y);
                                        bearn = Math.Atan(tmp / (pi.X - start.X));
                                        if (pi.X - start.X < 0)
                                            bearn = bearn + Math.PI;
                                    }
                                    Hand rot = Hand.Clockwise;
                                    rot = geom.GetAttribute("rot") == "ccw"
                                        ? Hand.CounterClockwise
                                        : Hand.Clockwise;
                                    // When both radii are negative the spiral is forced
                                    // counter-clockwise, whatever rot says. The negative radii are
                                    // still passed on unchanged.
                                    if (radius0 < 0 && radius1 < 0)
                                    {
                                        rot = Hand.CounterClockwise;
                                    }
                                    // The spiral is built only from start point, radii, length,
                                    // bearing, type and hand. The End element is read afterwards
                                    // purely to check the result.
                                    Spiral spi = new Spiral(start, radius0, radius1, length, bearn, type, rot);
                                    DPoint3d spiraloid = new DPoint3d();
                                    // The End point is resolved like the other points, but only X
                                    // and Y are used; Z is forced to 0.
                                    sub = (XmlElement)geom.GetElementsByTagName("End")[0];
                                    szSpiral = sub.InnerText;
                                    szSpiral = szSpiral.Trim();
                                    splarr = szSpiral.Split(split);
                                    if (splarr.Length <= 1)
                                    {
                                        String szPointName = sub.GetAttribute("pntRef");
                                        if (szPointName != null && szPointName.Length > 0)
                                        {
                                            if (pntNodes == null)
                                                pntNodes =
                                                    ((XmlElement)(misavan.ParentNode.ParentNode)).GetElementsByTagName(
                                                        "CgPoint");
                                            int i = 0;
                                            bool found = false;
                                            if (pntNodes.Count > 0)
                                                while (!found)
                                                {
                                                    sub = (XmlElement)pntNodes[i];
                                                    if (sub.GetAttribute("name") == szPointName)
                                                    {
                                                        found = true;
                                                        szSpiral = sub.InnerText;
                                                        szSpiral = szSpiral.Trim();
                                                        splarr = szSpiral.Split(split);
                                                    }
                                                    i++;
                                                    if (i >= pntNodes.Count) break;
                                                }
                                        }
                                    }
                                    if (splarr.Length > 1)
                                    {
                                        spiraloid.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                        spiraloid.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                        spiraloid.Z = 0.0;
                                    }
                                    ConvertMasterToDPoint3d(ref spiraloid);
                                    // The computed spiral end must lie within 0.005 of the End
                                    // point in scaled units on both X and Y. A mismatch marks the
                                    // whole element invalid, which stops the loop and makes the
                                    // method return -1 even if earlier segments were parsed.
                                    if (null != spi &&
                                        Math.Abs(spiraloid.X - spi.EndPoint.Coordinates.X) < 0.005 &&
                                        Math.Abs(spiraloid.Y - spi.EndPoint.Coordinates.Y) < 0.005)
                                    {
                                        invalidElement = false;
                                    }
                                    else
                                    {
                                        invalidElement = true;
                                    }
                                    if (!invalidElement)
                                        profile.Add(spi);
                                }
                        }
                        else if (geom.Name == "IrregularLine")
                        {
                            // Unlike Line and Curve, an IrregularLine whose length is not above
                            // the minimum marks the whole element invalid instead of being
                            // skipped.
                            if (szLength == null || szLength.Length == 0 || Convert.ToDouble(szLength, CultureInfo.InvariantCulture) > m_minimumLength)
                            {
                                DPoint3d start = new DPoint3d();
                                DPoint3d end = new DPoint3d();
                                XmlElement sub = (XmlElement)geom.GetElementsByTagName("Start")[0];
                                String szLine = sub.InnerText;
                                szLine = szLine.Trim();
                                String[] splarr = szLine.Split(split);
                                if (splarr.Length <= 1)
                                {
                                    String szPointName = sub.GetAttribute("pntRef");
                                    if (szPointName != null && szPointName.Length > 0)
                                    {
                                        if (pntNodes == null)
                                            pntNodes =
                                                ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                    "CgPoint");
                                        int i = 0;
                                        bool found = false;
                                        if (pntNodes.Count > 0)
                                            while (!found)
                                            {
                                                sub = (XmlElement)pntNodes[i];
                                                if (sub.GetAttribute("name") == szPointName)
                                                {
                                                    found = true;
                                                    szLine = sub.InnerText;
                                                    szLine = szLine.Trim();
                                                    splarr = szLine.Split(split);
                                                }
                                                i++;
                                                if (i >= pntNodes.Count) break;
                                            }
                                    }
                                }
                                if (splarr.Length > 1)
                                {
                                    start.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                    start.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                    if (splarr.Length == 3)
                                        start.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                    else
                                        start.Z = 0.0;
                                }
                                sub = (XmlElement)geom.GetElementsByTagName("End")[0];
                                szLine = sub.InnerText;
                                szLine = szLine.Trim();
                                splarr = szLine.Split(split);
                                if (splarr.Length <= 1)
                                {
                                    String szPointName = sub.GetAttribute("pntRef");
                                    if (szPointName != null && szPointName.Length > 0)
                                    {
                                        if (pntNodes == null)
                                            pntNodes =
                                                ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                    "CgPoint");
                                        int i = 0;
                                        bool found = false;
                                        if (pntNodes.Count > 0)
                                            while (!found)
                                            {
                                                sub = (XmlElement)pntNodes[i];
                                                if (sub.GetAttribute("name") == szPointName)
                                                {
                                                    found = true;
                                                    szLine = sub.InnerText;
                                                    szLine = szLine.Trim();
                                                    splarr = szLine.Split(split);
                                                }
                                                i++;
                                                if (i >= pntNodes.Count) break;
                                            }
                                    }
                                }
                                if (splarr.Length > 1)
                                {
                                    end.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                    end.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                    if (splarr.Length == 3)
                                        end.Z = Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                    else
                                        end.Z = 0.0;
                                }
                                ConvertMasterToDPoint3d(ref start);
                                ConvertMasterToDPoint3d(ref end);
                                // A 2D point list is used first. When there is none, the code
                                // looks for a 3D list and steps through its tokens three at a
                                // time.
                                sub = (XmlElement)geom.GetElementsByTagName("PntList2D")[0];
                                int nDim = 2;
                                if (sub == null)
                                {
                                    sub = (XmlElement)geom.GetElementsByTagName("PntList3D")[0];
                                    nDim = 3;
                                }
                                // without a point list only the closing line is added
                                if (sub != null)
                                {
                                    szLine = sub.InnerText;
                                    szLine = szLine.Trim();
                                    splarr = szLine.Split(split);
                                    // sometime point list could be empty
                                    if (splarr.Length > 0)
                                    {
                                        DPoint3d inter = new DPoint3d();
                                        // Builds a polyline from start through each listed point;
                                        // the closing line below then runs to end. Start A, list
                                        // P1 P2 and end B give A-P1, P1-P2 and P2-B. Each listed
                                        // point, like the others, is Y then X, is scaled, and
                                        // loses its Z.
                                        for (int i = 0; i < splarr.Length; i += nDim)
                                        {
                                            inter.X = Convert.ToDouble(splarr[i + 1], CultureInfo.InvariantCulture);
                                            inter.Y = Convert.ToDouble(splarr[i], CultureInfo.InvariantCulture);
                                            if (nDim == 2)
                                                inter.Z = 0.0;
                                            else
                                                inter.Z = Convert.ToDouble(splarr[i + 2], CultureInfo.InvariantCulture);
                                            ConvertMasterToDPoint3d(ref inter);
                                            profile.Add(new Line(start, inter));
                                            start = inter;
                                        }
                                    }
                                }
                                // Always added, so an IrregularLine without a point list becomes a
                                // single line from start to end.
                                profile.Add(new Line(start, end));
                            }
                            else
                            {
                                invalidElement = true;
                            }
                        }
                        else if (geom.Name == "Chain")
                        {
                            if (szLength == null || szLength.Length == 0 || Convert.ToDouble(szLength, CultureInfo.InvariantCulture) > m_minimumLength)
                            {
	                            // The Chain's text is a list of CgPoint names, not coordinates.
	                            // Each name is resolved against the cached CgPoint list.
	                            String chain = geom.InnerText;
	                            chain = chain.Trim();
                                String[] pntarr = chain.Split(split);
                                int size = pntarr.Length;
                                // The array is sized for every name, but j counts only the names
                                // that resolved. Names with no matching CgPoint are left out.
                                DPoint3d[] pnts = new DPoint3d[size];
                                int j = 0;
                                for (int i = 0; i < size; i++)
                                {
                                    if (pntNodes == null)
                                        pntNodes =
                                            ((XmlElement)misavan.ParentNode.ParentNode).GetElementsByTagName(
                                                "CgPoint");
                                    int count = 0;
                                    bool found = false;
                                    if (pntNodes.Count > 0)
                                        while (!found)
                                        {
                                            XmlElement sub = (XmlElement)pntNodes[count];
                                            // The first CgPoint with a matching name supplies the
                                            // point, read as Y, X and optional Z and then scaled
                                            // with Z flattened.
                                            if (sub.GetAttribute("name") == pntarr[i])
                                            {
                                                found = true;
                                                chain = sub.InnerText;
                                                chain = chain.Trim();
                                                String[] splarr = chain.Split(split);
                                                DPoint3d conv = new DPoint3d();
                                                conv.X = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                                conv.Y = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                                if (splarr.Length == 2)
                                                    conv.Z = 0.0;
                                                else
                                                    conv.Z =
                                                        Convert.ToDouble(splarr[2], CultureInfo.InvariantCulture);
                                                ConvertMasterToDPoint3d(ref conv);
                                                pnts[j++] = conv;
                                            }
                                            count++;
                                            if (count >= pntNodes.Count) break;
                                        }
                                }
                                // Joins consecutive resolved points with lines, so n resolved
                                // points give n-1 lines. Names "p1 p2 p3" that all resolve give
                                // p1-p2 and p2-p3, and fewer than two give none.
                                for (int i = 0; i < j - 1; i++)
                                   profile.Add(new Line(pnts[i], pnts[i + 1]));
                            }
                        }
                        else
                        {
                            // Any other child element name invalidates the whole conversion. The
                            // break leaves the do-while at once.
                            invalidElement = true;
                            break;
                        }
                    } while (!invalidElement && geoms.MoveNext());
            }
            // Success needs at least one segment and no invalid flag. Otherwise linearElement is
            // left untouched and -1 is returned.
            if (profile.Count > 0 && !invalidElement)
            {
                linearElement = new LinearComplex(profile.ToArray());
                return 0;
            }
            return -1;
        }
        /// <summary>
        /// Converts valid XML element of horizontal alignment type and XML element of coord geom type corresponding with the horizontal geometry to profile complex in the closure version.
        /// If element isn't valid for conversion the null value is returned.
        /// </summary>
        /// <param name="halg"> instance of XML element of horizontal alignment type</param>
        /// <param name="misavan"> instance of XML element of coord geom type</param>
        /// <returns> the corresponding profile complex in the closure version or null value</returns>
        public ProfileElement GetVerticalGeometry(XmlElement halg, XmlElement misavan)
        {
            ProfileElement ret = null;
            // Hands over to the ref overload and keeps its result only on success. It returns null
            // when there is no ProfAlign or ProfSurf content or when the content is invalid.
            if (0 == GetVerticalGeometry(ref ret, halg, misavan))
                return ret;
            return null;
        }
        /// <summary>
        /// Converts valid XML element of horizontal alignment type and XML element of profAlign geometry type corresponding with the horizontal geometry to profile complex in the closure version.
        /// Returns -1 value if element isn't valid for conversion otherwise 0.
        /// </summary>
        /// <param name="profileElement"> instance of profile element</param>
        /// <param name="halg"> instance of XML element of horizontal alignment type</param>
        /// <param name="misavan"> instance of XML element of profAlign geom type</param>
        /// <returns> returns -1 value if element isn't valid for conversion otherwise 0</returns>
        public int GetVerticalGeometry(ref ProfileElement profileElement, XmlElement halg, XmlElement misavan)
        {
            // paths collects the output segments, and data collects one VPIInfo per vertical
            // point. pi tracks the previous two-token entry so that grades can be assigned between
            // neighbours.
            List<ProfileElement> paths = new List<ProfileElement>();
            List<VPIInfo> data = new List<VPIInfo>();
            VPIInfo pi = null;
            bool invalidElement = false;
            // Only ProfAlign or ProfSurf is read. Any other element leaves paths empty, so -1 is
            // returned.
            if (misavan.Name == "ProfAlign" || misavan.Name == "ProfSurf")
            {
                IEnumerator geoms = misavan.GetEnumerator();
                if (geoms.MoveNext())
                    do
                    {
                        VPIInfo info;
                        XmlElement geom = geoms.Current as XmlElement;
                        // Comment and text nodes are skipped; continue jumps to the MoveNext
                        // condition of the do-while.
                        if (geom == null) continue;
                        {
                            String profile = geom.InnerText;
                            if (profile == null) continue;
                            profile = profile.Trim();
                            Char[] split = {' ', '\x9', '\xa' };
                            String[] splarr = profile.Split(split);
                            // A child whose text splits into exactly two tokens is read as a
                            // station and elevation pair. Lengths and radius start at zero unless
                            // the element type below sets them.
                            if (splarr.Length == 2)
                            {
                                info = new VPIInfo();
                                info.Station = Convert.ToDouble(splarr[0], CultureInfo.InvariantCulture);
                                info.elev = Convert.ToDouble(splarr[1], CultureInfo.InvariantCulture);
                                info.radius = 0.0;
                                info.slopeIn = 0.0;
                                info.slopeOut = 0.0;
                                // Two-token elements with names other than these four keep
                                // lengthIn and lengthOut at the field default of 0, so they act
                                // like a plain PVI.
                                if (geom.Name == "PVI")
                                {
                                    info.lengthIn = 0.0;
                                    info.lengthOut = 0.0;
                                }
                                else if (geom.Name == "ParaCurve")
                                {
                                    // A symmetric parabola splits its length evenly about the PVI.
                                    // For example, length 200 gives 100 on each side.
                                    double length = Convert.ToDouble(
                                        geom.GetAttribute("length"), CultureInfo.InvariantCulture) * 0.5;
                                    info.lengthIn = length;
                                    info.lengthOut = length;
                                }
                                else if (geom.Name == "UnsymParaCurve")
                                {
                                    info.lengthIn =
                                        Convert.ToDouble(geom.GetAttribute("lengthIn"),
                                                         CultureInfo.InvariantCulture);
                                    info.lengthOut =
                                        Convert.ToDouble(geom.GetAttribute("lengthOut"),
                                                         CultureInfo.InvariantCulture);
                                }
                                else if (geom.Name == "CircCurve")
                                {
                                    // A circular vertical curve is split evenly like a ParaCurve.
                                    // These half lengths are replaced later by tangent lengths
                                    // computed from the radius.
                                    double length = Convert.ToDouble(
                                        geom.GetAttribute("length"), CultureInfo.InvariantCulture) * 0.5;
                                    info.lengthIn = length;
                                    info.lengthOut = length;
                                    info.radius =
                                        Convert.ToDouble(geom.GetAttribute("radius"),
                                                         CultureInfo.InvariantCulture);
                                }
                                // The grade between neighbours is rise over run, given to both the
                                // previous entry's outgoing slope and this entry's incoming slope.
                                // For example, (100, 10) followed by (200, 12) gives a slope of
                                // 0.02.
                                if (pi != null)
                                {
                                    double slope = (info.elev - pi.elev) / (info.Station - pi.Station);
                                    info.slopeIn = slope;
                                    pi.slopeOut = slope;
                                }
                                data.Add(info);
                                // Only two-token entries become the previous point. PntList2D
                                // entries are not linked by grades.
                                pi = info;
                            }
                            else
                            {
                                if (geom.Name == "PntList2D")
                                {
                                    // Reads the list as station and elevation pairs with zero
                                    // lengths and slopes. The i + 1 bound ignores a trailing odd
                                    // token.
                                    for (int i = 0; i + 1 < splarr.Length; i += 2)
                                    {
                                        VPIInfo elev = new VPIInfo();
                                        elev.Station = Convert.ToDouble(splarr[i], CultureInfo.InvariantCulture);
                                        elev.elev = Convert.ToDouble(splarr[i + 1], CultureInfo.InvariantCulture);
                                        elev.radius = 0.0;
                                        elev.slopeIn = 0.0;
                                        elev.slopeOut = 0.0;
                                        elev.lengthIn = 0.0;
                                        elev.lengthOut = 0.0;
                                        data.Add(elev);
                                    }
                                }
                                else if (geom.Name != "Feature")
                                    invalidElement = true;
                            }
                        }
                    } while (geoms.MoveNext());
                if (!invalidElement)
                {
                    double firstSta = 0.0;
                    // Every output station is made relative to the horizontal alignment's
                    // staStart. Without that attribute, stations are used as they are read. No
                    // unit factor is applied anywhere in the vertical profile.
                    String szFirstSta = halg.GetAttribute("staStart");
                    if (szFirstSta != null && szFirstSta.Length > 0)
                    {
                        firstSta = Convert.ToDouble(szFirstSta, CultureInfo.InvariantCulture);
                    }
                    // For circular curves, replaces the half lengths with horizontal tangent
                    // lengths computed from the radius and the grade change. The last entry is
                    // never adjusted.
                    for (int i = 0; i < data.Count - 1; i++)
                    {
                        if (data[i].lengthIn > 0.0 && data[i].lengthOut > 0.0 &&
                            data[i].radius != 0.0)
                        {
                            double lenOut, lenIn;
                            // The radius is made positive here, and the arc construction below
                            // relies on this.
                            double rad = Math.Abs(data[i].radius);
                            data[i].radius = rad;
                            double slopeOut = Math.Atan(data[i].slopeOut);
                            // The deflection is the absolute difference of the grade angles. For
                            // slopeIn 0.02, slopeOut -0.02 and radius 1000, the angle is about
                            // 0.04 rad and the tangent length a is tan(0.02)·1000, about 20.0.
                            double angle = Math.Abs(slopeOut - Math.Atan(data[i].slopeIn));

                            double a = Math.Tan(angle * 0.5) *
                                data[i].radius;

                            // Projects the tangent length onto the station axis using each side's
                            // grade. In the example, cos(atan(0.02))·20.0 gives about 19.996 for
                            // both sides.
                            lenIn = Math.Cos(Math.Atan(data[i].slopeIn)) * a;
                            data[i].lengthIn = lenIn;
                            lenOut = Math.Cos(Math.Atan(data[i].slopeOut)) * a;

                            data[i].lengthOut = lenOut;
                        }
                    }
                    // Each pass emits the curve at data[i-1], if it has one, followed by the
                    // tangent from the end of that curve to the start of the curve at data[i].
                    for (int i = 1; i < data.Count; i++)
                    {
                        VPIInfo _in = data[i - 1];
                        double l = _in.lengthIn;
                        // A curve is emitted only when both half lengths are positive. Otherwise
                        // the code falls through to a straight line from the point itself.
                        if (l > 0.0)
                        {
                            double g = _in.lengthOut;
                            if (g > 0.0)
                            {
                                // A zero radius means a parabola. pnt is the PVI with a relative
                                // station, and start and mid are the incoming and outgoing tangent
                                // offsets (length, length·grade).
                                if (_in.radius == 0.0)
                                {
                                    DPoint3d start = new DPoint3d();
                                    DPoint3d mid = new DPoint3d();
                                    DPoint3d pnt = new DPoint3d();
                                    pnt.X = _in.Station - firstSta;
                                    pnt.Y = _in.elev;
                                    pnt.Z = 0.0;
                                    start.X = _in.lengthIn;
                                    start.Y = _in.lengthIn * _in.slopeIn;
                                    mid.X = _in.lengthOut;
                                    mid.Y = _in.lengthOut * _in.slopeOut;
                                    // Half lengths equal within the minimum give a single parabola
                                    // about the PVI spanning lengthIn + lengthOut.
                                    if (Math.Abs(_in.lengthOut - _in.lengthIn) < m_minimumLength)
                                    {
                                        double length = _in.lengthOut + _in.lengthIn;
                                        paths.Add(new ProfileParabola(pnt, start, mid, length));
                                    }
                                    else
                                    {
                                        DPoint3d endPoint = new DPoint3d();
                                        DPoint3d startPoint = new DPoint3d();
                                        DPoint3d newStart = new DPoint3d();
                                        // An unsymmetric curve is split into two parabolas meeting
                                        // at a point between the tangent midpoints. For station
                                        // 500, elevation 50, lengthIn 40, lengthOut 60, slopeIn
                                        // 0.01 and slopeOut -0.02, startPoint is (480, 49.8),
                                        // endPoint is (530, 49.4) and newStart is (50, -0.4).
                                        startPoint.X = _in.Station - _in.lengthIn * 0.5 - firstSta;
                                        double tmp = start.Y * 0.5;
                                        startPoint.Y = _in.elev - tmp;
                                        endPoint.X = _in.lengthOut * 0.5 + _in.Station - firstSta;
                                        tmp = mid.Y * 0.5;
                                        endPoint.Y = _in.elev + tmp;
                                        newStart.X = endPoint.X - startPoint.X;
                                        newStart.Y = endPoint.Y - startPoint.Y;
                                        paths.Add(new ProfileParabola(startPoint, start, newStart, _in.lengthIn));
                                        paths.Add(new ProfileParabola(endPoint, newStart, mid, _in.lengthOut));
                                    }
                                    // The tangent runs from this curve's end (station + lengthOut)
                                    // to the next curve's start (next station - next lengthIn). It
                                    // is added only if its horizontal span exceeds the minimum.
                                    VPIInfo tmp0 = data[i];
                                    mid.X = tmp0.Station - tmp0.lengthIn - firstSta;
                                    mid.Y = tmp0.elev - tmp0.lengthIn * tmp0.slopeIn;
                                    start.X = _in.lengthOut + _in.Station - firstSta;
                                    start.Y = _in.lengthOut * _in.slopeOut + _in.elev;
                                    if (Math.Abs(mid.X - start.X) > m_minimumLength)
                                        paths.Add(new ProfileLine(start, mid));
                                }
                                else
                                {
                                    // A vertical arc with negligible total length emits nothing,
                                    // not even the tangent after it.
                                    if (l + g <= m_minimumLength)
                                        continue;
                                    DPoint3d start = new DPoint3d();
                                    DPoint3d end = new DPoint3d();
                                    // The arc starts lengthIn before the PVI and ends lengthOut
                                    // after it, with elevations taken along the incoming and
                                    // outgoing grades.
                                    start.X = _in.Station - l - firstSta;
                                    start.Y = _in.elev - _in.lengthIn * _in.slopeIn;
                                    start.Z = 0.0;
                                    end.X = _in.lengthOut + _in.Station - firstSta;
                                    end.Y = _in.lengthOut * _in.slopeOut + _in.elev;
                                    end.Z = 0.0;
                                    double rad = _in.radius;
                                    // The sweep is the signed change in grade angle. For the
                                    // example grades 0.02 then -0.02 it is about -0.04 rad.
                                    double sweep = Math.Atan(_in.slopeOut) - Math.Atan(_in.slopeIn);
                                    paths.Add(new ProfileCircularArc(start, end, rad, sweep));
                                    // Adds the tangent from the end of the arc to the start of the
                                    // next curve, under the same minimum-span test used for
                                    // parabolas.
                                    VPIInfo tmp1 = data[i];
                                    end.X = tmp1.Station - tmp1.lengthIn - firstSta;
                                    end.Y = tmp1.elev - tmp1.lengthIn * tmp1.slopeIn;
                                    start.X = _in.lengthOut + _in.Station - firstSta;
                                    start.Y = _in.lengthOut * _in.slopeOut + _in.elev;
                                    if (Math.Abs(end.X - start.X) > m_minimumLength)
                                        paths.Add(new ProfileLine(start, end));
                                }
                                // Skips the plain line below, because the tangent has already been
                                // added.
                                continue;
                            }
                        }
                        // Without a curve at data[i-1], a line runs from that point to the start
                        // of the next curve. For a PVI at (0, 10) followed by a ParaCurve at
                        // station 100, elevation 12, lengthIn 20 and slopeIn 0.02, the line ends
                        // at (80, 11.6).
                        VPIInfo tmp2 = data[i];
                        DPoint3d to0 = new DPoint3d();
                        DPoint3d from = new DPoint3d();
                        from.X = _in.Station - firstSta;
                        from.Y = _in.elev;
                        to0.X = tmp2.Station - tmp2.lengthIn - firstSta;
                        to0.Y = tmp2.elev - tmp2.lengthIn * tmp2.slopeIn;
                        if (Math.Abs(to0.X - from.X) > m_minimumLength)
                            paths.Add(new ProfileLine(from, to0));
                    }
                }
            }
            // Returns -1 when nothing was produced, whether from a wrong element name, invalid
            // content or too few points. profileElement is then left unchanged.
            if (paths.Count == 0)
                return -1;
            // Copies the list into an array for the ProfileComplex constructor.
            ProfileElement[] profArr = new ProfileElement[paths.Count];
            for (int i = 0; i < paths.Count; i++)
                profArr[i] = paths[i];
            profileElement = new ProfileComplex(profArr);
            return 0;
        }
        /// <summary>
        /// Helper class to get and store VPI information info. 
        /// </summary>
        public class VPIInfo
        {
            /// <summary>
            /// Station as read from the file; staStart is subtracted only when segments are built.
            /// </summary>
            public double Station;
            public double elev;
            /// <summary>
            /// Horizontal distance from the curve start to the PVI; 0 means there is no curve on
            /// this side.
            /// </summary>
            public double lengthIn;
            /// <summary>
            /// Grade of the tangent arriving at this point, as rise over run; it stays 0 for the
            /// first point.
            /// </summary>
            public double slopeIn;
            public double lengthOut;
            public double slopeOut;
            /// <summary>
            /// Vertical curve radius; 0 selects a parabola or no curve. It is made positive before
            /// arcs are built.
            /// </summary>
            public double radius;
            public VPIInfo()
            {
            }
        };
        /// <summary>
        /// Divides by the shared factor. With a factor of 0.3048, 1 becomes about 3.2808.
        /// </summary>
        public double MetersToMaster(double value)
        {
            return (1.0 / s_conversion) * value;
        }
        /// <summary>
        /// Applies the inverse factor to all three coordinates. Unlike the default master-to-meter
        /// conversion, Z is scaled rather than dropped.
        /// </summary>
        public void ConvertDPoint3dToMaster(ref DPoint3d p)
        {
            double tmp = p.X;
            p.X = (1.0 / s_conversion) * tmp;
            tmp = p.Y;
            p.Y = (1.0 / s_conversion) * tmp;
            tmp = p.Z;
            p.Z = (1.0 / s_conversion) * tmp;
        }
        /// <summary>
        /// Multiplies by the shared factor, the same scaling GetGeometry applies to radii and
        /// spiral lengths.
        /// </summary>
        public double MasterToMeters(double value)
        {
            return s_conversion * value;
        }
        /// <summary>
        /// Scales X and Y by the shared factor. Z is either zeroed or scaled as well; MarshalAs
        /// makes the bool a one-byte value when the method is called through interop.
        /// </summary>
        public void ConvertMasterToDPoint3d(ref DPoint3d p, [MarshalAs(UnmanagedType.U1)] bool flattenElevations)
        {
            double tmp = p.X;
            p.X = s_conversion * tmp;
            tmp = p.Y;
            p.Y = s_conversion * tmp;
            if (flattenElevations)
                p.Z = 0.0;
            else
            {
                tmp = p.Z;
                p.Z = s_conversion * tmp;
            }
        }
        /// <summary>
        /// Always flattens, so every point GetGeometry converts through this overload ends with Z =
        /// 0.
        /// </summary>
        public void ConvertMasterToDPoint3d(ref DPoint3d p)
        {
            ConvertMasterToDPoint3d(ref p, true);
        }
    }
}
