using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel.Domain;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileByPIRule : ProfileEntityRuleWithContext, IGeometryTagProvider
    {
        #region Public

        /// <summary>
        /// The VertexParameter structure.
        /// </summary>
        public class VertexParameter
        {
            #region Public

            /// <summary>
            /// Gets the 3D coordinates of the point.
            /// </summary>
            public DPoint3d Coordinates { get; private set; }

            /// <summary>
            /// Gets the VCParameter.
            /// </summary>
            public double VCParameter { get; private set; }

            public PointEntry RuledPoint { get; private set; }

            #endregion // Public

            #region Constructor

            /// <summary>
            /// Initializes a new instance of the <see cref="VertexParameter"/> struct.
            /// </summary>
            /// <param name="coordinates">The 3D coordinates of the point.</param>
            /// <param name="vcParameter">The VCParameter.</param>
            public VertexParameter(DPoint3d coordinates, double vcParameter)
            {
                this.Coordinates = coordinates;
                this.VCParameter = vcParameter;
            }

            public VertexParameter(PointEntry ruledPoint, double vcParameter)
            {
                this.Coordinates = ruledPoint.PointElement.Coordinates;
                this.VCParameter = vcParameter;
                this.RuledPoint = ruledPoint;
            }

            #endregion // Constructor
        }


        #endregion // Public

        #region Private

        /// <summary>
        /// An object used for logging.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;

        /// <summary>
        /// The list of Vertices 
        /// </summary>
        private List<PIDefinition> m_vertexDefinitionList = new List<PIDefinition>();

        /// <summary>
        /// The next tag.
        /// </summary>
        private uint m_nextTag;

        #endregion // Private

        #region Constructors

        /// <summary>
        /// Prevents a default instance of the <see cref="ProfileByPIRule"/> class from being created.
        /// </summary>
        private ProfileByPIRule()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ProfileByPIRule"/> class.
        /// </summary>
        /// <param name="civilModel">The civil model.</param>
        /// <param name="points">The points.</param>
        /// <param name="factory">The factory.</param>
        public ProfileByPIRule(Model.CivilModel civilModel, IList<VertexParameter> points, BaseProfileEntityFactory factory) : 
            base(civilModel)
        {
            // An index of -1 appends, so the vertices keep the caller's order until evaluation
            // sorts them by station.
            foreach (VertexParameter parameter in points)
            {
                InsertVertex(-1, parameter);
            }

            CreateGeometry(factory, true);
        }

        #endregion // Constructors

        #region Properties

        /// <summary>
        /// Gets the members count.
        /// </summary>
        /// <value>The members count.</value>
        internal int VerticesCount
        {
            get
            {
                return m_vertexDefinitionList.Count;
            }
        }

        /// <summary>
        /// Gets the log object.
        /// </summary>
        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                }

                return m_logger;
            }
        }

        #endregion // Properties

        #region Methods

        /// <summary>
        /// Creates the rule.
        /// </summary>
        /// <returns>The rule.</returns>
        internal static ProfileByPIRule Create()
        {
            return new ProfileByPIRule();
        }

        /// <summary>
        /// Gets a PconsvertexDefinition instance at arrayIndex.
        /// </summary>
        /// <param name="arrayIndex">index of wanted PconsvertexDefinition instance.</param>
        /// <returns>PconsvertexDefinition instance at arrayIndex.</returns>
        internal PIDefinition GetVertexDefinition(int arrayIndex)
        {
            return this.m_vertexDefinitionList[arrayIndex];
        }

        /// <summary>
        /// Gets the or create PconsvertexDefinition instance at index.
        /// </summary>
        /// <param name="index">index of wanted or wanted to create PconsvertexDefinition instance.</param>
        /// <returns>PconsvertexDefinition instance at index.</returns>
        private PIDefinition GetOrCreateAtIndex(int index)
        {
            PIDefinition data = null;
            // An index at or beyond the end appends a new default definition. Insert throws if the
            // index is more than one past the end, so indices must be filled in order.
            if (index >= this.m_vertexDefinitionList.Count)
            {
               data = PIDefinition.Create();
               this.m_vertexDefinitionList.Insert(index, data);
            }
            else
            {
               data = this.m_vertexDefinitionList[index];
            }

            return data;
        }

        /// <summary>
        /// Sets the vertex definition tag.
        /// </summary>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="tag">The tag.</param>
        internal void SetVertexDefinitionTag(int arrayIndex, uint tag)
        {
            this.GetOrCreateAtIndex(arrayIndex).Tag = tag;
        }

        /// <summary>
        /// Sets the vertex definition construction error type.
        /// </summary>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="errorType">Type of the error.</param>
        internal void SetVertexDefinitionConstructionErrorType(int arrayIndex, ProfileByPIVetextEvaluationStatus errorType)
        {
            this.GetOrCreateAtIndex(arrayIndex).ConstructionErrorType = errorType;
        }

        /// <summary>
        /// Sets the vertex definition ruled VC parameter.
        /// </summary>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="val">if set to <c>true</c> [value].</param>
        internal void SetVertexDefinitionRuledVCParameter(int arrayIndex, bool val)
        {
            this.GetOrCreateAtIndex(arrayIndex).RuledVCParameter = val;
        }

        /// <summary>
        /// Sets the vertex definition ruled point.
        /// </summary>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="val">if set to <c>true</c> [value].</param>
        internal void SetVertexDefinitionRuledPoint(int arrayIndex, bool val)
        {
            this.GetOrCreateAtIndex(arrayIndex).RuledPoint = val;
        }

        /// <summary>
        /// Sets the vertex definition VC parameter.
        /// </summary>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="val">The value.</param>
        internal void SetVertexDefinitionVCParameter(int arrayIndex, double val)
        {
            this.GetOrCreateAtIndex(arrayIndex).VerticalCurveParameter = val;
        }

        /// <summary>
        /// Sets the vertex definition coordinates.
        /// </summary>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="val">The value.</param>
        internal void SetVertexDefinitionCoordinates(int arrayIndex, DPoint3d val)
        {
            this.GetOrCreateAtIndex(arrayIndex).Coordinates = val;
        }

        /// <summary>
        /// Removes the vertex at index.
        /// </summary>
        /// <param name="arrayIndex">Index of the array.</param>
        public void RemoveVertexAt(int arrayIndex)
        {
            this.m_vertexDefinitionList.RemoveAt(arrayIndex);
        }

        /// <summary>
        /// Gets the next tag.
        /// </summary>
        /// <returns>The next tag.</returns>
        private uint GetNextTag()
        {
            // The counter is seeded once from the largest existing tag, so tags restored on the
            // list are not reused. Each call then returns one more than the last. Tags are never
            // reused after a removal.
            if (m_nextTag == 0)
            {
                foreach (PIDefinition data in this.m_vertexDefinitionList)
                {
                    if (data.Tag > this.m_nextTag)
                    {
                        this.m_nextTag = data.Tag;
                        continue;
                    }
                }
            }

            this.m_nextTag++;
            return this.m_nextTag;
        }

        /// <summary>
        /// Inserts the vertex.
        /// </summary>
        /// <param name="arrayIndex">If -1, add at the end of list; else insert at arrayIndex.</param>
        /// <param name="parameter">The param.</param>
        public void InsertVertex(int arrayIndex, VertexParameter parameter)
        {
            uint tag = this.GetNextTag();
            PIDefinition pconsVertexDefinition = new PIDefinition(tag, parameter.Coordinates, parameter.VCParameter);
            if (arrayIndex == -1)
            {
                this.m_vertexDefinitionList.Add(pconsVertexDefinition);
            }
            else
            {
                this.m_vertexDefinitionList.Insert(arrayIndex, pconsVertexDefinition);
            }

            // A vertex that follows a ruled point also registers a copy of that point under the
            // same tag. UpdateCoordinates later reads the point's position back through this tag.
            if (parameter.RuledPoint != null)
            {
                this.AddEntry(tag, parameter.RuledPoint.ShallowCopy());
                pconsVertexDefinition.RuledPoint = true;
            }
        }

        /// <summary>
        /// Cleanups the vertices.
        /// </summary>
        internal void CleanupVertices()
        {
            this.m_vertexDefinitionList.Clear();
        }

        /// <summary>
        /// Called from CheckIntegrity in the super class.
        /// </summary>
        /// <param name="report">
        /// The report object to fill in.
        /// </param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        /// <summary>
        /// Update the coordinates of the underlying model with the geometry changes.
        /// </summary>
        private void UpdateCoordinates()
        {
            foreach (PIDefinition vertexDefinition in this.m_vertexDefinitionList)
            {
                PointEntry pt = this.GetEntry(vertexDefinition.Tag) as PointEntry;
                if (pt == null)
                {
                    continue;
                }

                // If the linked point is no longer constrained, the ruled flag is cleared, but
                // coordinates are still taken from the point.
                if (vertexDefinition.RuledPoint && !pt.PointElement.IsConstrained)
                {
                    vertexDefinition.RuledPoint = false;
                }

                vertexDefinition.Coordinates = pt.PointElement.Coordinates;
            }
        }

        /// <summary>
        /// Gets the point entry.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The point entry.</returns>
        internal PointEntry GetPointEntry(int index)
        {
            PIDefinition vertexDefinition = this.GetVertexDefinition(index);
            return this.GetEntry(vertexDefinition.Tag) as PointEntry;
        }

        /// <summary>
        /// Called after the context has been constructed.
        /// </summary>
        /// <param name="context">The context.</param>
        protected override void PostConstructTarget(EvaluationContext context)
        {
            Result evaluationResult = context as Result;
            for (int n = 0; n < this.m_vertexDefinitionList.Count; ++n)
            {
                // The index n follows the list order after TargetEvaluator sorted it by station,
                // not the order in which the vertices were inserted.
                ProfileByPIVetextEvaluationStatus errorType = evaluationResult.IsParabolaNotBuiltAt(n) ? ProfileByPIVetextEvaluationStatus.CannotInsertParabola : ProfileByPIVetextEvaluationStatus.Success;
                this.SetVertexDefinitionConstructionErrorType(n, errorType);
            }
        }

        /// <summary>
        /// Called after the target profile entity has been evaluated.
        /// </summary>
        /// <param name="geometry">The target profile element.</param>
        protected override void PostEvaluateTarget(ProfileElement geometry)
        {
            // Restore the state of the profile entity.
            if (TargetProfileEntity != null && TargetProfileEntity.State == Bentley.RalmeNo.GeometryModel.State.Invalid)
                TargetProfileEntity.State = Bentley.RalmeNo.GeometryModel.State.UnDefined;
        }

        /// <summary>
        /// Constructs an instance of class returned instance of class derived from <see cref="EvaluationContext"/> holding the context constructed for given task.
        /// </summary>
        /// <param name="closedPlanGeometry">If true the parent shares start and end station location and is on closed plan</param>
        /// <param name="longSectionExtent">if the parent is on closed plan, it contains longSectionExtent, otherwise 0</param>
        /// <returns>The target construction result.</returns>
        protected override EvaluationContext ConstructTarget(bool closedPlanGeometry, double longSectionExtent)
        {
            // Update List of vertices coordinates with any change in layout.
            this.UpdateCoordinates();

            Result result = new Result(this.m_vertexDefinitionList, closedPlanGeometry, longSectionExtent);
            return result;
        }

        /// <summary>
        /// Determines whether the object change has impact on this object.
        /// </summary>
        /// <param name="changeInfo">The change info.</param>
        /// <returns><c>true</c> if the specified change info has impact; otherwise, <c>false</c>.</returns>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            bool impact = base.HasImpact(changeInfo);

            return impact;
        }

        /// <summary>
        /// Gets the tag/id associated with geometry members.
        /// </summary>
        /// <returns>List of tag buckets</returns>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            Log.debug(this.GetType()?.ToString() + "GetValidGeometryTags");
            List<GeometryTagBucket> tagList = new List<GeometryTagBucket>();
            // Tags are offered only when the evaluated profile is a complex, with one bucket per
            // vertex index in sorted order. A line string, or a missing result, yields an empty
            // list.
            if (!(this.TargetProfileEntity.BaseGeometry is ProfileComplex))
            {
                return tagList;
            }

            for (int n = 0; n < this.m_vertexDefinitionList.Count; ++n)
            {
                GeometryTag tag = GeometryTag.CreateForIndex(n);
                tagList.Add(new GeometryTagBucket(n, tag));
            }

            GeometryTag.Log(tagList, Log);
            return tagList;
        }

        /// <summary>
        /// Gets the tag associated with geometry members ADL
        /// </summary>
        /// <returns>List of tag buckets</returns>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return this.GetValidGeometryTags();
        }

        /// <summary>
        /// Gets the linear element associated with geometry tag
        /// </summary>
        /// <param name="tag">The geometry tag</param>
        /// <returns>The linear element of this tag.</returns>
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            SectionSpace space = this.SectionSpace;
            if (space == null)
            {
                return null;
            }

            // The geometry is rebuilt from the current definitions on each call. This sorts the
            // shared list again, and the tags resolve against the rebuilt pieces.
            TargetEvaluator targetGeom = new TargetEvaluator(this.m_vertexDefinitionList, space.IsOnClosedPlanGeometry, space.Extent);
            return targetGeom.GetGeometryFromTag(tag);
        }


        #endregion // Methods

        #region Nested classes

        /// <summary>
        /// The Result class.
        /// </summary>
        public class Result : EvaluationContext
        {
            #region Public

            /// <summary>
            /// Gets the ProfileElement.
            /// </summary>
            public override ProfileElement ProfileElement
            {
                get { return this.Buffer.Result; }
            }

            /// <summary>
            /// Determines whether [is parabola not arc at index] [the specified index].
            /// </summary>
            /// <param name="index">The index.</param>
            /// <returns>
            ///   <c>true</c> if [is parabola not arc at index] [the specified index]; otherwise, <c>false</c>.
            /// </returns>
            public bool IsParabolaNotBuiltAt(int index)
            {
                // A vertex counts as errored when a parabola was produced and then rejected for
                // overrunning its tangents, or when a failed constructor call set Error with a
                // null Parabola.
                return this.Buffer.VertexResult[index].Error;
            }

            #endregion // Public


            #region Constructor

            /// <summary>
            /// Initializes a new instance of the <see cref="Result"/> class.
            /// </summary>
            /// <param name="list">The list of VertexDefinitions.</param>
            internal Result(List<PIDefinition> list, bool closedPlanGeometry, double longSectionExtent)
            {
                this.Buffer = new TargetEvaluator(list, closedPlanGeometry, longSectionExtent);
            }


            #endregion // Constructor

            #region Properties

            /// <summary>
            /// Gets or sets the buffer.
            /// </summary>
            private TargetEvaluator Buffer { get; set; }
            #endregion // Properties
        }

        /// <summary>
        /// The <see cref="TaggedProfileElement"/> class.
        /// </summary>
        internal class TaggedProfileElement
        {
            #region Nested classes

            /// <summary>
            /// The <see cref="ElementTag"/> class.
            /// </summary>
            public class ElementTag
            {
                #region Properties

                /// <summary>
                /// Gets a value indicating whether we're on a vertex.
                /// </summary>
                public bool IsOnVertex { get; private set; }

                /// <summary>
                /// Gets the index of the vertex.
                /// </summary>
                public int VertexIndex { get; private set; }

                #endregion

                #region Constructor

                /// <summary>
                /// Initializes a new instance of the <see cref="ElementTag"/> class.
                /// </summary>
                /// <param name="onVertex">If true we're on a vertex.</param>
                /// <param name="index">The index of the vertex.</param>
                protected ElementTag(bool onVertex, int index)
                {
                    this.IsOnVertex = onVertex;
                    this.VertexIndex = index;
                }

                #endregion
            }

            /// <summary>
            /// The <see cref="SinglePartTag"/> class.
            /// </summary>
            public class SinglePartTag : ElementTag
            {
                #region Constructor

                /// <summary>
                /// Initializes a new instance of the <see cref="SinglePartTag"/> class.
                /// </summary>
                /// <param name="onVertex">If true we're on a vertex.</param>
                /// <param name="index">The index of the vertex.</param>
                public SinglePartTag(bool onVertex, int index)
                    : base(onVertex, index)
                {
                }

                #endregion
            }

            /// <summary>
            /// The <see cref="TwoPartsTag"/> class.
            /// </summary>
            class TwoPartsTag : ElementTag
            {
                #region Properties

                /// <summary>
                /// Gets a value indicating whether this is the second part.
                /// </summary>
                public bool IsSecond { get; private set; }

                #endregion

                #region Constructor

                /// <summary>
                /// Initializes a new instance of the <see cref="TwoPartsTag"/> class.
                /// </summary>
                /// <param name="onVertex">If true we're on a vertex.</param>
                /// <param name="index">The index of the vertex.</param>
                /// <param name="isSecond">If true this is the second part; otherwise this is the first part.</param>
                public TwoPartsTag(bool onVertex, int index, bool isSecond)
                    : base(onVertex, index)
                {
                    this.IsSecond = isSecond;
                }

                #endregion
            }

            #endregion

            #region Properties

            /// <summary>
            /// Gets the tag.
            /// </summary>
            public ElementTag Tag { get; private set; }

            /// <summary>
            /// Gets the profile element.
            /// </summary>
            public ProfileElement Geometry { get; private set; }

            #endregion

            #region Constructor

            /// <summary>
            /// Initializes a new instance of the <see cref="TaggedProfileElement"/> class.
            /// </summary>
            /// <param name="tag">The tag means what is the source of the element </param>
            public TaggedProfileElement(ElementTag tag, ProfileElement geometry)
            {
                this.Tag = tag;
                this.Geometry = geometry;
            }

            #endregion

            #region Utilities

            /// <summary>
            /// Splits the current tagged element based on longSectionExtent.
            /// </summary>
            /// <param name="longSectionExtent">The long section parameter to split the element.</param>
            /// <returns>An array with two elements</returns>
            public TaggedProfileElement[] Split(double longSectionExtent)
            {
                ProfileElement startingGeometry = this.Geometry;

                // Shift Geometry if needed
                if (startingGeometry.StartPoint.Coordinates.X < 0)
                {
                    startingGeometry = startingGeometry.GetShiftedProfileAlongX(longSectionExtent);
                }

                // No split necessary: return null
                if (startingGeometry.EndPoint.Coordinates.X <= longSectionExtent)
                {
                    return null;
                }

                ProfileElement[] splittedGeometry = new ProfileElement[2];

                LinearPoint pt = startingGeometry.GetPointAtX(longSectionExtent);
                if (pt == null)
                {
                    // We did not find a matching point: return null.
                    return null;
                }

                splittedGeometry[0] = startingGeometry.GetPartialByParameters(0, pt.Parameter) as ProfileElement;
                splittedGeometry[1] = startingGeometry.GetPartialByParameters(pt.Parameter, startingGeometry.ParameterDifference) as ProfileElement;

                // move the second part to the start of station axis.
                if (splittedGeometry[1] != null)
                {
                    // The part beyond the extent is moved back by the extent, so it starts at the
                    // beginning of the station axis.
                    splittedGeometry[1] = splittedGeometry[1].GetShiftedProfileAlongX(-longSectionExtent);
                }

                // Create the tagged profile elements
                TaggedProfileElement[] taggedSplit = new TaggedProfileElement[2];
                // Both halves keep the source vertex index. The IsSecond flag records which half
                // came from which side of the wrap, and tag lookup relies on this.
                taggedSplit[0] = new TaggedProfileElement(new TwoPartsTag(this.Tag.IsOnVertex, this.Tag.VertexIndex, false), splittedGeometry[0]);
                if (splittedGeometry[1] != null)
                {
                    taggedSplit[1] = new TaggedProfileElement(new TwoPartsTag(this.Tag.IsOnVertex, this.Tag.VertexIndex, true), splittedGeometry[1]);
                }

                return taggedSplit;
            }

            #endregion
        }

        /// <summary>
        /// The target evaluator.
        /// </summary>
        internal class TargetEvaluator : List<TaggedProfileElement>, IComparer<PIDefinition>
        {
            #region Private

            private List<PIDefinition> m_vertexDefinitionList;

            private readonly bool m_isOnClosedGeometry;

            private readonly double m_sectionExtent;

            private bool m_containsParabola;

            #endregion Private

            #region internal structs

            internal struct ConstructVPIResult
            {
                public ProfileParabola Parabola
                {
                    get;
                    set;
                }

                public bool Error
                {
                    get;
                    set;
                }
            }

            #endregion internal structs

            #region Internal

            /// <summary>
            /// Gets or sets the output.
            /// </summary>
            internal ConstructVPIResult[] VertexResult
            {
                get;
                private set;
            }

            #endregion // Internal

            #region Constructor

            /// <summary>
            /// Initializes a new instance of the <see cref="T:TargetEvaluator"/> class.
            /// </summary>
            /// <param name="list">The list.</param>
            /// <param name="closedPlanGeometry">True if the parent geometry is closedPlanGeometry.</param>
            /// <param name="longSectionExtent">if closedPlanGeometry = true, contains the section extent; otherwise 0.</param>
            internal TargetEvaluator(List<PIDefinition> list, bool closedPlanGeometry, double longSectionExtent)
            {
                this.m_vertexDefinitionList = list;
                // With no vertices, VertexResult stays null and the element list stays empty. The
                // Result property then returns null, and IsParabolaNotBuiltAt must not be called.
                if (list.Count == 0)
                {
                    return;
                }

                // One result slot per vertex is kept even for vertices that end up with no
                // parabola. Callers index it by vertex position.
                this.VertexResult = new ConstructVPIResult[m_vertexDefinitionList.Count];
                // Sorting reorders the caller's list in place, because the same list object is
                // shared with the rule. Every vertex index used afterwards, including tags and the
                // SetVertexDefinition calls, refers to this sorted order. Ties in X compare equal,
                // and List.Sort is not stable, so vertices with the same station may swap.
                this.m_vertexDefinitionList.Sort(this);

                this.m_isOnClosedGeometry = closedPlanGeometry;
                this.m_sectionExtent = longSectionExtent;

                // Vertices were just sorted by X, so index 0 is the smallest station and the last
                // index is the largest. These flags detect a closed profile whose first vertex
                // sits at station 0 and whose last sits exactly at the extent.
                var startOnXAxis = m_vertexDefinitionList[0].Coordinates.X == 0;
                var y1 = m_vertexDefinitionList[0].Coordinates.Y;
                var endOnSectionExtent = m_vertexDefinitionList[this.m_vertexDefinitionList.Count - 1].Coordinates.X == longSectionExtent;
                var y2 = m_vertexDefinitionList[this.m_vertexDefinitionList.Count - 1].Coordinates.Y;

                // this test is here to avoid error if all vertex are not on the same Y coordinate
                if (m_isOnClosedGeometry && startOnXAxis && endOnSectionExtent &&
                    y1 != y2)
                {
                    return;
                }

                var n = 0;
                foreach (var vertex in this.m_vertexDefinitionList)
                {
                    var data = new ConstructVPIResult { Error = false, Parabola = null };
                    // The default set on the previous line is always overwritten here. A vertex
                    // whose parabola fails, or that has none, falls through to the straight-line
                    // branch, so the profile passes through the vertex point itself.
                    data = ConstructParabolaOnVertex(n, longSectionExtent);

                    if (data.Parabola != null && !data.Error)
                    {
                        if (n > 0)
                        {
                            // The tangent from the previous element's end up to the parabola's
                            // start is tagged with the previous vertex index, n - 1. When n is 0
                            // there is no earlier element, and Close supplies the joining line for
                            // a closed profile.
                            AddProfileLineAtEnd(n - 1, data.Parabola.StartPoint.Coordinates);
                        }

                        m_containsParabola = true;
                        Add(new TaggedProfileElement(new TaggedProfileElement.SinglePartTag(true, n), data.Parabola));
                    }
                    else if (n > 0)
                    {
                        AddProfileLineAtEnd(n - 1, m_vertexDefinitionList[n].Coordinates); ;
                    }

                    VertexResult[n] = data;
                    ++n;
                }

                // Closing runs only after all vertices are processed, because it relies on the
                // first and last built elements to wrap the profile across station 0 and the
                // extent.
                if (closedPlanGeometry)
                {
                    Close(longSectionExtent);
                }
            }

            #endregion // Constructor

            #region Utilities

            internal void Add(TaggedProfileElement el)
            {
                if (el == null)
                    return;

                base.Add(el);
            }

            internal void Insert(int index, TaggedProfileElement el)
            {
                if (el == null)
                    return;

                base.Insert(index, el);
            }

            private DPoint3d GetPreviousPoint(int arrayIndex)
            {
                DPoint3d result;
                if (arrayIndex == 0)
                {
                    if (this.m_isOnClosedGeometry)
                    {
                        result = m_vertexDefinitionList[m_vertexDefinitionList.Count - 1].Coordinates;
                    }
                    else
                    {
                        // open plan geometries: the projection is based on a parallel to station axis
                        result = m_vertexDefinitionList[arrayIndex].Coordinates;
                        result.X = 0;
                    }
                }
                else
                {
                    if (this.Count == 0)
                    {
                        result = m_vertexDefinitionList[0].Coordinates;
                    }
                    else
                    {
                        result = this[this.Count - 1].Geometry.EndPoint.Coordinates;
                    }
                }

                return result;
            }

            /// <summary>
            /// Gets the next point.
            /// </summary>
            /// <param name="arrayIndex">Index of the array.</param>
            /// <returns>The next Point</returns>
            private DPoint3d GetNextPoint(int arrayIndex)
            {
                DPoint3d result;
                if (arrayIndex == this.m_vertexDefinitionList.Count - 1)
                {
                    if (this.Count == 0)
                    {
                        result = m_vertexDefinitionList[0].Coordinates;
                    }
                    else
                    {
                        if (this.m_isOnClosedGeometry)
                        {
                            result = this[0].Geometry.StartPoint.Coordinates;
                        }
                        else
                        {
                            // open plan geometries: the projection is based on a parallel to station axis
                            result = m_vertexDefinitionList[arrayIndex].Coordinates;
                            result.X = m_sectionExtent;
                        }
                    }
                }
                else
                {
                    result = m_vertexDefinitionList[arrayIndex + 1].Coordinates;
                }

                return result;
            }

            /// <summary>
            /// Constructs the parabola on vertex.
            /// </summary>
            /// <param name="arrayIndex">Index of the array.</param>
            /// <param name="sectionExtent">The section extent.</param>
            /// <returns>The Parabola</returns>
            private ConstructVPIResult ConstructParabolaOnVertex(int arrayIndex, double sectionExtent)
            {
                ConstructVPIResult constructedData = new ConstructVPIResult { Error = false, Parabola = null };
                // A curve value of exactly 0 means the vertex is a plain break in grade with no
                // curve. A negative value is not rejected here; its sign is flipped or kept
                // together with the turn direction below.
                if (m_vertexDefinitionList[arrayIndex].VerticalCurveParameter == 0)
                {
                    return constructedData;
                }

                if (m_vertexDefinitionList.Count < 2)
                {
                    return constructedData;
                }

                // On an open plan, the first and last vertices have only one adjacent tangent, so
                // no curve is fitted there even if a value is set.
                if (!m_isOnClosedGeometry)
                {
                    if (arrayIndex == 0 || arrayIndex == m_vertexDefinitionList.Count - 1)
                    {
                        return constructedData;
                    }
                }

                DPoint3d previousPoint = this.GetPreviousPoint(arrayIndex);
                DPoint3d currentPoint = m_vertexDefinitionList[arrayIndex].Coordinates;
                DPoint3d nextPoint = this.GetNextPoint(arrayIndex);

                // if currentPoint is less than previousPoint, shift the previousPoint to correctly build the parabola
                if (previousPoint.X > currentPoint.X)
                {
                    previousPoint.X -= sectionExtent;
                }

                // if currentPoint is greater than nextPoint, shift the nextPoint to correctly build the parabola
                if (nextPoint.X < currentPoint.X)
                {
                    nextPoint.X += sectionExtent;
                }

                ProfileLine pL1 = new ProfileLine(previousPoint, currentPoint);
                ProfileLine pL2 = new ProfileLine(currentPoint, nextPoint);

                DVector2d v1 = new DVector2d(previousPoint, currentPoint);
                DVector2d v2 = new DVector2d(currentPoint, nextPoint);

                double crossP = v1.CrossProduct(v2);

                double radius = m_vertexDefinitionList[arrayIndex].VerticalCurveParameter;
                // The sign of the 2D cross product of the incoming and outgoing tangents tells
                // crest from sag. The radius sign is set to match, so the constructor bends the
                // parabola toward the turn.
                if (crossP < 0)
                {
                    radius = -radius;
                }

                var parabolas = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(pL1, pL2, radius);
                if (parabolas == null)
                {
                    constructedData.Error = true;
                    return constructedData;
                }

                // Only a single solution is accepted. Zero or several solutions leave Parabola
                // null with no error, and the vertex is then drawn as a plain break in grade.
                if (parabolas.Length == 1)
                {
                    constructedData.Parabola = parabolas[0];
                }

                if (constructedData.Parabola == null)
                {
                    return constructedData;
                }
                else
                {
                    // a parabola can be built an extrapolated to infinity since it is fully defined with only three parameters.
                    // we need to verify tha extrapolated parabola is not extended to the neighbours geometries before return not null element
                    // therefore, we test extremities of build parabola to be on the same points than extremites of link geometries.

                    ProfileLine pL12 = new ProfileLine(constructedData.Parabola.StartPoint.Coordinates, currentPoint);
                    ProfileLine pL3 = new ProfileLine(currentPoint, constructedData.Parabola.EndPoint.Coordinates);

                    // The parabola's tangent points must fall within the two adjacent tangent
                    // lengths, plus a tolerance. If a curve runs past a neighbour it is flagged as
                    // an error, and the caller then replaces it with a straight break.
                    if (pL12.Length > pL1.Length + Helpers.DefaultPointToPointTolerance ||
                           pL3.Length > pL2.Length + Helpers.DefaultPointToPointTolerance)
                    {
                        constructedData.Error = true;
                    }
                }

                return constructedData;
            }

            /// <summary>
            /// Adds the profile line at end.
            /// </summary>
            /// <param name="index">The index.</param>
            /// <param name="pt1">The point1.</param>
            /// <param name="pt2">The point2.</param>
            private void AddProfileLineAtEnd(int index, DPoint3d pt1, DPoint3d pt2)
            {
                // A line is skipped when its ends coincide within tolerance, so no zero-length
                // pieces are added.
                if (!pt1.IsWithinToleranceXY(pt2, ComparisonHelpers.POINT_TOLERANCE))
                {
                    Add(new TaggedProfileElement(new TaggedProfileElement.SinglePartTag(false, index), new ProfileLine(pt1, pt2)));
                }
            }

            /// <summary>
            /// Adds the element at start.
            /// </summary>
            /// <param name="profileElement">The profile element.</param>
            private void AddElementAtStart(TaggedProfileElement profileElement)
            {
                // The flag is kept up to date here because Close can prepend a parabola half. This
                // matters for the line-string choice in Result.
                if (!m_containsParabola && (profileElement.Geometry is ProfileParabola))
                {
                    m_containsParabola = true;
                }

                Insert(0, profileElement);
            }

            /// <summary>
            /// Adds the profile line at start.
            /// </summary>
            /// <param name="index">The index.</param>
            /// <param name="pt1">The point1.</param>
            /// <param name="pt2">The point2.</param>
            private void AddProfileLineAtStart(int index, DPoint3d pt1, DPoint3d pt2)
            {
                if (!pt1.IsWithinToleranceXY(pt2, ComparisonHelpers.POINT_TOLERANCE))
                {
                    TaggedProfileElement profileElement = new TaggedProfileElement(new TaggedProfileElement.SinglePartTag(false, index),
                        new ProfileLine(pt1, pt2));
                    this.AddElementAtStart(profileElement);
                }
            }

            /// <summary>
            /// Adds the profile line at end.
            /// </summary>
            /// <param name="index">The index.</param>
            /// <param name="pt2">The point2.</param>
            private void AddProfileLineAtEnd(int index, DPoint3d pt2)
            {
                DPoint3d pt1 = GetLastPoint();

                this.AddProfileLineAtEnd(index, pt1, pt2);
            }

            /// <summary>
            /// Gets the last point.
            /// </summary>
            /// <returns>The last Point</returns>
            private DPoint3d GetLastPoint()
            {
                if (this.Count == 0)
                {
                    return m_vertexDefinitionList[0].Coordinates;
                }

                return this[this.Count - 1].Geometry.EndPoint.Coordinates;
            }

            /// <summary>
            /// Gets the first point.
            /// </summary>
            /// <returns>The first Point</returns>
            private DPoint3d GetFirstPoint()
            {
                if (this.Count == 0)
                {
                    return m_vertexDefinitionList[0].Coordinates;
                }

                return this[0].Geometry.StartPoint.Coordinates;
            }

            /// <summary>
            /// Gets a value indicating whether the profile contains a parabola.
            /// </summary>
            private bool ContainsParabola
            {
                get { return m_containsParabola; }
            }

            /// <summary>
            /// Return an array of ProfileElement instead of list of Tagged profile element
            /// </summary>
            /// <returns>array of profileElement</returns>
            private ProfileElement[] ToArrayOfProfileElement()
            {
                var list = new List<ProfileElement>();
                foreach (var profileElmt in this)
                {
                    if (profileElmt.Geometry != null)
                    {
                        list.Add(profileElmt.Geometry);
                    }
                }

                return list.ToArray();
            }

            #endregion // Utilities

            #region Properties

            /// <summary>
            /// Gets the Result.
            /// </summary>
            internal ProfileElement Result
            {
                get
                {
                    if (this.Count == 0)
                    {
                        return null;
                    }

                    ProfileElement resultProfileElt = null;
                    resultProfileElt = new ProfileComplex(this.ToArrayOfProfileElement());
                    ProfileComplex profileComplex = resultProfileElt as ProfileComplex;

                    // We test here if there is no discontinuities in the curve:
                    // tolerances are not the same between vertices and parabolas
                    bool isNotDiscontinuous = true;
                    ProfileElement[] elements = profileComplex.GetSubProfileElements();
                    for (int n = 1; n < elements.Length; ++n)
                    {
                        ProfileElement previousElt = elements[n - 1];
                        ProfileElement currentElt = elements[n];
                        if (previousElt is ProfileParabola || currentElt is ProfileParabola)
                        {
                            if (!previousElt.EndPoint.Coordinates.IsWithinToleranceXY(currentElt.StartPoint.Coordinates, ComparisonHelpers.POINT_TOLERANCE))
                            {
                                isNotDiscontinuous = false;
                                break;
                            }
                        }
                    }

                    if (!isNotDiscontinuous)
                    {
                        //CIF.GEOM: returns a null profile if at least one discotinuity is detected.
                        return null;
                    }

                    // Ensure not zero length profile
                    if (resultProfileElt.Length == 0)
                    {
                        return null;
                    }

                    // if there is no parabola creates a line string instead
                    if (!this.m_containsParabola)
                    {
                        List<DPoint3d> verticesList = new List<DPoint3d>();
                        ProfileLine profileLine = null;
                        foreach (TaggedProfileElement profileElmt in this)
                        {
                            profileLine = profileElmt.Geometry as ProfileLine;
                            if (profileLine != null)
                            {
                                verticesList.Add(profileLine.StartPoint.Coordinates);
                            }
                        }

                        if (profileLine != null)
                        {
                            verticesList.Add(profileLine.EndPoint.Coordinates);
                        }

                        resultProfileElt = new ProfileLineString(verticesList.ToArray());
                    }

                    return resultProfileElt;
                }
            }

            #endregion

            #region Complement

            /// <summary>
            /// Closes the geometry if applicable.
            /// </summary>
            /// <param name="longSectionExtent">The long section extent.</param>
            private void Close(double longSectionExtent)
            {
                DPoint3d firstPoint = this.GetFirstPoint();
                DPoint3d endPoint = this.GetLastPoint();

                // Shift first and end points to be in [0, 0] - [SectionExtent, 0] space

                if (firstPoint.X < 0)
                {
                    firstPoint.X += longSectionExtent;
                }

                if (endPoint.X > longSectionExtent)
                {
                    endPoint.X -= longSectionExtent;
                }

                // Reaching here with no elements means a single vertex, or vertices with no
                // separation. A flat line at the first point's elevation then spans the whole
                // section from 0 to the extent.
                if (this.Count == 0)
                {
                    // Only one vertex at X = 0 or X = SectionExtent
                    DPoint3d pt1 = new DPoint3d(0.0, firstPoint.Y, 0.0);
                    DPoint3d pt2 = new DPoint3d(longSectionExtent, firstPoint.Y, 0.0);
                    this.AddProfileLineAtEnd(0, pt1, pt2);
                }
                else
                {
                    TaggedProfileElement[] splittedElement;

                    // If the first point in the list is after SectionExtent
                    splittedElement = this[0].Split(longSectionExtent);
                    if (splittedElement != null)
                    {
                        // The first element extends past the extent, so it is wrapped. The closing
                        // line runs from the last end point to the first point, and the part lying
                        // before the extent is appended at the end. The part beyond the extent,
                        // shifted back by the extent, replaces the first element.
                        this.AddProfileLineAtEnd(this.m_vertexDefinitionList.Count - 1, endPoint, firstPoint);
                        this.Add(splittedElement[0]);

                        // Replace source element
                        this[0] = splittedElement[1];

                        return;
                    }

                    // If the last point in the list is before 0
                    splittedElement = this[this.Count - 1].Split(longSectionExtent);
                    if (splittedElement != null)
                    {
                        // Replace source element
                        this[this.Count - 1] = splittedElement[0];

                        this.AddProfileLineAtStart(this[this.Count - 1].Tag.VertexIndex, splittedElement[1].Geometry.EndPoint.Coordinates, firstPoint);
                        this.AddElementAtStart(splittedElement[1]);

                        return;
                    }

                    // An add profile line from the end of the list to the first point + SectionExtent seems to be required.
                    firstPoint.X += longSectionExtent;

                    // if the end point = first point, the profile is closed, adding new points will raise error in Square calculation
                    if (!endPoint.IsWithinToleranceXY(firstPoint, ComparisonHelpers.POINT_TOLERANCE))
                    {
                        // We create an unsplitted profile line since it may not be fully included in the space
                        ProfileLine pl = new ProfileLine(endPoint, firstPoint);
                        TaggedProfileElement profileElement = new TaggedProfileElement(new TaggedProfileElement.SinglePartTag(false,
                            this.m_vertexDefinitionList.Count - 1), pl);

                        // In order to be returned this geometry must be inside the space. We can call split because the splitting on a profile line doesn't shift.
                        splittedElement = profileElement.Split(longSectionExtent);
                        if (splittedElement != null)
                        {
                            this.Add(splittedElement[0]);
                            if (splittedElement[1] != null)
                            {
                                this.AddElementAtStart(splittedElement[1]);
                            }
                        }
                        else
                        {
                            // The added element is completely inside the space if splittedElement is null. The last thing to do is to shift it.
                            if (endPoint.X < longSectionExtent)
                            {
                                this.Add(profileElement);
                            }
                            else
                            {
                                profileElement = new TaggedProfileElement(profileElement.Tag, profileElement.Geometry.GetShiftedProfileAlongX(-longSectionExtent));
                                this.AddElementAtStart(profileElement);
                            }
                        }
                    }
                }
            }

            #endregion // Complement

            #region Getting Geomtry back from tag

            /// <summary>
            /// Gets the start index of the line segment that includes index.
            /// </summary>
            /// <param name="index">The index of the vertex we work on</param>
            /// <returns>The besgin index</returns>
            private int GetSegmentStartIndex(int index)
            {
                int result = 0;
                if (index == 0)
                {
                    // Note that we don't check what is the shape of the alignment. If we are on a closed plan geometry
                    // this is the last point that is the begin of the segment. If not the first point is the begin of the segment
                    if (this.m_isOnClosedGeometry)
                    {
                        result = this.m_vertexDefinitionList.Count - 1;
                    }
                    else
                    {
                        result = index;
                    }
                }
                else
                {
                    result = index - 1;
                }

                return result;
            }

            /// <summary>
            /// Gets the end index of the line segment that includes index.
            /// </summary>
            /// <param name="index">The index of the vertex we work on</param>
            /// <returns>The end index of the vertex</returns>
            private int GetSegmentEndIndex(int index)
            {
                int result = 0;
                if (index == this.m_vertexDefinitionList.Count - 1)
                {
                    // Same as comment in GetSegmentStartIndex
                    if (this.m_isOnClosedGeometry)
                    {
                        result = 0;
                    }
                    else
                    {
                        result = index;
                    }
                }
                else
                {
                    result = index + 1;
                }

                return result;
            }

            /// <summary>
            /// Gets the linear element associated with geometry tag
            /// </summary>
            /// <param name="tag">The geometry tag</param>
            /// <returns>The linear element of this tag.</returns>
            internal LinearElement GetGeometryFromTag(GeometryTag tag)
            {
                // Arc tags may carry a "1:" or "2:" prefix that names one half of a curve split by
                // the wrap. This code takes the first character as that half number and strips two
                // characters before comparing the name.
                if (tag.ToString().StartsWith("ARC") || tag.ToString().StartsWith("1:ARC") || tag.ToString().StartsWith("2:ARC"))
                {
                    string tagName = tag.ToString().StartsWith("ARC") ? tag.ToString() : tag.ToString().Substring(2);
                    int tagIndice = tag.ToString().StartsWith("ARC") ? -1 : Int32.Parse(tag.ToString().Substring(0, 1));
                    List<ProfileElement> profileElements = new List<ProfileElement>();
                    foreach (TaggedProfileElement profileElement in this)
                    {
                        if (profileElement.Tag.IsOnVertex)
                        {
                            if (tagName.Equals("ARC" + profileElement.Tag.VertexIndex.ToString()))
                            {
                                profileElements.Add(profileElement.Geometry);
                            }
                        }
                    }

                    if (profileElements.Count == 1)
                    {
                        return profileElements[0];
                    }
                    else if (profileElements.Count > 1)
                    {
                        // A curve split at the wrap yields two tagged pieces in list order. The
                        // list is reversed, and one piece is shifted by the extent, so the two
                        // join into one continuous curve in the space the prefix selects.
                        profileElements.Reverse();
                        if (tagIndice == 1)
                        {
                            profileElements[0] = profileElements[0].GetShiftedProfileAlongX(-this.m_sectionExtent);
                        }
                        else if (tagIndice == 2)
                        {
                            profileElements[1] = profileElements[1].GetShiftedProfileAlongX(this.m_sectionExtent);
                        }

                        return new ProfileComplex(profileElements.ToArray());
                    }
                }

                for (int n = 0; n < this.m_vertexDefinitionList.Count; ++n)
                {
                    PIDefinition vertexDefinition = this.m_vertexDefinitionList[n];

                    if (tag.ToString().Equals("ARC" + n.ToString()))
                    {
                        int segEndIndex = this.GetSegmentStartIndex(n);
                        int segBegIndex = this.GetSegmentEndIndex(n);

                        if (segEndIndex != segBegIndex)
                        {
                            double segLength = m_vertexDefinitionList[segEndIndex].Coordinates.DistanceXY(m_vertexDefinitionList[segBegIndex].Coordinates);
                        }

                        // An arc tag that matches no built curve falls back to a short line
                        // through the vertex, built from that fixed angle and a length of 1.
                        return Bentley.RalmeNo.LinearGeometry.Line.Create2(vertexDefinition.Coordinates, 4.71238898038469, 1);
                    }
                    else if (tag.ToString().Equals("PT" + n.ToString()))
                    {
                        return new Bentley.RalmeNo.LinearGeometry.Line(vertexDefinition.Coordinates, vertexDefinition.Coordinates);
                    }
                    else if (tag.ToString().Equals("PERP" + n.ToString()))
                    {
                        // Index 0 on a closed plan takes its incoming segment from the last
                        // vertex. On an open plan it gets a zero-length line at the vertex.
                        if (n == 0 && this.m_isOnClosedGeometry)
                        {
                            return new Bentley.RalmeNo.LinearGeometry.Line(this.m_vertexDefinitionList[this.m_vertexDefinitionList.Count - 1].Coordinates, this.m_vertexDefinitionList[n].Coordinates);
                        }
                        else if (n == 0 && !this.m_isOnClosedGeometry)
                        {
                            return new Bentley.RalmeNo.LinearGeometry.Line(this.m_vertexDefinitionList[n].Coordinates, this.m_vertexDefinitionList[n].Coordinates);
                        }
                        else if (n != 0)
                        {
                            return new Bentley.RalmeNo.LinearGeometry.Line(this.m_vertexDefinitionList[n - 1].Coordinates, this.m_vertexDefinitionList[n].Coordinates);
                        }
                    }
                }

                return null;
            }

            #endregion // Getting Geometry back from tag

            #region IComparer Implementation

            /// <summary>
            /// Orders by station (X) only. Elevation does not affect the order.
            /// </summary>
            int IComparer<PIDefinition>.Compare(PIDefinition x, PIDefinition y)
            {
                if (x.Coordinates.X < y.Coordinates.X)
                {
                    return -1;
                }
                else if (x.Coordinates.X > y.Coordinates.X)
                {
                    return 1;
                }

                return 0;
            }

            #endregion // Icomparer Implementation
        }
        #endregion // Nested classes
    }
}
