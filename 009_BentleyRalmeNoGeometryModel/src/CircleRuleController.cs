/*
 * Keeps editable holders for a circle's center point, through point and radius, and turns them
 * into a circle sub-rule wrapped in a PlaceCircleRule. The radius holder's passive flag chooses
 * between a center-and-radius sub-rule and a center-and-through-point sub-rule. Editing the radius
 * or through point switches the sub-rule to the other kind when needed and then refreshes the
 * holders. Holders that do not drive the current sub-rule are marked passive and mirror the built
 * arc's radius, center and midpoint. Entries are read from the rule first, then missing holders
 * get defaults, then passivity is set, in that order.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Extension controller for PlaceCircleRule
    /// </summary>
    public class CircleRuleController : GeometricRuleController<PlaceCircleRule>
    {
        // entries
        private PointEntryHolder m_thruPoint;
        /// <summary>
        /// Used by both sub-rule kinds, so it is always un-passived in SetPassiveEntries.
        /// </summary>
        private PointEntryHolder m_centerPoint;
        /// <summary>
        /// Not created lazily like the point holders; InitializeNullEntries gives it a 0.0 default
        /// so that later code can dereference it.
        /// </summary>
        private EntryHolder<RadiusEntry> m_radius;

        /// <summary>
        /// Only set by Install; UpdateRule passes it to a new PlaceCircleRule.
        /// </summary>
        private ILinearEntity2dFactory m_factory;

        // GeometricSpace of the new entity to be created.
        private TwoDSpace m_geometricSpace;
        // active rule state detection
        private object m_subRule;

        /// <summary>
        /// Ctor creates a new circle rule. 
        /// The target geometricSpace can be changed later on by calling Install.
        /// </summary>
        public CircleRuleController()
        {
            // No rule exists yet, so only the radius default is created; the point holders are
            // made lazily by their getters.
            InitializeNullEntries();
        }

        /// <summary>
        /// Constructor to replicate a circle rule based on an existing entity. The rule will be cloned and 
        /// and associated with a new target separate from the initial one.
        /// </summary>
        /// <param name="objectSpace">target ObjectSpace</param>
        /// <param name="rule">target rule to clone</param>
        public CircleRuleController(IObjectTracker objectSpace, PlaceCircleRule rule)
            : base(objectSpace, rule)
        {
            // The finally block makes sure the default holders exist even if reading entries from
            // the rule throws.
            try
            {
                m_geometricSpace = rule.TargetTwoDSpace;
                // Copies the sub-rule's own entries into the holders and records which sub-rule
                // they came from.
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            // Runs last, because it needs the holders that InitializeNullEntries guarantees.
            SetPassiveEntries();
        }

        /// <summary>
        /// Connects internal rule to GeometricSpace
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="civilModel"></param>
        /// <param name="twoDSpace"></param>
        /// <param name="factory"></param>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, TwoDSpace twoDSpace, ILinearEntity2dFactory factory)
        {
            // Both fields are stored before InstallInternal, since UpdateRule reads the geometric
            // space and the factory.
            m_geometricSpace = twoDSpace;
            m_factory = factory;
            InstallInternal(objectSpace, civilModel);
        }

        /// <summary>
        /// The corresponding object holder for the through point of the circle
        /// </summary>
        public PointEntryHolder ThruPoint
        {
            get
            {
                // Creates the holder on first access, so a caller always receives a non-null
                // holder.
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
                return m_thruPoint;
            }
        }

        /// <summary>
        /// The corresponding object holder for center point of the circle
        /// </summary>
        public PointEntryHolder CenterPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_centerPoint, this);
                return m_centerPoint;
            }
        }

        /// <summary>
        /// The corresponding object holder for radius of the circle
        /// </summary>
        public EntryHolder<RadiusEntry> Radius
        {
            get
            {
                return m_radius;
            }
        }

        /// <summary>
        /// Null when no rule is attached yet; unlike TargetArc, it does not check the entity's
        /// state or geometry type.
        /// </summary>
        private LinearEntity2d TargetArcEntity
        {
            get
            {
                if (CurrentRule == null)
                {
                    return null;
                }
                return this.CurrentRule.TargetLinearEntity;
            }
        }

        /// <summary>
        /// Yields an arc only when a rule exists, its target entity exists and is Valid, and its
        /// geometry is a CircularArc; otherwise it is null.
        /// </summary>
        private CircularArc TargetArc
        {
            get
            {
                if (CurrentRule == null)
                {
                    return null;
                }
                LinearEntity2d linear = CurrentRule.TargetLinearEntity;
                if (linear == null)
                {
                    return null;
                }
                if (linear.State != State.Valid)
                {
                    return null;
                }
                return linear.BaseGeometry as CircularArc;
            }
        }

        /// <summary>
        /// Update the rule based on outside changes (ie: delegate ctrl)
        /// </summary>
        public override void UpdateRule()
        {
            // Starts from the existing sub-rule so it can be reused when it already has the wanted
            // kind.
            CircleRule rule = CurrentRule != null ? CurrentRule.CircleRule : null;

            IPointEntity2dFactory pointEntity =
                m_geometricSpace.GetPointEntity2dFactory();

            // An active (non-passive) radius means the user is driving the radius, so the
            // center-and-radius kind is chosen; otherwise the through point drives the circle.
            if (!m_radius.IsPassive)
            {
                // test if current rule is the possessed target
                rule = rule as CircleByCenterRadiusRule;

                if (rule == null)
                {
                    rule = new CircleByCenterRadiusRule(CivilModel, m_centerPoint.Entry,
                                                         m_radius.Entry,
                                                         pointEntity);
                }
            }
            else
            {


                // test if current rule is the possessed target
                rule = rule as CircleByCenterThroughPointRule;


                if (rule == null)
                {
                    rule = new CircleByCenterThroughPointRule(CivilModel, m_centerPoint.Entry,
                                                         m_thruPoint.Entry,
                                                         pointEntity);
                }
            }
            // First call: the wrapping rule is created around the chosen sub-rule, and no
            // replacement is needed.
            if (CurrentRule == null)
            {
                CurrentRule = new PlaceCircleRule(CivilModel, rule, m_factory);
                return;
            }
            // Replaces the sub-rule only when a new one was built, which avoids swapping reference
            // entities needlessly.
            if (rule != CurrentRule.CircleRule)
            {
                CurrentRule.SetCircleRule(rule);
            }

        }

        private void InitializeNullEntries()
        {
            // Only fills in missing holders; existing holders and their values are left as they
            // are.
            if (m_radius == null)
            {
                m_radius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }
            LinearEntity2d linear = TargetArcEntity;
            if (linear != null)
            {
                // If the target is not a CircularArc, both point holders default to the origin,
                // because pt stays zero.
                DPoint3d pt = DPoint3d.Zero;
                CircularArc circ = linear.BaseGeometry as CircularArc;
                if (circ != null)
                {
                    pt = circ.CenterPoint;
                }
                PointEntryHolder.CreateIfUndefined(ref m_centerPoint, pt, this);
                if (circ != null)
                {
                    // Half the arc length with zero offset gives the arc's midpoint. For example,
                    // a full circle of radius 10 has a length of about 62.83, so the point lies
                    // about 31.42 along it, opposite the start.
                    pt = circ.GetPointAtDistanceOffset(circ.Length / 2.0, 0).Coordinates;
                }
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, pt, this);
            }


        }

        private void NullEntries()
        {
            m_radius = null;
            m_centerPoint = null;
            m_thruPoint = null;
        }

        private void SetEntries()
        {
            // Remembered so that UpdateEntries can detect when the rule's sub-rule has changed.
            m_subRule = this.CurrentRule.CircleRule;
            CircleByCenterRadiusRule centRad = CurrentRule.CircleRule as CircleByCenterRadiusRule;
            // Only the holders that belong to the sub-rule's kind are filled; the rest stay as
            // they were, for InitializeNullEntries to default.
            if (centRad != null)
            {
                m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)centRad.Radius.ShallowCopy());
                m_centerPoint = PointEntryHolder.CreateFromShallowCopy(centRad.CenterPoint, this);

            }
            else
            {
                CircleByCenterThroughPointRule centThru = CurrentRule.CircleRule as CircleByCenterThroughPointRule;
                if (centThru != null)
                {
                    m_centerPoint = PointEntryHolder.CreateFromShallowCopy(centThru.CenterPoint, this);
                    m_thruPoint = PointEntryHolder.CreateFromShallowCopy(centThru.ThruPoint, this);
                }

            }

        }

        private void SetPassiveEntries()
        {
            // Without a valid arc there are no values to mirror, so passivity is left unchanged.
            if (this.TargetArc == null)
            {
                return;
            }
            // Everything is marked passive first, and then the holders that drive the current
            // sub-rule kind are re-enabled below.
            m_radius.IsPassive = true;
            if (m_centerPoint != null)
            {
                m_centerPoint.IsPassive = true;
            }
            if (m_thruPoint != null)
            {
                m_thruPoint.IsPassive = true;
            }
            // These dereferences rely on InitializeNullEntries having created the center holder,
            // which it does whenever a target entity exists.
            if (CurrentRule.CircleRule as CircleByCenterRadiusRule != null)
            {
                m_centerPoint.IsPassive = false;
                m_radius.IsPassive = false;
            }
            if (CurrentRule.CircleRule as CircleByCenterThroughPointRule != null)
            {
                m_centerPoint.IsPassive = false;
                m_thruPoint.IsPassive = false;
            }
            // Copies arc values into whichever holders remained passive.
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Called while radius is being edited
        /// </summary>
        /// <param name="val"></param>
        public void SetRadiusValue(RadiusEntry val)
        {
            CircleRule newRule = null;

            IPointEntity2dFactory entity3ppf =
                m_geometricSpace.GetPointEntity2dFactory();

            // Switches only from the through-point kind, and only when a through point has been
            // placed.
            if (CurrentRule.CircleRule as CircleByCenterThroughPointRule != null &&
                m_thruPoint.Entry.PointElement != null)
            {
                // Uses the radius holder's own entry rather than the argument.
                newRule = new CircleByCenterRadiusRule(CurrentRule.CircleRule.CivilModel,
                                                        m_centerPoint.Entry,
                                                        m_radius.Entry,
                                                        entity3ppf);
                CurrentRule.SetCircleRule(newRule);
            }
            // Holders are refreshed only when the sub-rule was swapped.
            if (newRule != null)
            {
                InitializeNullEntries();
                SetPassiveEntries();
            }
        }

        /// <summary>
        /// Called while the through point is being edited
        /// </summary>
        public void SetThruPoint()
        {
            CircleRule newRule = null;

            IPointEntity2dFactory entity3ppf =
                m_geometricSpace.GetPointEntity2dFactory();

            // Mirror of SetRadiusValue: switches from the center-and-radius kind to the
            // through-point kind once a through point exists.
            if (CurrentRule.CircleRule as CircleByCenterRadiusRule != null &&
                m_thruPoint.Entry.PointElement != null)
            {
                newRule = new CircleByCenterThroughPointRule(CurrentRule.CircleRule.CivilModel,
                                                        m_centerPoint.Entry,
                                                        m_thruPoint.Entry,
                                                        entity3ppf);
                CurrentRule.SetCircleRule(newRule);
            }
            if (newRule != null)
            {
                InitializeNullEntries();
                SetPassiveEntries();
            }
        }

        /// <summary>
        /// Called while center point is being edited
        /// </summary>
        public void SetCenterPoint()
        {
            // The center drives both kinds, so no switch is needed; only defaults and passive
            // values are refreshed.
            InitializeNullEntries();
            SetPassiveEntries();
        }


        /// <summary>
        /// Called by base class when rule has been updated
        /// </summary>
        protected override void UpdateEntries()
        {
            // Null when the controller was built without an existing rule, because only SetEntries
            // records a sub-rule.
            if (m_subRule == null)
                return;

            // Nothing to resync when the rule still holds the sub-rule that the holders were read
            // from.
            if (CurrentRule.CircleRule == m_subRule)
                return;

            // Same read, default and passivity sequence as the cloning constructor.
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

        private void UpdatePassiveEntries()
        {
            CircularArc arc = TargetArc;
            if (arc != null)
            {
                if (m_radius != null && m_radius.IsPassive)
                {
                    // Passive holders follow the built geometry, so they show its current radius.
                    m_radius.Entry.Value = arc.Radius;
                }
                if (m_centerPoint != null && m_centerPoint.IsPassive)
                {
                    m_centerPoint.Entry.Value = arc.CenterPoint;
                }
                if (m_thruPoint != null && m_thruPoint.IsPassive)
                {
                    // Moves the existing point element to the arc's midpoint rather than replacing
                    // the entry.
                    m_thruPoint.Entry.PointElement.Coordinates =
                        arc.GetPointAtDistanceOffset(arc.Length / 2.0, 0).Coordinates;
                }
            }
        }

        /// <summary>
        /// Returns the 2D Space associated with this rule
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                // Set only by Install or by the cloning constructor; it is null after the default
                // constructor until Install runs.
                return m_geometricSpace;
            }
        }
    }
}
