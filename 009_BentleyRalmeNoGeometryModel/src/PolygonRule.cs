/*
 * Builds horizontal linear geometry from an ordered list of vertices, each with coordinates, an
 * optional fillet radius and an optional ruled point entry stored under the vertex's tag. Vertices
 * come from InsertVertex, or are rebuilt index by index through the SetVertexDefinition setters.
 * ConstructTarget first copies ruled point coordinates into the vertices, then passes the list to
 * the nested evaluator, which chains lines and fillet arcs into a linear complex, closed when
 * GenerateClosedArea is set. The same evaluator answers the ARC, PT, PERP and START geometry tags
 * for IGeometryTagProvider, and the signed shoelace area sets the orientation used in those
 * answers.
 */
using System;
using System.Collections.Generic;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Driving a closed surface using a defined polygon
    /// </summary>
    public class PolygonRule : BaseLinElemHorizontalRule ,IGeometryTagProvider,IAllowDrop
    {
        #region logger
        private ILogger m_logger;
        /// <summary>
        /// The logger is created on first use and named after the runtime type, so a derived class
        /// logs under its own name.
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }
                return m_logger;
            }
        }
        #endregion logger

        #region definitions
        /// <summary>
        /// Private constructor used through Create when the rule is rebuilt from persisted data.
        /// </summary>
        private PolygonRule()
        {
        }
        #endregion definitions

        #region Construction
        /// <summary>
        /// Construct from a <seealso cref="CivilModel"/> and a list of vertices
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="points"></param>
        /// <param name="generateClosedArea"></param>
        /// <param name="factory"></param>
        public PolygonRule(Model.CivilModel civilModel, IList<PolygonRule.VertexParameter> points, bool generateClosedArea,
            ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            // Each point is appended at the end (index -1) and gets a fresh tag, so list order is
            // vertex order.
            GenerateClosedArea = generateClosedArea;
            foreach (VertexParameter point in points)
            {
                InsertVertex(-1, point);
            }
            CreateGeometry(factory, true);
        }
        #endregion Construction

        #region vertex handling

        internal int VerticesCount
        {
            get
            {
                return m_vertexDefinitionList.Count;
            }
        }

        /// <summary>
        /// if true then the polygon is closed into an area.
        /// </summary>
        public bool GenerateClosedArea { get; internal set;}

        internal PolygonRule.VertexParameter this[int index]
        {
            get
            {
                // Indices at or past the vertex count give null instead of throwing.
                if (index < VerticesCount)
                {
                    return GetVertexParameter(index);
                }
                else
                {
                    return null;
                }
            }
        }
        private List<PolygonVertexDefinition> m_vertexDefinitionList = new List<PolygonVertexDefinition>();
        
        /// <summary>
        /// A vertex with a point entry stored under its tag is returned as a ruled parameter
        /// carrying that entry. Otherwise the stored coordinates are used, and the stored radius is
        /// used in both cases.
        /// </summary>
        private VertexParameter GetVertexParameter(int index)
        {
            VertexParameter parameter;
            PolygonVertexDefinition vertexDefinition = GetVertexDefinition(index);
            PointEntry pointEntry = GetPointEntry(index);
            if (pointEntry != null)
            {
                parameter = new VertexParameter(pointEntry, vertexDefinition.Radius);
            }
            else
            {
                parameter = new VertexParameter(vertexDefinition.Coordinates, vertexDefinition.Radius);
            }
            return parameter;
        }

        private IEnumerable<VertexParameter> GetVertices()
        {
            for (int index = 0; index < VerticesCount; index++)
            {
                yield return GetVertexParameter(index);
            }
        }

        /// <summary>
        /// Return a copy of all vertices defined
        /// </summary>
        public IReadOnlyList<PolygonRule.VertexParameter> Vertices
        {
            get
            {
                // A new list is built on every call, so the result is a snapshot that later vertex
                // edits do not change.
                return new List<VertexParameter>(GetVertices()).AsReadOnly();
            }
        }

        public bool AllowDrop()
            {
                return false;
            }
        #endregion vertex handling

        #region persistence
        internal static PolygonRule Create()
        {
            return new PolygonRule();
        }

        internal PolygonVertexDefinition GetVertexDefinition(
               int arrayIndex)
        {
            return m_vertexDefinitionList[arrayIndex];
        }

        /// <summary>
        /// When the index equals the current count, a new empty definition is appended. This lets
        /// the persistence setters rebuild the list one index at a time in ascending order.
        /// </summary>
        private PolygonVertexDefinition GetOrCreateAtIndex(int index)
        {
            PolygonVertexDefinition vertexDefinition = null;
            if (index >= m_vertexDefinitionList.Count)
            {
                // If the array is not long enough then add a new element at the end.
                vertexDefinition = PolygonVertexDefinition.Create();
                m_vertexDefinitionList.Insert(index, vertexDefinition);
            }
            else
            {
                vertexDefinition = m_vertexDefinitionList[index];
            }
            return vertexDefinition;
        }

        /// <summary>
        /// The persistence setters each set one field of the definition at the given index,
        /// creating that definition if it does not exist yet.
        /// </summary>
        internal void SetVertexDefinitionTag(
               int arrayIndex,
               uint tag)
        {
            GetOrCreateAtIndex(arrayIndex).Tag = tag;
        }

        internal void SetVertexDefinitionRuledRadius(
               int arrayIndex,
               bool val)
        {
            GetOrCreateAtIndex(arrayIndex).RuledRadius = val;
        }

        internal void SetVertexDefinitionRuledPoint(
               int arrayIndex,
               bool val)
        {
            GetOrCreateAtIndex(arrayIndex).RuledPoint = val;
        }

        internal void SetVertexDefinitionRadius(
               int arrayIndex,
               double val)
        {
            GetOrCreateAtIndex(arrayIndex).Radius = val;
        }

        internal void SetVertexDefinitionCoordinates(
              int arrayIndex,
              DPoint3d val)
        {
            GetOrCreateAtIndex(arrayIndex).Coordinates = val;
        }
        #endregion persistence

        #region rule building
        /// <summary>
        /// The definition is removed first, and then the rule entry stored under its tag. Indices
        /// of the vertices after it shift down by one.
        /// </summary>
        public void RemoveVertexAt(int arrayIndex)
        {
            PolygonVertexDefinition vertexDefinition = m_vertexDefinitionList[arrayIndex];
            m_vertexDefinitionList.RemoveAt(arrayIndex);
            RemoveEntry(vertexDefinition.Tag, GetEntry(vertexDefinition.Tag));
        }

        /// <summary>
        /// Zero means not yet seeded; the counter is filled from the existing tags on first use.
        /// </summary>
        private uint m_nextTag = 0;
        private uint GetNextTag()
        {
            // On first use the counter starts from the largest existing tag. With tags {3, 7} the
            // next calls return 8, then 9. Tags are not reused after a removal.
            if (m_nextTag == 0)
            {
                foreach (PolygonVertexDefinition item in m_vertexDefinitionList)
                {
                    if (item.Tag > m_nextTag)
                    {
                        m_nextTag = item.Tag;
                    }
                }
            }
            m_nextTag++;
            return m_nextTag;
        }

        public void InsertVertex(int arrayIndex, VertexParameter parameter)
        {
            uint tag = GetNextTag();
            PolygonVertexDefinition vertexDefinition = new PolygonVertexDefinition(tag, parameter.Coordinates, parameter.Radius);
            // An index of -1 appends; any other index inserts before the vertex currently at that
            // position.
            if (arrayIndex == -1)
            {
                m_vertexDefinitionList.Add(vertexDefinition);
            }
            else
            {
                m_vertexDefinitionList.Insert(arrayIndex, vertexDefinition);
            }

            // A ruled vertex stores a shallow copy of its point entry under the new tag and is
            // marked RuledPoint, so UpdateCoordinates can later follow the point.
            if (parameter.RuledPoint != null)
            {
                AddEntry(tag, parameter.RuledPoint.ShallowCopy());
                vertexDefinition.RuledPoint = true;
            }
        }
        /// <summary>
        /// Only the definitions are cleared; entries stored under their tags are not removed here.
        /// </summary>
        internal void CleanupVertices()
        {
            m_vertexDefinitionList.Clear();
        }
        #endregion rule building

        #region overridden methods
        /// <summary>
        /// Additionnal integrity checks
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
        /// <summary>
        /// Runs before each construction so that vertices tied to a point entry take that point's
        /// current coordinates.
        /// </summary>
        private void UpdateCoordinates()
        {
            foreach (PolygonVertexDefinition vertexDefinition in m_vertexDefinitionList)
            {
                PointEntry entry = GetEntry(vertexDefinition.Tag) as PointEntry;
                if (entry != null)
                {
                    //If coordinated were ruled but point is not already defined, then reset ruled indicator to allow the manually defined point to be used.
                    if (vertexDefinition.RuledPoint && !entry.PointElement.IsConstrained)
                    {
                        vertexDefinition.RuledPoint = false;
                    }
                    vertexDefinition.Coordinates = entry.PointElement.Coordinates;
                }
            }
        }

        internal PointEntry GetPointEntry(int index)
        {
            PolygonVertexDefinition vertexDefinition = GetVertexDefinition(index);
            PointEntry point = GetEntry(vertexDefinition.Tag) as PointEntry;
            return point;
        }

        /// <summary>
        /// Override method for parent class implementation of LinearEntity
        ///   
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            // Coordinates are refreshed before evaluation; the evaluator reads the definitions
            // directly.
            UpdateCoordinates();
            return new TargetEvaluator_0(this).Result;
        }

        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
           return base.HasImpact(changeInfo);
        }
        #endregion overridden methods

        #region internal class
        /// <summary>
        /// A structure that links an element with its tag
        /// </summary>
        internal class TaggedLinearElement
        {
            public TaggedLinearElement(ElementTag tag, LinearElement geometry)
            {
                Tag = tag;
                Geometry = geometry;
            }

            public ElementTag Tag { get; private set; }

            public LinearElement Geometry {get; private set;}

            /// <summary>
            /// Only derived tags can be created, because the constructor is protected.
            /// </summary>
            public class ElementTag
            {
                protected ElementTag(bool onVertex, int index)
                {
                    IsOnVertex = onVertex;
                    VertexIndex = index;
                }

                /// <summary>
                /// Indicates whether or not the element is associated with a vertex
                /// </summary>
                public bool IsOnVertex { get; private set; }
                /// <summary>
                /// Index in the vertex array, if not associated with a vertex, this value
                ///   indicates the end of the vertex that it was from. ie: line connecting v0 to v1, index 1
                /// </summary>
                public int VertexIndex { get; private set; }

            };

            public class SinglePartTag : ElementTag
            {
                public SinglePartTag(bool onVertex, int index)
                    : base(onVertex, index)
                {
                }
            };
        };
        #endregion internal class

        /// <summary>
        /// Evaluating the target here means an empty list is returned when construction fails or
        /// does not give a LinearComplex. Otherwise there is one tag per vertex, with bucket index
        /// equal to the vertex index.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            Log.debug(this.GetType()?.ToString() + "GetValidGeometryTags");
            List<GeometryTagBucket> validGeometryTags = new List<GeometryTagBucket>();
            if (!(ConstructTarget() is LinearComplex))
            {
                return validGeometryTags;
            }
            for(int i = 0; i < m_vertexDefinitionList.Count; i++)
               
            {
               GeometryTag tag = GeometryTag.CreateForIndex(i);
                  validGeometryTags.Add(new GeometryTagBucket(i, tag));
            }
            GeometryTag.Log(validGeometryTags, Log);
            return validGeometryTags;
        }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
           // A new evaluator is built for each request, so the answer reflects the current
           // vertices.
           return new TargetEvaluator_0(this).GetGeometryFromTag(tag);
        }

        /// <summary>
        /// Evaluates the polygon once in its constructor and keeps the resulting lines and arcs in
        /// order as tagged elements. Result then assembles them into one linear element.
        /// </summary>
        private class TargetEvaluator_0 : List<TaggedLinearElement>
        {
          
            internal ConstructPIResult [] VertexResult { get; private set; }
            /// <summary>
            /// Set once any fillet arc is added; Result then checks that every arc joins its
            /// neighbours.
            /// </summary>
            bool m_containsArc;
            private PolygonRule m_parent;

            /// <summary>
            /// Arc null with Error false means no fillet was requested or possible. Error true
            /// means the fillet could not be fitted, and the vertex is drawn as a sharp corner.
            /// </summary>
            internal struct ConstructPIResult
            {
                public CircularArc Arc{ get; set;}
                public bool Error { get; set;}
            }
            /// <summary>
            /// Initializes a new instance of the PolygonRule.TargetEvaluator class.
            /// </summary>
            public TargetEvaluator_0(PolygonRule parent)
            {
                m_parent = parent ;
                VertexResult = new ConstructPIResult[VertexDefinitionList.Count];

                // With no vertices, the element list stays empty and Result returns null.
                if (VertexDefinitionList.Count == 0)
                {
                    return;
                }

                for (int arrayIndex = 0; arrayIndex < VertexDefinitionList.Count; arrayIndex++)
                {
                    // Fillets are tried on every vertex of a closed area, but only on interior
                    // vertices of an open polyline. Its first and last points stay sharp.
                    ConstructPIResult result = new ConstructPIResult();

                    //
                    // Is there a circle ?
                    //
                    if (m_parent.GenerateClosedArea || (arrayIndex != 0 && arrayIndex != VertexDefinitionList.Count - 1))
                    {
                        result = ConstructCircleOnVertex(arrayIndex);
                    }

                    //
                    // Do we have a circle ?
                    //
                    if (result.Arc is not null && !result.Error)
                    {
                        // The preceding segment stops at the arc's start tangent point instead of
                        // at the vertex itself.
                        if (arrayIndex > 0)
                        {
                            //got to the beginning of the circle instead of the pI
                            AddLine(arrayIndex - 1, result.Arc.StartPoint.Coordinates);
                        }
                        // add the circle
                        m_containsArc = true;
                        Add(new TaggedLinearElement(new TaggedLinearElement.SinglePartTag(true, arrayIndex), result.Arc));
                        // On the last vertex, the closing line runs from the arc's end back to the
                        // start of the first element.
                        if (arrayIndex == VertexDefinitionList.Count - 1)
                        {
                            AddClosingLine();
                        }
                    }
                    else
                    {
                        // Without an arc, a straight segment runs from the previous element's end
                        // to the vertex. This also covers a fillet that failed.
                        if (arrayIndex > 0)
                        {
                            //add a line to the current point
                            AddLine(arrayIndex - 1, VertexDefinitionList[arrayIndex].Coordinates);
                        }

                        //
                        //check last arc, if closed area and no circle
                        //
                        if (arrayIndex == VertexDefinitionList.Count - 1 && m_parent.GenerateClosedArea)
                        {
                            //close with a line
                            AddClosingLine();
                        }
                    }
                    VertexResult[arrayIndex] = result;
                }


            }

            private List<PolygonVertexDefinition> VertexDefinitionList { get { return m_parent.m_vertexDefinitionList; } }
            private bool GenerateClosedArea { get { return m_parent.GenerateClosedArea; } }
            private bool IsClockwise { get { return m_parent.IsClockwise(); } }

            /// <summary>
            /// Converts between an azimuth measured clockwise from north and a direction measured
            /// counterclockwise from the x axis; both use π/2 minus the angle.
            /// </summary>
            private static double AzimuthToDirection(double azimuth)
            {
                return BCMath.NormalizeAngle(Math.PI / 2 - azimuth); ;
            }
            private static double DirectionToAzimuth(double direction)
            {
                return BCMath.NormalizeAngle(Math.PI / 2 - direction);
            }

            /// <summary>
            /// Returns the clockwise angle from the first azimuth to the second for inputs in [0,
            /// 2π). Each input gets a quadrant number by counting quarter turns up to 2π. Example:
            /// 0 reaches 2π after four steps, giving quadrant 1. Same quadrant with direct2 &lt;
            /// direct1 wraps by 2π; a lower quadrant uses 2π minus the difference. Example: π/4 to
            /// 7π/4 gives 3π/2, and 0.1 to 0.05 gives 2π − 0.05.
            /// </summary>
            private static double AngleRightBetweenAzimuths(double direct1, double direct2)
            {
                int nbQudrant1;
                int nbQudrant2;
                double lDirect1 = direct1;
                double directionAngle = -1;
                nbQudrant1 = 5;
                while (lDirect1 < 2 * Math.PI)
                {
                    lDirect1 += Math.PI / 2;
                    nbQudrant1--;
                }
                double lDirect2 = direct2;
                nbQudrant2 = 5;
                while (lDirect2 < 2 * Math.PI)
                {
                    lDirect2 += Math.PI / 2;
                    nbQudrant2--;
                }

                if (nbQudrant2 == nbQudrant1)
                {
                    if (direct2 < direct1)
                    {
                        direct2 += 2 * Math.PI;
                    }

                    directionAngle = direct2 - direct1;
                }

                if (nbQudrant2 > nbQudrant1)
                {
                    directionAngle = direct2 - direct1;
                }

                if (nbQudrant2 < nbQudrant1)
                {
                    directionAngle = 2 * Math.PI - (direct1 - direct2);
                }
                return directionAngle;
            }

            /// <summary>
            /// Tags are matched by their string form. ARC first reuses a fillet arc already built
            /// at that vertex. Otherwise ARC gives a short line along the corner's bisector. PT
            /// gives a zero-length line at the vertex. PERP gives the segment that ends at the
            /// vertex. START gives the first segment, with its orientation in UserData. Unknown
            /// tags return null.
            /// </summary>
            public LinearElement GetGeometryFromTag(GeometryTag tag)
            {
                if (tag.ToString().StartsWith("ARC"))//beginning search in the list element created
                {
                    //search in the Tagged element list for existing element generated above
                    foreach (var taggedElement in this)
                    {
                        if ((taggedElement.Tag.IsOnVertex) && (tag.ToString().Equals("ARC" + taggedElement.Tag.VertexIndex.ToString())))
                        {
                            return taggedElement.Geometry;
                        }
                    }
                }
                //elements not existing in a tagged element are generated below:
                for (int i = 0;i<VertexDefinitionList.Count;i++)
                {

                    PolygonVertexDefinition vertex = VertexDefinitionList[i];
                    if (tag.ToString().Equals("ARC" + i.ToString()))
                    {
                        // The bisector length is a quarter of the distance to the previous vertex,
                        // or to vertex 1 when i is 0.
                        int azSegmentIndex0 = i == 0 ? 1 : i - 1;
                        int nextVertexIndex = i;
                        int previousVertexIndex = i;
                        int nextVertex = i;
                        PolygonVertexDefinition azDirElement0 = VertexDefinitionList[azSegmentIndex0];
                        double direction = 0;
                        // Closed areas wrap around for the neighbours. An open polyline mirrors
                        // its end vertices onto their only neighbour, so both legs coincide there.
                        if(GenerateClosedArea)
                        {
                            previousVertexIndex = i == 0 ? VertexDefinitionList.Count - 1 : i - 1;
                            nextVertex = i == VertexDefinitionList.Count - 1 ? 0 : i + 1;
                        }
                        else
                        {
                            previousVertexIndex = i == 0 ? 1 : i - 1;
                            nextVertex = i == VertexDefinitionList.Count - 1 ? VertexDefinitionList.Count - 2 : i + 1;

                        }
                        if(nextVertex>=0 && nextVertex<VertexDefinitionList.Count && 
                           previousVertexIndex >= 0 && previousVertexIndex < VertexDefinitionList.Count)
                        {
                            // li1 points from the vertex to the previous neighbour and li2 to the
                            // next one; nextVertexIndex holds the current vertex index.
                            Line li1 = Line.Create1(VertexDefinitionList[nextVertexIndex].Coordinates, VertexDefinitionList[previousVertexIndex].Coordinates);
                            Line li2 = Line.Create1(VertexDefinitionList[nextVertexIndex].Coordinates, VertexDefinitionList[nextVertex].Coordinates);
                            
                            // Each half-angle is half the clockwise sweep from one leg to the
                            // other. The smaller half is added to its leg's azimuth, which gives
                            // the bisector of the smaller angle between the legs. Example: legs at
                            // azimuths 0 and π/2 give half-angles π/4 and 3π/4, so the azimuth is
                            // π/4.
                            var angleDirectionVersusVertexLi1 = AngleRightBetweenAzimuths(DirectionToAzimuth( li1.Direction), DirectionToAzimuth( li2.Direction))/2;
                            var angleDirectionVersusVertexLi2 = AngleRightBetweenAzimuths(DirectionToAzimuth( li2.Direction), DirectionToAzimuth( li1.Direction))/2;

                            double azDir;

                            if (angleDirectionVersusVertexLi1 < angleDirectionVersusVertexLi2)
                                azDir = angleDirectionVersusVertexLi1 + DirectionToAzimuth(li1.Direction);
                            else
                                azDir = angleDirectionVersusVertexLi2 + DirectionToAzimuth(li2.Direction);

                            direction = AzimuthToDirection( azDir);
                            _ = m_parent.TargetLinearEntity.Geometry;
                            if(GenerateClosedArea&& m_parent.IsClockwise())
                            {
                                direction=BCMath.NormalizeAngle(direction);
                            }
                        }

                        return Line.CreateByStartPointDirectionDistance(vertex.Coordinates, direction, vertex.Coordinates.DistanceXY(azDirElement0.Coordinates)/4);

                    }
                    if (tag.ToString().Equals("PT" + i.ToString()))
                    {
                        return new Line(vertex.Coordinates, vertex.Coordinates);
                    }

                    if (tag.ToString().Equals("PERP" + i.ToString()))
                    {
                        // For vertex 0, a closed area returns the closing segment from the last
                        // vertex, and an open polyline returns a zero-length line at the vertex.
                        if( i == 0 && GenerateClosedArea)
                            return new Line(VertexDefinitionList[VertexDefinitionList.Count-1].Coordinates, VertexDefinitionList[i].Coordinates);
                        
                        else if (i == 0 && !GenerateClosedArea)
                            return new Line(VertexDefinitionList[i].Coordinates, VertexDefinitionList[i].Coordinates);

                        else if (i != 0)
                            return new Line(VertexDefinitionList[i-1].Coordinates, VertexDefinitionList[i].Coordinates);

                    }
                    if (tag.ToString().Equals("START") && i == 0)
                    {
                        Line subLine = new Line(VertexDefinitionList[i].Coordinates, VertexDefinitionList[i+1].Coordinates);
                        // UserData carries the orientation: −1 when the signed area marks the
                        // vertices as clockwise, 1 otherwise.
                        subLine.UserData = IsClockwise ? (long)-1 : (long)1;
                        return subLine;
                    }
                }

                return null;
            }
            private void AddLine(int index, DPoint3d pt2)
            {
                DPoint3d point1 = GetLastPoint();
                // Segments shorter than the point tolerance are skipped, so a fillet that ends
                // exactly at the next point adds no zero-length line.
                if (!point1.IsWithinToleranceXY(pt2, ComparisonHelpers.POINT_TOLERANCE))
                {
                    Add(new TaggedLinearElement(new TaggedLinearElement.SinglePartTag(false, index), new Line(point1, pt2)));
                }
            }

            /// <summary>
            /// Closes back to the start of the first element, which is the arc's start point when
            /// vertex 0 has a fillet. The closing line is tagged with index 0.
            /// </summary>
            private void AddClosingLine()
            {
                AddLine(0, GetFirstPoint());
            }
            private DPoint3d GetLastPoint()
            {
                // Before any element exists, the first vertex stands in as the previous end point.
                if (Count == 0)
                {
                    return VertexDefinitionList[0].Coordinates;
                }
                else
                {
                    return this[Count - 1].Geometry.EndPoint.Coordinates;
                }
            }

            private DPoint3d GetFirstPoint()
            {
                if (Count == 0)
                {
                    return VertexDefinitionList[0].Coordinates;
                }
                return this[0].Geometry.StartPoint.Coordinates;
            }
            #region circular arc creation methods
            //This method generate a circleonvertex
            private ConstructPIResult ConstructCircleOnVertex(int arrayIndex)
            {
                // Tries to fit a fillet of the vertex's radius between the incoming and outgoing
                // legs. A zero radius, or fewer than three vertices, returns no arc without an
                // error.
                ConstructPIResult result = new ConstructPIResult() { Error = false, Arc = null };

                if (VertexDefinitionList[arrayIndex].Radius == 0)
                {
                    return result;
                }
                if (VertexDefinitionList.Count < 3)
                {
                    return result;
                }

                DPoint3d startPoint;
                // For vertex 0 the incoming leg starts at the last vertex. For other vertices it
                // starts at the end of the last element, which is an arc's end when the previous
                // vertex was filleted.
                if (arrayIndex == 0)
                {
                    startPoint = VertexDefinitionList[VertexDefinitionList.Count - 1].Coordinates;
                }
                else
                {
                    //case will get an error, if the segment before is a circle
                    startPoint = GetLastPoint();
                }
                DPoint3d pointInter = VertexDefinitionList[arrayIndex].Coordinates;
                DPoint3d endPoint;
                // For the last vertex the outgoing leg ends at the first element's start, so a
                // fillet already built on vertex 0 is taken into account.
                if (arrayIndex == (VertexDefinitionList.Count - 1))
                {
                    //case will get an error, if the segment after is a circle
                    endPoint = GetFirstPoint();
                }
                else
                {
                    endPoint = VertexDefinitionList[arrayIndex + 1].Coordinates;
                }
                Line start = new Line(startPoint, pointInter);
                Line end = new Line(pointInter, endPoint);

                TLCLTFromAnyToAnyConstructor constructor = new TLCLTFromAnyToAnyConstructor(start, end, true);
                constructor.Radius = VertexDefinitionList[arrayIndex].Radius;
                // The near point is the XY midpoint of the two outer leg ends, and it selects
                // which transition sector's solution is used.
                constructor.NearPoint = new DPoint3d((startPoint.X + endPoint.X) / 2, (startPoint.Y + endPoint.Y) / 2, 0);

                TransitionSector sector = constructor.GetNearPointSector(false, constructor.NearPoint);
                LinearElement solution = constructor.GetSolution(false, sector);


                if (solution == null)
                {
                    result.Error = true;
                    return result;
                }
                // When the solver returns a complex, only its first sub-element is kept, and only
                // if it is a circular arc.
                if (solution is LinearComplex)
                {
                    solution = (solution as LinearComplex).GetSubLinearElements()[0] as CircularArc;
                }

                if (solution == null)
                {
                    result.Error = true;
                    return result;
                }

                Line connectStart = new Line(solution.StartPoint.Coordinates, pointInter);
                Line connectEnd = new Line(pointInter, solution.EndPoint.Coordinates);
                // The fillet is rejected when a tangent point lies farther from the vertex than
                // the leg length, allowing for the tolerance. Example: legs of 10 with a tangent
                // distance of 12 give an error.
                if (connectStart.Length > start.Length + Helpers.DefaultPointToPointTolerance ||
                    connectEnd.Length > end.Length + Helpers.DefaultPointToPointTolerance)
                {
                    result.Error = true;
                    return result;
                }

                result.Arc = solution as CircularArc;
                return result;
            }
            /// <summary>
            /// Convert the list of linear elements to an array of linear elements.
            /// </summary>
            /// <returns>
            /// An array of all linear element in the current list. This method builds and returns a new array
            ///    at each method call.
            /// </returns>
            private LinearElement [] ToArrayOfLinearElement()
            {
                LinearElement []result = new LinearElement[this.Count]; ;
                int nIndexOfLinearElement = 0;
                foreach(var taggedElement in this)
                {
                   if(taggedElement.Geometry is not null)
                    {
                        result[nIndexOfLinearElement++] = taggedElement.Geometry;
                    }
                }
                return result;
            }
            #endregion circle creation methods

            #region result accessor
            public LinearElement Result
            {
                get
                {
                    if (Count == 0)
                    {
                        return null;
                    }

                    LinearElement result = null;

                    // Because useComplex is set to true here, the complex branch is the one that
                    // runs.
                    bool useComplex = true;
                    if (m_containsArc || useComplex) // never use another liens complex
                    {
                        // An open polyline becomes a LinearComplex and a closed area becomes a
                        // ClosedLinearComplex, both built from the element array.
                        if (!m_parent.GenerateClosedArea)
                        {
                            result = new LinearComplex(ToArrayOfLinearElement());
                        }
                        else
                        {
                            result = new ClosedLinearComplex(ToArrayOfLinearElement());
                        }
                        if (m_containsArc)
                        {
                            LinearComplex linearComplexResult = result as LinearComplex;
                            bool accept = true;
                            // Every junction that touches an arc must meet within the point
                            // tolerance, or the whole result is dropped.
                            for (int i = 1; i < linearComplexResult.SubLinearElementsCount; ++i)
                            {
                                LinearElement previous = linearComplexResult.GetSubLinearElementAtIndex(i - 1);
                                LinearElement next = linearComplexResult.GetSubLinearElementAtIndex(i);
                                if (previous is CircularArc || next is CircularArc)
                                {
                                    if (!previous.EndPoint.Coordinates.IsWithinToleranceXY(next.StartPoint.Coordinates, ComparisonHelpers.POINT_TOLERANCE))
                                    {
                                        accept = false;
                                        break;
                                    }
                                }
                            }
                            if (!accept)
                            {
                                result = null;
                            }
                        }
                    }
                    else
                    {
                        List<DPoint3d> result2 = new List<DPoint3d>();
                        for (int arrayIndex = 0; arrayIndex < VertexDefinitionList.Count; arrayIndex++)
                        {
                            PolygonVertexDefinition vertexDefinition = VertexDefinitionList[arrayIndex];
                            result2.Add(vertexDefinition.Coordinates);
                        }
                        if (!m_parent.GenerateClosedArea)
                        {
                            result = LineString.Create1(result2.ToArray());
                        }
                        else
                        {
                            result = ClosedLineString.CreateClosedLineString(result2.ToArray());
                        }
                    }

                    // A geometry of zero length is returned as null, the same as a failed
                    // construction.
                    if (result != null && result.Length == 0)
                    {
                        result = null;
                    }
                    return result;
                }
            }


            #endregion
        }

        /// <summary>
        /// Shoelace sum with the sign flipped, so clockwise vertices give a positive area. The
        /// square (0,0), (1,0), (1,1), (0,1) is counterclockwise and gives −1. Fewer than three
        /// points give 0.
        /// </summary>
        private double GetArea(List<DPoint3d> points)
        {
            double area = 0;
            if (points.Count > 2)
            {
                List<DPoint3d> workingPoints = new List<DPoint3d>();
                foreach (DPoint3d item in points)
                {
                    workingPoints.Add(item);
                }
                //close the polygon
                workingPoints.Add(points[0]);
                // The working list repeats the first point at the end, so the last term closes the
                // polygon.
                for (int i = 0; i < workingPoints.Count - 1; i++)
                {
                    area += workingPoints[i + 1].X * workingPoints[i].Y - workingPoints[i].X * workingPoints[i + 1].Y;
                }
            }
            area *= 0.5;
            return area;
        }

        private bool IsClockwise()
        {
            List<DPoint3d> PolygonPoints = new List<DPoint3d>();
            foreach (PolygonVertexDefinition vertexDefinition in m_vertexDefinitionList)
            {
                PolygonPoints.Add(vertexDefinition.Coordinates);
            }
            double area = GetArea(PolygonPoints);
            // Only the raw vertex coordinates are used; fillet radii do not affect orientation. A
            // zero area counts as not clockwise.
            return area > 0;
        }

        /// <summary>
        /// Created using the parameter when a vertex is inserted.
        /// </summary>
        public class VertexParameter
        {
            //coordinates of the point
            public DPoint3d Coordinates { get; private set; }
            //radius at the tip.
            public double Radius { get; private set; }
            //p oint in case of a ruled point
            public PointEntry RuledPoint { get; private set; }

            /// <summary>
            /// Plain vertex with fixed coordinates; RuledPoint stays null.
            /// </summary>
            public VertexParameter(DPoint3d coordinates, double radius)
            {
                this.Coordinates = coordinates;
                this.Radius = radius;
               
            }

            /// <summary>
            /// Ruled vertex: the coordinates are copied from the point when the parameter is built,
            /// and the entry is kept so InsertVertex can store it.
            /// </summary>
            public VertexParameter(PointEntry ruledPoint, double radius)
            {
                this.Coordinates = ruledPoint.PointElement.Coordinates;
                this.Radius = radius;
                this.RuledPoint = ruledPoint;
            }
        }
    }
}
