/*
 * Drives editing of a PolygonRule by holding the target 2D space, the linear-entity factory, the
 * closed-area flag and a shared radius entry, and by forwarding vertex reads and writes to the
 * current rule. A controller built with only the closed flag needs Install before use, which sets
 * the space and factory and creates a rule from the point list if the base did not supply one.
 * UpdateRule repeats that lazy creation. Most public members dereference CurrentRule directly and
 * assume a rule exists, while TargetEntity and TargetElement return null instead.
 */
using System.Collections.Generic;
using System.Windows.Forms;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.ComplexTypes;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Validation;
using Bentley.RalmeNo.Objects.XGraph;
using Bentley.RalmeNo.TMGraphicalFiltersModel;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.ExposureLogging;
using Bentley.RalmeNo.DomainModel;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class PolygonRuleController : GeometricRuleController<PolygonRule>
        {
        /// <summary>
        /// Default radius given to every vertex added through AddPoint; InitializeNullEntries
        /// creates it with value 0.
        /// </summary>
        EntryHolder<RadiusEntry> m_radius;
        ILinearEntity2dFactory m_factory;
        TwoDSpace m_geometricSpace;
        bool m_generateClosed;
        /// <summary>
        /// Passed to the PolygonRule constructor by Install and UpdateRule; this class never adds
        /// to it, so a rule created here starts from its current contents.
        /// </summary>
        List<PolygonRule.VertexParameter> m_points = new List<PolygonRule.VertexParameter>();
        
        public PolygonRuleController(bool generateClosed)
            {
            m_generateClosed = generateClosed;
            InitializeNullEntries(); // Must always have radius entry.
            }

        /// <summary>
        /// Takes the closed-area flag and the 2D space from the rule being edited; m_factory is not
        /// set by this constructor.
        /// </summary>
        public PolygonRuleController(IObjectTracker objectSpace,PolygonRule rule): base(objectSpace, rule)
            {
            // During edit, ApplyRule change will be directly installed into mainObjectSpace.
            m_generateClosed = rule.GenerateClosedArea;
            m_geometricSpace = rule.TargetTwoDSpace;
            InitializeNullEntries();
            }

        public void Install(IObjectTracker objectSpace, CivilModel civilModel, TwoDSpace twoDSpace, ILinearEntity2dFactory factory)
            {
            m_geometricSpace = twoDSpace;
            m_factory = factory;
            InstallInternal(objectSpace, civilModel);
            // Checked after InstallInternal, so a rule the base has already set is kept and a new
            // one is built only when none exists.
            if (CurrentRule == null)
                CurrentRule = new PolygonRule(CivilModel, m_points, m_generateClosed, m_factory);
            }

        protected override void UpdateEntries()
            {
            // Unused - no entry data.
            }

        /// <summary>
        /// The rule may be replaced by later values. Change call back to get the correct rule.
        /// </summary>
        public override void UpdateRule()
            {
            if (CurrentRule == null)
                CurrentRule = new PolygonRule(CivilModel, m_points, m_generateClosed, m_factory);
            }

        private void InitializeNullEntries()
            {
            if (m_radius == null)
                m_radius = new EntryHolder<RadiusEntry>(new RadiusEntry(0));
            }

        #region -  public methods and properties -
        public IEnumerable<PointEntryHolder> Points
            {
            get
                {
                // Runs lazily on each enumeration and reads VerticesCount on every step, wrapping
                // the rule's point entry at each index in a shallow-copy holder.
                for (int i = 0; i < CurrentRule.VerticesCount; ++i)
                    {
                    PointEntryHolder php = PointEntryHolder.CreateFromShallowCopy(CurrentRule.GetPointEntry(i), this);
                    yield return php;
                    }
                }
            }
        public void AddPoint(PointEntryHolder newPiEntry)
            {
            // Appends at index VerticesCount, so with 3 vertices the new one goes to index 3 and
            // gets the current Radius value, which is 0 unless changed.
            CurrentRule.InsertVertex(CurrentRule.VerticesCount, new PolygonRule.VertexParameter(newPiEntry.Entry, Radius.Entry.Value));
            }

        public DPoint3d GetPoint(int index)
            {
            return CurrentRule.GetVertexDefinition(index).Coordinates;
            }

        public DistanceEntry GetRadius(int index)
            {
            // Wraps the stored double in a new entry each call, so changing the returned entry
            // does not change the vertex; SetRadius does that.
            return new DistanceEntry(CurrentRule.GetVertexDefinition(index).Radius);
            }

        public void SetRadius(int index,double val)
            {
            CurrentRule.SetVertexDefinitionRadius(index, val);
            }

        public void SetPoint(int index, DPoint3d coordinate)
            {
            CurrentRule.SetVertexDefinitionCoordinates(index, coordinate);
            }

        public void SetPointEntryConstraint(int index, ConstructionConstraint constraint)
            {
            // Only the reference point's coordinates are used; the constraint itself is not stored
            // on the vertex.
            DPoint3d coord = constraint.ReferencePoint.Coordinates;
            // We don't support vertical geometry here.
            CurrentRule.SetVertexDefinitionCoordinates(index, coord);
            }

        public EntryHolder<RadiusEntry> Radius
            {
            get { return m_radius; }
            }

        /// <summary>
        /// Unlike SetPoint, this writes the coordinate to the point element itself and saves it
        /// through the object space. A vertex with no point entry gets its stored coordinates set,
        /// as SetPoint does.
        /// </summary>
        public void UpdatePoint(int index, DPoint3d coord)
            {
            PointEntry pe = CurrentRule.GetPointEntry(index);
            if (pe == null)
                {
                SetPoint(index, coord);
                return;
                }
            // The point element is persisted through ObjectSpace, and the rule's vertex definition
            // is not changed here.
            pe.PointElement.Coordinates = coord;
            ObjectSpace.PersistChanges(pe.PointElement);
            }

        public PolygonRule.VertexParameter this[int index]
            {
            get {return CurrentRule[index];}
            }

        public int VerticesCount 
            {get{return CurrentRule.VerticesCount;}}

        #endregion

        LinearEntity2d TargetEntity
            {
            get
                {
                if (CurrentRule == null)
                    return null;
                return CurrentRule.TargetLinearEntity;
                }
            }

        LinearElement TargetElement
            {
            get
                {
                // Returns null unless a rule exists, it has a target entity and that entity is in
                // the Valid state.
                if (CurrentRule == null)
                    return null;
                if (CurrentRule.TargetLinearEntity == null)
                    return null;
                if (CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;
                return CurrentRule.TargetLinearEntity.BaseGeometry;
                }
            }

        public override GeometricSpace  GeometricSpace
            {
            get { return m_geometricSpace; }
            }
        }
    }
