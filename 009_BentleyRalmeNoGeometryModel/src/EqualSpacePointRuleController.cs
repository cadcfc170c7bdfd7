/*
 * Keeps the UI entries for an equal-spaced point rule and converts between them and one of two
 * rule kinds: EqualSpacePointRule for placement between two points, or
 * EqualSpacePointAlongElementRule for placement along a reference element. SetEntries copies
 * holders out of CurrentRule. InitializeNullEntries then fills any holder that is still null with
 * a default. SetPassiveEntries marks which entries are active for the chosen placement method.
 * Install supplies the factories that UpdateRule hands to a newly built rule, and the space
 * returned by GeometricSpace; UpdateRule builds a rule only when none exists, while the Set...
 * methods push single values into the existing rule.
 */
using System;
using System.Linq;
using Bentley.RalmeNo.Geometry.Services.GeometricConstraints;
using Bentley.RalmeNo.Geometry.Services.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Modeling.RoadwayDesigner.Interface;
using Bentley.RalmeNo.Objects;
using static Bentley.RalmeNo.GeometryModel.EqualSpacePointRuleController;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// UI interaction controller for checking / updating rule entries
    /// </summary>
    public class EqualSpacePointRuleController : GeometricRuleController<BaseEqualSpacedPointRule>
    {
        /// <summary>
        /// Start and end point holders are created on demand through
        /// PointEntryHolder.CreateIfUndefined, so the StartPoint and EndPoint getters never return
        /// null.
        /// </summary>
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;

        /// <summary>
        /// Option holders for the four enum choices; InitializeNullEntries gives them the defaults
        /// BetweenPoints, StartStop, spacing by NumberOfPoints, and None for elevation and
        /// rotation.
        /// </summary>
        private OptionEntryHolder<OptionEntry<PlacementMethod>> m_placementMethod;
        private OptionEntryHolder<OptionEntry<StartMethod>> m_startMethod;
        private OptionEntryHolder<OptionEntry<EqualSpacePointAlongElementSpacingOption>> m_spacing;
        private EntryHolder<DistanceEntry> m_interval;
        private EntryHolder<DistanceAlongEntry> m_startDistance;
        private EntryHolder<DistanceAlongEntry> m_endDistance;
        private EntryHolder<OffsetEntry> m_offset;
        private BoolEntryHolder m_isCardinalPoint;

        /// <summary>
        /// Linear element passed to a new along-element rule in UpdateRule; NullEntries does not
        /// clear it, so it survives UpdateEntries.
        /// </summary>
        private LinearEntity2d m_referenceElement;
        private EntryHolder<SignedDistanceEntry> m_elevation;

        private OptionEntryHolder<OptionEntry<ElevationMode>> m_elevationMode;

        private OptionEntryHolder<OptionEntry<RotationMode>> m_rotationMode;

        /// <summary>
        /// Starts at a direction of 0; it is replaced by a copy of the rule's rotation when
        /// SetEntries finds one.
        /// </summary>
        private EntryHolder<DirectionEntry> m_rotation =  new EntryHolder<DirectionEntry>(new DirectionEntry(0));

        /// <summary>
        /// Defaults to one point; NullEntries never clears this holder, so it keeps its last value
        /// when a rule reports zero points.
        /// </summary>
        private IntegerEntryHolder m_numberOfPoints = new IntegerEntryHolder  (new IntegerEntry(1));

        /// <summary>
        /// The required rule enums needed to update the rule - if we got this far they don't need to be null
        /// </summary>
        public enum StartMethod
        {
            StartStop,
            BySegment
        }

        /// <summary>
        /// Selects which rule class UpdateRule creates (BetweenPoints gives EqualSpacePointRule,
        /// AlongElement gives EqualSpacePointAlongElementRule), and which entries SetPassiveEntries
        /// leaves active.
        /// </summary>
        public enum PlacementMethod
        {
            BetweenPoints,
            AlongElement
        }

        /// <summary>
        /// SetEntries builds this option from the rule's RotationMode value, and UpdateRule writes
        /// the option entry back to the rule.
        /// </summary>
        public enum RotationMode
        {
            None,
            Value,
            Relative
        }

        /// <summary>
        /// Handled the same way as RotationMode: read from the rule by SetEntries and written back
        /// in UpdateRule.
        /// </summary>
        public enum ElevationMode
        {
            None,
            Value,
            NamedTM,
            FromAlignment
        }

        /// <summary>
        /// Requires Install before use!
        /// </summary>
        public EqualSpacePointRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// Set contoller from an existing rule
        /// </summary>
        /// <param name="objectSpace">Object space in which model resides</param>
        public EqualSpacePointRuleController(IObjectTracker objectSpace, BaseEqualSpacedPointRule rule)
            : base(objectSpace, rule)
        {
            // SetEntries reads CurrentRule as the base constructor left it. The finally block
            // fills any holder the rule lacked with a default, even if the copy throws; in that
            // case the exception still propagates and the rule assignment below is skipped.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            CurrentRule = rule;
        }

     

        #region install interface

        private GeometricSpace m_geometricSpace;

        private IPointOrderedListFactory m_factory;

        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;

        /// <param name="space">this can be CrossSectionSpace too</param>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, GeometricSpace space, IPointOrderedListFactory factory)
        {
            // The factory is stored before InstallInternal runs. The constrained-point factory
            // always comes from the model's plan space, whatever space is passed in.
            m_factory = factory;
            m_geometricSpace = space;
            InstallInternal(objectSpace, civilModel);

            m_constrainedPointFactory = space.GeometricModel.PlanSpace.GetConstrainedPointEntity2dFactory();
        }

        #endregion
        #region update

        public override void UpdateRule()
        {
          
            // A rule is built only when none exists yet; for an existing rule, only the elevation
            // and rotation modes below are refreshed.
            if (CurrentRule == null)
            {
                switch (m_placementMethod.Entry.Value)
                {

                    case PlacementMethod.BetweenPoints:
                        // The between-points rule takes the raw start and end point entries, the
                        // interval, the number of points and the rotation, with no reference
                        // element or offsets.
                        CurrentRule = new EqualSpacePointRule(m_factory, m_startPoint.Entry, m_endPoint.Entry,
                            m_interval.Entry, m_numberOfPoints.Entry, Rotation.Entry);
                        break;
                    case PlacementMethod.AlongElement:
                        // The along-element rule also needs the reference element, the start and
                        // end distances, the offset, the cardinal-point flag, the spacing and
                        // start method, and the plan-space constrained-point factory from Install.
                        CurrentRule = new EqualSpacePointAlongElementRule(
                            m_factory, m_referenceElement, m_numberOfPoints.Entry,Interval.Entry,StartDistance.Entry, EndDistance.Entry,
                            Offset.Entry,
                            IsCardinalPoint.Entry,
                            m_constrainedPointFactory, SpacingOption.Entry,
                            StartMethodOption.Entry,
                            Rotation.Entry);
                        break;
                }
            }
            // Runs for both new and existing rules, so the modes chosen in the UI always reach the
            // rule.
            CurrentRule.ElevationMode = ElevationModeOption.Entry;
            CurrentRule.RotationMode = RotationModeOption.Entry;

        }
        #endregion
        #region entry holder interface


        /// <summary>
        /// Method, StartMethodValue, ElevationModeValue and RotationModeValue read and write the
        /// enum value inside the existing option entry rather than replacing the holder.
        /// </summary>
        public PlacementMethod Method
        {
            get => m_placementMethod.Entry.Value;
            set => m_placementMethod.Entry.Value = value;
        }

        public StartMethod StartMethodValue
        {
            get => m_startMethod.Entry.Value;
            set => m_startMethod.Entry.Value = value;
        }

        public ElevationMode ElevationModeValue
        {
            get => m_elevationMode.Entry.Value;
            set => m_elevationMode.Entry.Value = value;
        }

        public RotationMode RotationModeValue
        {
            get => m_rotationMode.Entry.Value;
            set => m_rotationMode.Entry.Value = value;
        }


        public OptionEntryHolder<OptionEntry<PlacementMethod>> PlacementMethodOption => m_placementMethod;
        public OptionEntryHolder<OptionEntry<StartMethod>> StartMethodOption => m_startMethod;
        public OptionEntryHolder<OptionEntry<ElevationMode>> ElevationModeOption => m_elevationMode;
        public OptionEntryHolder<OptionEntry<RotationMode>> RotationModeOption => m_rotationMode;
        public OptionEntryHolder<OptionEntry<EqualSpacePointAlongElementSpacingOption>> SpacingOption => m_spacing;

        public PointEntryHolder StartPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }

        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        /// <summary>
        /// The setter ignores holders whose value is below 1. For example, assigning a holder with
        /// 0 keeps the previous holder and its count.
        /// </summary>
        public IntegerEntryHolder NumberOfPoints
        {
            get => m_numberOfPoints;
            set
            {
                if (value.Entry.Value< 1)
                    return;
                m_numberOfPoints = value;
            }
        }

        public EntryHolder<DistanceEntry> Interval => m_interval;
        public EntryHolder<DistanceAlongEntry> StartDistance => m_startDistance;
        public EntryHolder<DistanceAlongEntry> EndDistance => m_endDistance;
        public EntryHolder<OffsetEntry> Offset => m_offset;
        public EntryHolder<SignedDistanceEntry> Elevation => m_elevation;
        public EntryHolder<DirectionEntry> Rotation => m_rotation;

        public LinearEntity2d ReferenceElement
        {
            get => m_referenceElement;
            set => m_referenceElement = value;
        }

        public BoolEntryHolder IsCardinalPoint { get => m_isCardinalPoint; set => m_isCardinalPoint = value; }

        #endregion

        private PointEntryHolder m_offsetPoint;

        public PointEntryHolder OffsetPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_offsetPoint, this);
                return m_offsetPoint;
            }
        }

        #region setter

        /// <summary>
        /// Requires the current rule to be an EqualSpacePointAlongElementRule.
        /// SetStartDistanceValue, SetEndDistanceValue and SetOffsetValue follow the same pattern.
        /// </summary>
        public void SetIntervalValue(DistanceEntry val)
        {
            EqualSpacePointAlongElementRule rule = CurrentRule as EqualSpacePointAlongElementRule;
            // The controller's entry is attached when the rule has none yet; otherwise the given
            // entry replaces the rule's own.
            if (rule.Interval == null)
                rule.SetInterval(m_interval.Entry);
            else
                rule.SetInterval(val);
        }

        public void SetStartDistanceValue(DistanceAlongEntry val)
        {
            EqualSpacePointAlongElementRule rule = CurrentRule as EqualSpacePointAlongElementRule;
            if (rule.StartDistance == null)
                rule.SetStartDistance(m_startDistance.Entry);
            else
                rule.SetStartDistance(val);
        }

        public void SetEndDistanceValue(DistanceAlongEntry val)
        {
            EqualSpacePointAlongElementRule rule = CurrentRule as EqualSpacePointAlongElementRule;
            if (rule.EndDistance == null)
                rule.SetEndDistance(m_endDistance.Entry);
            else
                rule.SetEndDistance(val);
        }

        public void SetOffsetValue(OffsetEntry val)
        {
            EqualSpacePointAlongElementRule rule = CurrentRule as EqualSpacePointAlongElementRule;
            if (rule.Offset == null)
                rule.SetOffset(m_offset.Entry);
            else
                rule.SetOffset(val);
        }



        /// <summary>
        /// Only attaches the controller's start point entry when the rule has none; an existing
        /// start point on the rule is left untouched. Rules of any other type are ignored.
        /// </summary>
        public void SetStartPoint()
        {
            if (CurrentRule is EqualSpacePointAlongElementRule)
            {
                var rule = CurrentRule as EqualSpacePointAlongElementRule;
                if (rule.StartPoint == null)
                    rule.SetStartPoint(m_startPoint.Entry);
            }
            else if (CurrentRule is EqualSpacePointRule)
            {
                var rule = CurrentRule as EqualSpacePointRule;
                if (rule.StartPoint == null)
                    rule.SetStartPoint(m_startPoint.Entry);
            }
        }
        /// <summary>
        /// Mirrors SetStartPoint for the end point: the controller's entry is attached only if the
        /// rule has no end point yet.
        /// </summary>
        public void SetEndPoint()
        {
            if (CurrentRule is EqualSpacePointAlongElementRule)
            {
                var rule = CurrentRule as EqualSpacePointAlongElementRule;
                if (rule.EndPoint == null)
                    rule.SetEndPoint(m_endPoint.Entry);
            }
            else if (CurrentRule is EqualSpacePointRule)
            {
                var rule = CurrentRule as EqualSpacePointRule;
                if (rule.EndPoint == null)
                    rule.SetEndPoint(m_endPoint.Entry);
            }
        }
        public void SetElevationValue(double val)
        {
            // The value is stored first, and the stored entry value is then applied as the active
            // elevation of the rule's target list. This step goes straight through CurrentRule and
            // does not use the validity check in TargetElement.
            m_elevation.Entry.Value = val;
            CurrentRule.TargetPointOrderedList.SetActiveElevation(m_elevation.Entry.Value);
        }

        public void SetRotationValue(double val)
        {
            // TargetElement is null unless the target list is in the Valid state, so points are
            // rotated only on a valid, non-empty list.
            m_rotation.Entry.Value = val;
            // Existing plan points are rotated straight away, and the rule is also given the
            // rotation entry.
            if (TargetElement != null &&  TargetElement.PointCount > 0)
            {
                foreach(PointEntity2dInPlan pt in TargetElement.PointEntities)
                {
                    pt.SetRotation(val);
                }
            }
            if (CurrentRule is EqualSpacePointAlongElementRule)
            {
                var rule = CurrentRule as EqualSpacePointAlongElementRule;
                rule.SetRotation(m_rotation.Entry);
            }
            else if (CurrentRule is EqualSpacePointRule)
            {
                var rule = CurrentRule as EqualSpacePointRule;
                rule.SetRotation(m_rotation.Entry);
            }
        }

        public void SetCardinalPointValue(bool val)
        {
            EqualSpacePointAlongElementRule rule = CurrentRule as EqualSpacePointAlongElementRule;
            // Calls SetCardinalPoint only when the rule has no cardinal point or its value
            // differs. For example, a rule already holding true and a request for true causes no
            // call.
            if (rule.CardinalPoint == null || rule.CardinalPoint.Value != val)
                rule.SetCardinalPoint(val);
        }
        #endregion

        #region intialize

        /// <summary>
        /// Create any of our internal entries that are still undefined
        /// </summary>
        private void InitializeNullEntries()
        {
            // Fills only holders that are still null, so values copied from a rule by SetEntries
            // are kept. m_numberOfPoints and m_referenceElement are not touched here.
            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_offsetPoint, this);

            // A between-points rule never sets the placement method in SetEntries. After
            // NullEntries it therefore falls back to BetweenPoints here.
            if (m_placementMethod == null)
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.BetweenPoints));
            if (m_spacing == null)
                m_spacing = new OptionEntryHolder<OptionEntry<EqualSpacePointAlongElementSpacingOption>>(new OptionEntry<EqualSpacePointAlongElementSpacingOption>(EqualSpacePointAlongElementSpacingOption.NumberOfPoints));
            if(m_startMethod == null)
                m_startMethod = new OptionEntryHolder<OptionEntry<StartMethod>>(new OptionEntry<StartMethod>(StartMethod.StartStop));
            if (m_interval == null)
                m_interval = new EntryHolder<DistanceEntry>(DistanceEntry.Create());
            if (m_startDistance == null)
                m_startDistance = new EntryHolder<DistanceAlongEntry>(DistanceAlongEntry.Create());
            if (m_endDistance == null)
                m_endDistance = new EntryHolder<DistanceAlongEntry>(DistanceAlongEntry.Create());
            if (m_offset == null)
                m_offset = new EntryHolder<OffsetEntry>(OffsetEntry.Create());
            if (m_elevation == null)
                m_elevation = new EntryHolder<SignedDistanceEntry>(SignedDistanceEntry.Create());
            if(m_elevationMode == null)
                m_elevationMode = new OptionEntryHolder<OptionEntry<ElevationMode>>(new OptionEntry<ElevationMode>(ElevationMode.None));
            if (m_rotationMode == null)
                m_rotationMode = new OptionEntryHolder<OptionEntry<RotationMode>>(new OptionEntry<RotationMode>(RotationMode.None));
            if (m_rotation == null)
                m_rotation = new EntryHolder<DirectionEntry>(DirectionEntry.Create());
            if(m_isCardinalPoint == null)
                m_isCardinalPoint = new BoolEntryHolder(new BoolEntry(false));
        }

        /// <summary>
        /// Clears every holder except the number of points and the reference element, so a
        /// following SetEntries cannot leave values from a previously loaded rule in place.
        /// </summary>
        private void NullEntries()
        {
            m_placementMethod = null;
            m_spacing = null;
            m_startMethod = null;
            m_startPoint = null;
            m_endPoint = null;
            m_offsetPoint = null;

            m_interval = null;
            m_startDistance = null;
            m_endDistance = null;
            m_offset = null;

            m_elevationMode = null;
            m_elevation = null;

            m_rotationMode = null;
            m_rotation = null;
            m_isCardinalPoint = null;
        }

        /// <summary>
        /// Marks the listed entries active; the placement method and the number of points are not
        /// included.
        /// </summary>
        private void InitEntries()
        {
            m_startPoint.IsPassive = false;
            m_endPoint.IsPassive = false;
            m_interval.IsPassive = false;
            m_startDistance.IsPassive = false;
            m_endDistance.IsPassive = false;
            m_offset.IsPassive = false;
            m_spacing.IsPassive = false;
            m_startMethod.IsPassive = false;
            m_elevationMode.IsPassive = false;
            m_elevation.IsPassive = false;
            m_rotationMode.IsPassive= false;    
            m_rotation.IsPassive= false;
            m_isCardinalPoint.IsPassive = false;
        }

        #endregion

        /// <summary>
        /// Set from the underlying rule, or construct anew with defaults.
        /// </summary>
        private bool SetEntries()
        {
            // Both casts are taken up front; exactly one can be non-null, and the matching branch
            // below uses it.
            var ruleBetweenPoints = CurrentRule as EqualSpacePointRule;
            var ruleAlongElement = CurrentRule as EqualSpacePointAlongElementRule;

            if (CurrentRule is EqualSpacePointRule)
            {
                // Number of points and, in the along-element branch, the cardinal point wrap the
                // rule's own entry objects, while points, distances, offset and rotation wrap
                // ShallowCopy results.
                if(CurrentRule.NumberOfPoints.Value != 0)
                    m_numberOfPoints = new IntegerEntryHolder(ruleBetweenPoints.NumberOfPoints);

                if (CurrentRule.StartPoint != null)
                    m_startPoint = PointEntryHolder.CreateFromShallowCopy(ruleBetweenPoints.StartPoint, this);


                if (CurrentRule.EndPoint != null)
                    m_endPoint = PointEntryHolder.CreateFromShallowCopy(ruleBetweenPoints.EndPoint, this);


                if (CurrentRule.Interval != null)
                    m_interval = new EntryHolder<DistanceEntry>((DistanceEntry) ruleBetweenPoints.Interval.ShallowCopy());



                if (CurrentRule.Offset  != null)
                    m_offset = new EntryHolder<OffsetEntry> ((OffsetEntry) ruleBetweenPoints.Offset.ShallowCopy());




                // The elevation and rotation modes are read without a null check, so the rule must
                // carry both.
                m_elevationMode = new OptionEntryHolder<OptionEntry<ElevationMode>>(new OptionEntry<ElevationMode>(ruleBetweenPoints.ElevationMode.Value));




                m_rotationMode = new OptionEntryHolder<OptionEntry<RotationMode>>(new OptionEntry<RotationMode>(ruleBetweenPoints.RotationMode.Value));


                if (CurrentRule.Rotation != null)                   
                    m_rotation = new EntryHolder<DirectionEntry> ((DirectionEntry) ruleBetweenPoints.Rotation.ShallowCopy());

                return true;

            }
            else if (CurrentRule is EqualSpacePointAlongElementRule)
            {

                if (CurrentRule.NumberOfPoints.Value != 0)
                    m_numberOfPoints = new IntegerEntryHolder(ruleAlongElement.NumberOfPoints);

                if (CurrentRule.StartPoint != null)
                     m_startPoint = PointEntryHolder.CreateFromShallowCopy(ruleAlongElement.StartPoint, this);


                if (CurrentRule.EndPoint != null)
                    m_endPoint = PointEntryHolder.CreateFromShallowCopy(ruleAlongElement.EndPoint, this);


                if (CurrentRule.Interval != null)
                   m_interval = new EntryHolder<DistanceEntry>((DistanceEntry) ruleAlongElement.Interval.ShallowCopy());



                if (CurrentRule.StartDistance != null)
                    m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry) ruleAlongElement.StartDistance.ShallowCopy());



                if (CurrentRule.EndDistance != null)
                    m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry) ruleAlongElement.EndDistance.ShallowCopy());



                m_spacing = new OptionEntryHolder<OptionEntry<EqualSpacePointAlongElementSpacingOption>>(
                    new OptionEntry<EqualSpacePointAlongElementSpacingOption>(ruleAlongElement.Spacing.Value));

                // The placement method is set only for along-element rules; the between-points
                // branch relies on the BetweenPoints default.
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.AlongElement));
                m_startMethod = new OptionEntryHolder<OptionEntry<StartMethod>>(new OptionEntry<StartMethod>(ruleAlongElement.StartMethod.Value));
                m_elevationMode = new OptionEntryHolder<OptionEntry<ElevationMode>>(new OptionEntry<ElevationMode>(ruleAlongElement.ElevationMode.Value));
                m_rotationMode = new OptionEntryHolder<OptionEntry<RotationMode>>(new OptionEntry<RotationMode>(ruleAlongElement.RotationMode.Value));


                if (CurrentRule.Offset != null)
                    m_offset = new EntryHolder<OffsetEntry> ((OffsetEntry) ruleAlongElement.Offset.ShallowCopy());



                if (CurrentRule.Rotation != null)
                       m_rotation = new EntryHolder<DirectionEntry>((DirectionEntry) ruleAlongElement.Rotation.ShallowCopy());


                if ((CurrentRule as EqualSpacePointAlongElementRule).CardinalPoint != null)
                    m_isCardinalPoint = new BoolEntryHolder((CurrentRule as EqualSpacePointAlongElementRule).CardinalPoint);

                return true;
            }
            // Returns false when CurrentRule is neither rule type, leaving every holder as it was;
            // callers then fill the defaults.
            return false;
        }
        /// <summary>
        /// Set all per Authoring Widget Specs for Passive state of Entries for one Equal Spacing along Element uses
        /// </summary>
        private void SetPassiveEntries()
        {
            // Without a valid target list, the passive flags keep whatever values they already
            // had.
            if (TargetElement == null )
                return;

            // Every placement-related entry is made passive first, and the switch then
            // re-activates the ones the chosen method uses. For example, AlongElement leaves the
            // start and end points passive but activates the offset, interval and both distances.
            if (m_startPoint != null)
                m_startPoint.IsPassive = true;
            if(m_endPoint != null)
                m_endPoint.IsPassive = true;
            if(m_interval != null)
                m_interval.IsPassive = true;
            if(m_startDistance != null)
                m_startDistance.IsPassive = true;
            if(m_endDistance != null)
                m_endDistance.IsPassive = true;
            if(m_offset != null)
                m_offset.IsPassive = true;

            switch (m_placementMethod.Entry.Value)
            {
                case PlacementMethod.BetweenPoints:
                    m_startPoint.IsPassive = false;
                    m_endPoint.IsPassive = false;
                    break;
                case PlacementMethod.AlongElement:
                    m_offset.IsPassive = false;
                    m_interval.IsPassive = false;
                    m_startDistance.IsPassive = false;
                    m_endDistance.IsPassive = false;
                    break;
            }
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Target element is our PointOrderedList
        /// </summary>
        public PointOrderedList TargetElement
        {
            get
            {
                // Returns null when there is no rule, no target list, or a list that is not in the
                // Valid state. SetRotationValue and SetPassiveEntries depend on this check.
                if (CurrentRule == null || CurrentRule.TargetPointOrderedList == null ||
                    CurrentRule.TargetPointOrderedList.State != State.Valid)
                    return null;
                return CurrentRule.TargetPointOrderedList;
            }
        }

        #region UpdateEntries() Override

        protected override void UpdateEntries()
        {
            try
            {
                // The order matters: clearing first and copying second ensures holders reflect
                // only the current rule. The finally block restores defaults even if copying
                // throws, and passive states are set last so they apply to the rebuilt holders.
                NullEntries();
                SetEntries(); // CurrentRule
            }
            finally
            {
                InitializeNullEntries(); // This contoller
            }

            SetPassiveEntries();
        }

        #endregion

        private void UpdatePassiveEntries()
        {
            if (TargetElement == null) return;


        }

        /// <summary>
        /// Returns the space passed to Install, or null if Install has not run.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
