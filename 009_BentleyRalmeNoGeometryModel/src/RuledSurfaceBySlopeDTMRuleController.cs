/*
 * Holds the editable entries for a RuledSurfaceBySlopeDTMRule: transition, side slope, cut/fill,
 * direction and corner options, start and end distances along a reference element, cut and fill
 * slopes at each end, a target elevation or distance, a full-range flag and up/down options for
 * each end. Entries are loaded from an existing rule by SetEntries, after which
 * InitializeNullEntries gives a default to any holder still null; UpdateEntries repeats this after
 * clearing the holders. When no rule exists yet, UpdateRule gathers the entries into a
 * SideSlopeDefinition and creates one from the reference element, DTM and factory passed in
 * earlier through the SetReference methods and Install. SetStartDistance and SetEndDistance clamp
 * a requested distance to the element's plan length and keep the start below the end.
 */
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class RuledSurfaceBySlopeDTMRuleController : GeometricRuleController<RuledSurfaceBySlopeDTMRule>
    {
        #region Private Members

        /// <summary>
        /// Reference element for the distance setters and for new rules; both
        /// SetReferenceLineartEntity methods write it, so the last call wins, and the distance
        /// setters fall back to CurrentRule.ReferenceLinearEntity while it is null.
        /// </summary>
        private LinearEntity m_refElement;
        /// <summary>
        /// DTM handed to SideSlopeDefinition and, for some side slope options, to the new rule in
        /// UpdateRule.
        /// </summary>
        private DTMEntity m_refDTM; 

        /// <summary>
        /// Stays null until Install receives a non-null space.
        /// </summary>
        private ThreeDSpace m_geometricSpace;
        internal ILinearEntity3dFactory m_factory;

        private PointEntryHolder m_startPoint = null;
        private PointEntryHolder m_endPoint = null;
        private OptionEntryHolder<OptionEntry<SideSlopeDefinition.SlopeTransitionMethod>> m_transitionMethod = null;
        private OptionEntryHolder<OptionEntry<DTMSideSlopeOption>> m_sideSlopeOption = null;
        private OptionEntryHolder<OptionEntry<DTMSideSlopeCutFillOption>> m_cutFillOption = null;
        private OptionEntryHolder<OptionEntry<DTMSideSlopeDirection>> m_sideSlopeDirection = null;
        private OptionEntryHolder<OptionEntry<DTMSideSlopeCornerOption>> m_sideSlopeCornerOption = null;
        private OptionEntryHolder<OptionEntry<DTMSideSlopeStrokeCornerOption>> m_sideSlopeStrokeCornerOption = null;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod = null;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod = null;
        private EntryHolder<DistanceAlongEntry> m_startDistance = null;
        private EntryHolder<DistanceAlongEntry> m_endDistance = null;
        private EntryHolder<SlopeEntry> m_startCutSlope = null;
        private EntryHolder<SlopeEntry> m_endCutSlope = null;
        private EntryHolder<SlopeEntry> m_startFillSlope = null;
        private EntryHolder<SlopeEntry> m_endFillSlope = null;
        private EntryHolder<SignedDistanceEntry> m_toElevationOrDistance = null;
        /// <summary>
        /// Starts false; SetStartDistance and SetEndDistance set it true only when the start is
        /// near 0 and the end is near the plan length.
        /// </summary>
        private BoolEntryHolder m_fullRange = new BoolEntryHolder(new BoolEntry(false));
        private OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>> m_startUpDownOption = null;
        private OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>> m_endUpDownOption = null;

        #endregion

        #region Constructors

        /// <summary>
        /// Without a rule only the defaults are set: Constant transition, BothStrokeDirection, both
        /// methods EntireElement, distances 0, all four slopes 1.0, target 1.0 and both ends Up.
        /// </summary>
        public RuledSurfaceBySlopeDTMRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// If SetEntries throws partway, the finally block still fills the holders it did not reach
        /// before the exception leaves the constructor; SetPassiveEntries then does not run.
        /// </summary>
        public RuledSurfaceBySlopeDTMRuleController(IObjectTracker objectSpace, RuledSurfaceBySlopeDTMRule rule)
                    : base(objectSpace, rule)
        {
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        #endregion

        #region public properties

        public RuledSurfaceBySlopeDTMRuleController CurrentRuleController
        {
            get { return this; }
        }
        public OptionEntryHolder<OptionEntry<SideSlopeDefinition.SlopeTransitionMethod>> TransitionMethod
        {
            get { return m_transitionMethod; }
        }

        public OptionEntryHolder<OptionEntry<DTMSideSlopeOption>> SideSlopeOption
        {
            get { return m_sideSlopeOption; }
        }

        public OptionEntryHolder<OptionEntry<DTMSideSlopeCutFillOption>> SideSlopeCutFillOption
        {
            get { return m_cutFillOption; }
        }

        public OptionEntryHolder<OptionEntry<DTMSideSlopeDirection>> SideSlopeDirection
        {
            get { return m_sideSlopeDirection; }
        }

        public OptionEntryHolder<OptionEntry<DTMSideSlopeCornerOption>> SideSlopeCornerOption
        {
            get { return m_sideSlopeCornerOption; }
        }

        public OptionEntryHolder<OptionEntry<DTMSideSlopeStrokeCornerOption>> SideSlopeStrokeCornerOption
        {
            get { return m_sideSlopeStrokeCornerOption; }
        }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
        }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> EndDistanceMethod
        {
            get { return m_endDistanceMethod; }
        }

        public EntryHolder<DistanceAlongEntry> StartDistance
        {
            get { return m_startDistance; }
        }

        public EntryHolder<DistanceAlongEntry> EndDistance
        {
            get { return m_endDistance; }
        }

        public EntryHolder<SlopeEntry> StartCutSlope
        {
            get { return m_startCutSlope; }
        }

        public EntryHolder<SlopeEntry> EndCutSlope
        {
            get { return m_endCutSlope; }
        }

        public EntryHolder<SlopeEntry> StartFillSlope
        {
            get { return m_startFillSlope; }
        }

        public EntryHolder<SlopeEntry> EndFillSlope
        {
            get { return m_endFillSlope; }
        }

        public EntryHolder<SignedDistanceEntry> ToElevationOrDistance
        {
            get { return m_toElevationOrDistance; }
        }


        public BoolEntryHolder FullRange
        {
            get { return m_fullRange; }
        }

        /// <summary>
        /// Created on first read through CreateIfUndefined, which takes the field by ref together
        /// with this controller.
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get { PointEntryHolder.CreateIfUndefined(ref m_startPoint, this); return m_startPoint; }
        }

        public PointEntryHolder EndPoint
        {
            get { PointEntryHolder.CreateIfUndefined(ref m_endPoint, this); return m_endPoint; }
        }


        public OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>> StartUpDownOption
        {
            get { return m_startUpDownOption; }
        }

        public OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>> EndUpDownOption
        {
            get { return m_endUpDownOption; }
        }

        #endregion

        #region public methods

        /// <summary>
        /// A null space or factory leaves the earlier value in place, so a later Install call does
        /// not erase them.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, ThreeDSpace space, ILinearEntity3dFactory factory)
        {
            InstallInternal(objectSpace, civilModel);
            if (factory != null)
            {
                m_factory = factory;
            }
            if (space != null)
            {
                m_geometricSpace = space;
            }
        }

        public void SetReferenceLineartEntity3d(LinearEntity3d element)
        {
            m_refElement = element;
        }

        public void SetReferenceLineartEntity2dInPlan(LinearEntity2dInPlan planElement)
        {
            m_refElement = planElement;
        }


        public void SetReferenceDTMEntity(DTMEntity element)
        {
            m_refDTM = element;
        }
        #endregion

        /// <summary>
        /// Does nothing when a rule already exists; this method only creates a rule from the
        /// entries and does not push entry changes into an existing one.
        /// </summary>
        public override void UpdateRule()
        {
            if (this.CurrentRule == null)
            {
                // The option, distance, slope, target and up/down entries and the reference DTM
                // all go into the definition, whichever rule constructor is chosen below.
                SideSlopeDefinition slopeDef = new SideSlopeDefinition(this.SideSlopeDirection.Entry,
                                this.SideSlopeOption.Entry,
                                this.TransitionMethod.Entry,
                                this.SideSlopeCutFillOption.Entry,
                                this.SideSlopeCornerOption.Entry,
                                this.SideSlopeStrokeCornerOption.Entry,
                                this.StartDistanceMethod.Entry,
                                this.EndDistanceMethod.Entry,
                                this.FullRange.Entry,
                                this.StartDistance.Entry,
                                this.EndDistance.Entry,
                                this.StartCutSlope.Entry,
                                this.EndCutSlope.Entry,
                                this.StartFillSlope.Entry,
                                this.EndFillSlope.Entry,
                                this.ToElevationOrDistance.Entry,
                                this.m_refDTM,
                                StartUpDownOption.Entry,
                                EndUpDownOption.Entry
                                );

                // The rule is built in a geometric model with a 3D space; when
                // CreateThreeDSpaceIfNotExist reports that it made one, the model is persisted
                // before the rule is created.
                var geomModel = GeometricModel.GetGeometricModelAndCreateIfDontExist((IObjectSpace)ObjectSpace);
                if (geomModel.ThreeDSpace == null)
                {
                    if (geomModel.CreateThreeDSpaceIfNotExist())
                    {
                        ObjectSpace.PersistChanges(geomModel);
                    }
                }

                // For these four side slope options the DTM is also passed to the rule constructor
                // as its own argument; any other option uses the overload without it.
                if (slopeDef.SideSlopeOption.Value == DTMSideSlopeOption.RightStrokeDirection
                    || slopeDef.SideSlopeOption.Value == DTMSideSlopeOption.BothStrokeDirection
                    || slopeDef.SideSlopeOption.Value == DTMSideSlopeOption.ElevationOrDistance
                    || slopeDef.SideSlopeOption.Value == DTMSideSlopeOption.ToHorizontalDistance)
                {
                    this.CurrentRule = new RuledSurfaceBySlopeDTMRule(this.CivilModel, this.m_refElement, slopeDef, this.CurrentDistanceDefinition, this.m_refDTM, this.m_factory);
                }
                else
                {
                    this.CurrentRule = new RuledSurfaceBySlopeDTMRule(this.CivilModel, this.m_refElement, slopeDef, this.CurrentDistanceDefinition, this.m_factory);
                }
            }

            return;
        }

        /// <summary>
        /// Returns false and changes nothing when there is no reference element or the clamped
        /// start would not be below the end. With plan length 50 and end 40: 60 clamps to 50, not
        /// below 40, so false; -5 clamps to 0, is stored as the start, full range stays false since
        /// 40 is not near 50, and the result is true. Only the clamped value is stored; entry
        /// itself is not modified.
        /// </summary>
        public bool SetStartDistance(DistanceAlongEntry entry)
        {
            if (this.m_refElement == null && this.CurrentRule != null)
            {
                // Falls back to the rule's reference element when a CurrentRule exists.
                this.m_refElement = this.CurrentRule.ReferenceLinearEntity;
            }
            if (this.m_refElement == null)
            {
                return false;
            }
            double distance = entry.Value;

            if (distance < 0.0)
            {
                distance = 0.0;
            }
            if (distance > this.m_refElement.PlanGeometry.Length)
            {
                distance = this.m_refElement.PlanGeometry.Length;
            }
            // A request that had to be clamped and lands on the current start is refused as no
            // change.
            if (!ComparisonHelpers.DistancesNearEqual(distance, entry.Value))
            {
                if (ComparisonHelpers.DistancesNearEqual(m_startDistance.Entry.Value, distance))
                {
                    return false;
                }
            }
            if (distance >= m_endDistance.Entry.Value)
            {// endDistance must be higher than startDistance
                return false;
            }
            // Full range is recomputed from the new start and the stored end before the new start
            // is stored.
            m_fullRange.Entry.Value = ComparisonHelpers.DistancesNearEqual(distance, 0.0) &&
                                      ComparisonHelpers.DistancesNearEqual(m_endDistance.Entry.Value, this.m_refElement.PlanGeometry.Length);
            m_startDistance.Entry.Value = distance;
            return true;
        }

        /// <summary>
        /// Works like SetStartDistance for the end: clamps to between 0 and the plan length,
        /// refuses a clamped value equal to the current end and refuses any end not above the
        /// start. With plan length 50, start 0 and current end 40: 70 clamps to 50, is stored, and
        /// full range becomes true because the start is near 0 and the end near 50.
        /// </summary>
        public bool SetEndDistance(DistanceAlongEntry entry)
        {
            if (this.m_refElement == null && this.CurrentRule != null)
            {
                this.m_refElement = this.CurrentRule.ReferenceLinearEntity;
            }
            if (this.m_refElement == null)
            {
                return false;
            }
            double distance = entry.Value;

            if (distance < 0.0)
            {
                distance = 0.0;
            }
            if (distance > this.m_refElement.PlanGeometry.Length)
            {
                distance = this.m_refElement.PlanGeometry.Length;
            }
            if (!ComparisonHelpers.DistancesNearEqual(distance, entry.Value))
            {
                if (ComparisonHelpers.DistancesNearEqual(m_endDistance.Entry.Value, distance))
                {
                    return false;
                }
            }
            if (distance <= m_startDistance.Entry.Value)
            {// startDistance must be lower than endDistance
                return false;
            }
            m_fullRange.Entry.Value = ComparisonHelpers.DistancesNearEqual(m_startDistance.Entry.Value, 0.0) &&
                                      ComparisonHelpers.DistancesNearEqual(distance, this.m_refElement.PlanGeometry.Length);
            m_endDistance.Entry.Value = distance;
            return true;
        }
        /// <summary>
        /// Only switches the method; the start distance entry keeps its value.
        /// </summary>
        public void SetStartDistanceMethodByEntireElementToggle(bool value)
        {
            if (value)
            {
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            }
            else
            {
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
            }
        }

        public void SetEndDistanceMethodByEntireElementToggle(bool value)
        {
            if (value)
            {
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            }
            else
            {
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
            }
        }

        /// <summary>
        /// Built anew on each read from the distance entries and methods; UpdateRule hands it to
        /// the new rule.
        /// </summary>
        public DistanceDefinition CurrentDistanceDefinition
        {
            get
            {
                DistanceDefinition dd = new DistanceDefinition();
                dd.SetDistanceByStartDistance(m_startDistance.Entry, m_startDistanceMethod.Entry.Value);
                dd.SetDistanceByEndDistance(m_endDistance.Entry, this.m_endDistanceMethod.Entry.Value);

                return dd;
            }
        }

        #region private methods
        /// <summary>
        /// Needs a non-null CurrentRule. Options come straight from the rule, while distances,
        /// slopes, target and the full-range flag come from the SideSlopeDefinition returned by
        /// GetSlopeDefinition. The distance methods are not read from the rule, so they keep their
        /// previous holders or the EntireElement defaults.
        /// </summary>
        private void SetEntries()
        {
            m_transitionMethod = new OptionEntryHolder<OptionEntry<SideSlopeDefinition.SlopeTransitionMethod>>(this.CurrentRule.SlopeTransitionMethod);
            m_sideSlopeOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeOption>>(this.CurrentRule.SideSlopeOption);
            m_cutFillOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeCutFillOption>>(this.CurrentRule.SideSlopeCutFillOption);
            m_sideSlopeDirection = new OptionEntryHolder<OptionEntry<DTMSideSlopeDirection>>(this.CurrentRule.SideSlopeDirection);
            m_sideSlopeCornerOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeCornerOption>> (this.CurrentRule.SideSlopeCornerOption);
            m_sideSlopeStrokeCornerOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeStrokeCornerOption>>(this.CurrentRule.SideSlopeStrokeCornerOption);
            SideSlopeDefinition definition = this.CurrentRule.GetSlopeDefinition();
            m_startDistance = new EntryHolder<DistanceAlongEntry>(definition.StartDistance);
            m_endDistance = new EntryHolder<DistanceAlongEntry>(definition.EndDistance);
            m_startCutSlope = new EntryHolder<SlopeEntry>(definition.StartCutSlope);
            m_endCutSlope = new EntryHolder<SlopeEntry>(definition.EndCutSlope);
            m_startFillSlope = new EntryHolder<SlopeEntry>(definition.StartFillSlope);
            m_endFillSlope = new EntryHolder<SlopeEntry>(definition.EndFillSlope);
            m_toElevationOrDistance = new EntryHolder<SignedDistanceEntry>(definition.ElevationOrDistance);
            m_fullRange = new BoolEntryHolder(definition.IsFullRange);
            m_sideSlopeStrokeCornerOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeStrokeCornerOption>>(this.CurrentRule.SideSlopeStrokeCornerOption);
            m_startUpDownOption = new OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>>(this.CurrentRule.StartUpDownOption);
            m_endUpDownOption = new OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>>(this.CurrentRule.EndUpDownOption);
        }

        /// <summary>
        /// Fills only holders that are still null, so values loaded by SetEntries stay. Other
        /// defaults: AllBasedOnSlope, DirectionOfStrokeAndBoundingElements, AnyCorner,
        /// NearestStrokeWithPoints, and full range from a new BoolEntry; start and end points are
        /// created if missing.
        /// </summary>
        internal void InitializeNullEntries()
        {
            if (m_transitionMethod == null)
            {
                m_transitionMethod = new OptionEntryHolder<OptionEntry<SideSlopeDefinition.SlopeTransitionMethod>>(new OptionEntry<SideSlopeDefinition.SlopeTransitionMethod>(SideSlopeDefinition.SlopeTransitionMethod.Constant));
            }
            if (m_sideSlopeOption == null)
            {
                m_sideSlopeOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeOption>>(new OptionEntry<DTMSideSlopeOption>(DTMSideSlopeOption.BothStrokeDirection));
            }
            if (m_cutFillOption == null)
            {
                m_cutFillOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeCutFillOption>>(new OptionEntry<DTMSideSlopeCutFillOption>(DTMSideSlopeCutFillOption.AllBasedOnSlope));
            }
            if (m_sideSlopeDirection == null)
            {
                m_sideSlopeDirection = new OptionEntryHolder<OptionEntry<DTMSideSlopeDirection>>(new OptionEntry<DTMSideSlopeDirection>(DTMSideSlopeDirection.DirectionOfStrokeAndBoundingElements));
            }
            if (m_sideSlopeCornerOption == null)
            {
                m_sideSlopeCornerOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeCornerOption>>(new OptionEntry<DTMSideSlopeCornerOption>(DTMSideSlopeCornerOption.AnyCorner));
            }
            if (m_sideSlopeStrokeCornerOption == null)
            {
                m_sideSlopeStrokeCornerOption = new OptionEntryHolder<OptionEntry<DTMSideSlopeStrokeCornerOption>>(new OptionEntry<DTMSideSlopeStrokeCornerOption>(DTMSideSlopeStrokeCornerOption.NearestStrokeWithPoints));
            }
            if (m_startDistanceMethod == null)
            {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            }
            if (m_endDistanceMethod == null)
            {
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            }
            if (m_startDistance == null)
            {
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0));
            }
            if (m_endDistance == null)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0));
            }
            if (m_startCutSlope == null)
            {
                m_startCutSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(1.0));
            }
            if (m_endCutSlope == null)
            {
                m_endCutSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(1.0));
            }
            if (m_startFillSlope == null)
            {
                m_startFillSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(1.0));
            }
            if (m_endFillSlope == null)
            {
                m_endFillSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(1.0));
            }
            if (m_toElevationOrDistance == null)
            {
                m_toElevationOrDistance = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(1.0));
            }
            if (m_fullRange == null)
            {
                m_fullRange = new BoolEntryHolder(new BoolEntry());
            }
            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            if (m_startUpDownOption == null)
            {
                m_startUpDownOption = new OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>>(new OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>(SideSlopeDefinition.SideSlopeUpDownOption.Up));
            }
            if (m_endUpDownOption == null)
            {
                m_endUpDownOption = new OptionEntryHolder<OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>>(new OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>(SideSlopeDefinition.SideSlopeUpDownOption.Up));
            }

        }

        internal void SetPassiveEntries()
        {
            this.UpdatePassiveEntries();
        }

        internal void UpdatePassiveEntries()
        {
          
        }

        /// <summary>
        /// Clears holders so that SetEntries reloads them and InitializeNullEntries fills any it
        /// leaves null. The distance method holders and the start and end points are not cleared
        /// here, so they carry over.
        /// </summary>
        internal void NullEntries()
        {
            m_transitionMethod = null;
            m_sideSlopeOption = null;
            m_cutFillOption = null;
            m_sideSlopeDirection = null;
            m_sideSlopeCornerOption = null;

            m_sideSlopeStrokeCornerOption = null;
            m_startDistance = null;
            m_endDistance = null;
            m_startCutSlope = null;
            m_startFillSlope = null;
            m_endFillSlope = null;
            m_startFillSlope = null;
            m_toElevationOrDistance = null;
            m_fullRange = null;
            m_startUpDownOption = null;
            m_endUpDownOption = null;
        }
        #endregion

        #region abstract methods

        /// <summary>
        /// Reloads from CurrentRule in the constructor's sequence: clear, reload, fill defaults in
        /// the finally block even if SetEntries throws, then refresh the passive state.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }
        #endregion
    }
}
