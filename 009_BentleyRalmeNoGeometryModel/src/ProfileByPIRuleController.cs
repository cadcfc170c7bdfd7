/*
 * Edits a profile defined by PI vertices through a ProfileByPIRule held as CurrentRule. The rule
 * is either adopted from an existing profile by AttachToExistingProfile, or created by Install or
 * UpdateRule from the civil model, the m_points list and the entity factory. Vertex reads and
 * edits go by index straight to the rule. The VCParameter holder acts as a shared working value:
 * AddPoint and UpdatePoint write it into vertices, and SetManipulatedPoint loads it from one. Most
 * members read CurrentRule without a null check, so a rule must be in place before they are used.
 */
using Bentley.RalmeNo;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// ProfileByPIRuleController
    /// </summary>
    public class ProfileByPIRuleController : GeometricRuleController<ProfileByPIRule>
    {
        /// <summary>
        /// Editable working values held in entry holders; InitializeNullEntries starts each one as
        /// a zero-valued entry.
        /// </summary>
        public EntryHolder<VerticalCurveParameterEntry> VCParameter { get; private set; }
        public EntryHolder<DistanceEntry> VCLength { get; private set; }
        public EntryHolder<SlopeEntry> LeftSlope { get; private set; }
        public EntryHolder<SlopeEntry> RightSlope { get; private set; }

        /// <summary>
        /// Vertex list handed to the ProfileByPIRule constructor whenever this controller creates a
        /// new rule.
        /// </summary>
        private System.Collections.Generic.List<ProfileByPIRule.VertexParameter> m_points = new System.Collections.Generic.List<ProfileByPIRule.VertexParameter>();
        private BaseProfileEntityFactory m_factory;
        /// <summary>
        /// Space returned by GeometricSpace. It is taken from the rule's TargetTwoDSpace in the
        /// rule-based constructor or from the Install argument; the parameterless constructor
        /// leaves it null.
        /// </summary>
        private TwoDSpace m_geometricSpace;

        /// <summary>
        /// public constructor
        /// </summary>
        public ProfileByPIRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// public constructor
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="rule"></param>
        public ProfileByPIRuleController(IObjectTracker objectSpace, ProfileByPIRule rule)
            : base(objectSpace, rule)
        {
            // The space is read from the supplied rule, so GeometricSpace answers before any
            // Install call.
            m_geometricSpace = rule.TargetTwoDSpace;
            InitializeNullEntries();
        }

        /// <summary>
        /// Installs a new profile
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="civilModel"></param>
        /// <param name="twoDSpace"></param>
        /// <param name="factory"></param>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, TwoDSpace twoDSpace, BaseProfileEntityFactory factory)
        {
            // Space and factory are stored before InstallInternal runs and before the rule is
            // created, because the new ProfileByPIRule below is built with m_factory.
            m_geometricSpace = twoDSpace;
            m_factory = factory;
            this.InstallInternal(objectSpace, civilModel);

            // A rule already present is kept; a rule is created only when none exists, using the
            // civil model and m_points.
            if (CurrentRule == null)
            {
                CurrentRule = new ProfileByPIRule(CivilModel, m_points, m_factory);
            }
        }

        /// <summary>
        /// Updates the entries
        /// </summary>
        protected override void UpdateEntries()
        {
        }

        /// <summary>
        /// Attaches to an existing profile
        /// </summary>
        /// <param name="entity"></param>
        public void AttachToExistingProfile(ProfileEntity entity)
        {
            // The as-cast yields null when the profile is governed by another rule type, and in
            // that case CurrentRule is left unchanged.
            ProfileByPIRule rule = entity.GeometricRule as ProfileByPIRule;
            if (rule != null)
                CurrentRule = rule;
        }

        /// <summary>
        /// Updates the current rule
        /// </summary>
        public override void UpdateRule()
        {
            // Same lazy creation as in Install, so repeated calls do not replace an existing rule.
            if (CurrentRule == null)
                CurrentRule = new ProfileByPIRule(CivilModel, m_points, m_factory);
        }

        /// <summary>
        /// Initializes Null Entries
        /// </summary>
        private void InitializeNullEntries()
        {
            // Each holder is created only while still null, so a value already set is never
            // overwritten by a second call.
            if (VCParameter == null)
                VCParameter = new EntryHolder<VerticalCurveParameterEntry>(new VerticalCurveParameterEntry(0));
            if (VCLength == null)
                VCLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
            if (LeftSlope == null)
                LeftSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0));
            if (RightSlope == null)
                RightSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0));
        }
        /// <summary>
        /// Gets the point entries of the vertices
        /// </summary>
        public System.Collections.Generic.IEnumerable<PointEntryHolder> Points
        {
            get
            {
                // The iterator is lazy: VerticesCount and each point entry are read from
                // CurrentRule while the caller enumerates. Each entry is wrapped in a holder tied
                // to this controller.
                for (int i = 0; i < CurrentRule.VerticesCount; ++i)
                {
                    PointEntryHolder pHolder = PointEntryHolder.CreateFromShallowCopy(CurrentRule.GetPointEntry(i), this);

                    yield return pHolder;
                }
            }
        }
        
        /// <summary>
        /// Adds a vertex at the end
        /// </summary>
        /// <param name="newPiEntry"></param>
        public void AddPoint(PointEntryHolder newPiEntry)
        {
            // Uses VerticesCount as the insert index, so with 3 vertices the new one goes to index
            // 3. The new vertex takes the current VCParameter value as its vertical curve
            // parameter.
            CurrentRule.InsertVertex(CurrentRule.VerticesCount, new ProfileByPIRule.VertexParameter(newPiEntry.Entry, VCParameter.Entry.Value));
        }

        public void SetManipulatedPoint(int pointIndex)
        {
           // Loads the chosen vertex's vertical curve parameter into the shared VCParameter entry.
           // A later UpdatePoint then writes the same value back unless it is edited in between.
           VCParameter.Entry.Value = CurrentRule.GetVertexDefinition(pointIndex).VerticalCurveParameter;
        }

        public Bentley.GeometryNET.DPoint3d GetPoint (int index)
        {                        
           return CurrentRule.GetVertexDefinition(index).Coordinates;
        }

        public VerticalCurveParameterEntry GetVCParameter(int index)
        {
            return new VerticalCurveParameterEntry(CurrentRule.GetVertexDefinition(index).VerticalCurveParameter);
        }

        public ProfileByPIVetextEvaluationStatus GetVetextEvaluationStatus(int index)
        {
            return CurrentRule.GetVertexDefinition(index).ConstructionErrorType;
        }

        public void SetVCParameter(int index, double val)
        {
            CurrentRule.SetVertexDefinitionVCParameter(index, val);
        }

        public void SetPoint (int index, DPoint3d coordinate)
        {
            CurrentRule.SetVertexDefinitionCoordinates(index, coordinate);
        }

        public void SetPointEntryConstraint(int index, ConstructionConstraint constraint)
        {
            // Only the constraint's reference point coordinates are copied into the vertex; the
            // constraint object itself is not passed to the rule.
            CurrentRule.SetVertexDefinitionCoordinates(index, constraint.ReferencePoint.Coordinates);
        }

        public void UpdatePoint (int index, DPoint3d coord)
        {
            // The working VCParameter value is written to the vertex first, whichever way the
            // coordinates are updated afterwards.
            SetVCParameter(index, VCParameter.Entry.Value);

            PointEntry entry = CurrentRule.GetPointEntry(index);
            // A vertex defined from plain coordinates has no point entry, so its stored
            // coordinates are set directly.
            if (entry == null)
            {
                SetPoint(index, coord);
                return;
            }

            // For a vertex backed by a point entry, the point element is moved and persisted
            // through the object space instead of setting the rule's stored coordinates.
            entry.PointElement.Coordinates = coord;
            ObjectSpace.PersistChanges(entry.PointElement);
        }
        
        public ProfileByPIRule.VertexParameter this [int index]
        {
            get
            {
                // Builds a fresh VertexParameter from the point entry when the vertex has one,
                // otherwise from its stored coordinates; either way it carries the vertex's
                // vertical curve parameter. An index at or past VerticesCount returns null.
                if (index < CurrentRule.VerticesCount)
                {
                    ProfileByPIRule.VertexParameter vertexParameter = null;
                    PIDefinition piDefinition = CurrentRule.GetVertexDefinition(index);
                    PointEntry pointEntry = CurrentRule.GetPointEntry(index);
                    if (pointEntry != null)
                        vertexParameter = new ProfileByPIRule.VertexParameter(pointEntry, piDefinition.VerticalCurveParameter);
                    else
                        vertexParameter = new ProfileByPIRule.VertexParameter(piDefinition.Coordinates, piDefinition.VerticalCurveParameter);
                    return vertexParameter;
                }
                return null;
            }
        }

        public int VerticesCount
        {
            get { return CurrentRule.VerticesCount; }
        }
        private LinearEntity2d TargetEntity
        {
            get
            {
                if (CurrentRule == null)
                    return null;

                return CurrentRule.TargetLinearEntity;
            }
        }

        private LinearElement TargetElement
        {
            get
            {
                if (CurrentRule == null)
                    return null;
                if (CurrentRule.TargetLinearEntity == null)
                    return null;
                // Returns null unless a rule and a target entity exist and the entity's state is
                // Valid; only then is the base geometry handed out.
                if (CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;

                return CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }

        public override GeometricSpace GeometricSpace
        {
            // Null for a controller built with the parameterless constructor until Install sets
            // it.
            get { return m_geometricSpace; }
        }
    }//End of class
}//End of namespace
