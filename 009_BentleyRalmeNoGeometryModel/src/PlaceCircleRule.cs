using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using BLogging = Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The circle rule object.
    /// Use the <see cref="PlaceCircleRule(CivilModel, CircleRule, ILinearEntity2dFactory)"/> 
    /// constructor to create a new rule and the associated entity.
    /// Use the <see cref="PlaceCircleRule(CivilModel, CircleRule, LinearEntity2d)"/> 
    /// constructor to create a rule from the existing circle.
    /// </summary>
    public class PlaceCircleRule : BaseLinElemHorizontalRule
    {
        #region fields

        private BLogging.ILogger m_logger;
        private Bentley.RalmeNo.Objects.IObjectHolder m_placeCircleRuleHolder = new Bentley.RalmeNo.Objects.ObjectHolder();

        #endregion

        #region constructors

        /// <summary>
        /// Default constructor
        /// </summary>
        protected PlaceCircleRule()
        {
        }

        /// <summary>
        /// Create method to be used by non-reflection constructors.
        /// </summary>
        /// <returns></returns>
        internal static PlaceCircleRule Create()
        {
            return new PlaceCircleRule();
        }

        /// <summary>
        /// Constructor using a rule to evaluate the curve by a new line equivalent.
        /// Chaining back: CircleRule (Rule) -> PlaceCurveRule (Rule) -> Circle (GeometryEntity)
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="circleRule"></param>
        /// <param name="factory"></param>
        public PlaceCircleRule(CivilModel civilModel, CircleRule circleRule, ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            // Chaining
            this.CircleRuleHolder.ObjectReference = circleRule;
            // The center and radius entities of the inner rule are registered as mandatory
            // references under their own tags, so SetCircleRule can later swap them by tag.
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleCenter, circleRule.TargetCenterPoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleRadius, circleRule.TargetRadius);
            // Target
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Constructor using an existing Circle.
        /// </summary>
        /// <param name="civilModel">current civil model</param>
        /// <param name="targetEl">Target Element</param>
        /// <param name="circleRule">A new rule.</param>
        public PlaceCircleRule(CivilModel civilModel, CircleRule circleRule, LinearEntity2d targetEl)
            : base(civilModel)
        {
            // Chaining

            this.CircleRuleHolder.ObjectReference = circleRule;
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleCenter, circleRule.TargetCenterPoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleRadius, circleRule.TargetRadius);

            // create the underlying target (what really gets drawn)
            SetTargetEntity(targetEl, false);
            // The existing target is adopted first and only then recomputed from the inner rule,
            // so the drawn circle follows the current center and radius.
            this.UpdateGeometry();
        }

        #endregion

        #region properties

        /// <summary>
        /// Gets the inner rule behind the rule that implements circle (place circle rule)
        /// </summary>
        public CircleRule CircleRule
        {
            get
            {
                // Yields null when the holder is empty or holds some other type; CheckIntegrity
                // reports that case.
                return this.m_placeCircleRuleHolder.ObjectReference as CircleRule;
            }
        }

        /// <summary>
        /// The underlying storage object.
        /// </summary>
        internal IObjectHolder CircleRuleHolder
        {
            get { return this.m_placeCircleRuleHolder; }
            set { this.m_placeCircleRuleHolder = value; }
        }

        /// <summary>
        /// Sets the underlying rule associated with this construct rule by reference entity replacement.
        /// </summary>
        /// <param name="circleRule"><see cref="CircleRule">CircleRule</see> to place circle.</param>
        public void SetCircleRule(CircleRule circleRule)
        {
            // The cast throws if the holder holds some other type, and the old rule must not be
            // null, since its entities are read to find the references to replace.
            CircleRule oldRule = (CircleRule)CircleRuleHolder.ObjectReference;
            CircleRuleHolder.ObjectReference = circleRule;
            // The holder is switched before the references, so both tags move from the old rule's
            // entities to the new rule's entities.
            ReplaceReferenceEntity((uint)ReferenceTag.CircleCenter, oldRule.TargetCenterPoint, circleRule.TargetCenterPoint);
            ReplaceReferenceEntity((uint)ReferenceTag.CircleRadius, oldRule.TargetRadius, circleRule.TargetRadius);
        }

        private BLogging.ILogger Log
        {
            get
            {
                if (this.m_logger == null)
                {
                    // Created on first use and cached, so a rule that never logs never builds a
                    // logger.
                    this.m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                }

                return this.m_logger;
            }
        }

        #endregion

        #region methods
        /// <summary>
        /// Callback to verify for integrity at the object level.
        /// Called by the Civil Model CheckIntegrity methods.
        /// </summary>
        /// <param name="report"></param>
        protected override void CheckIntegrity(Bentley.RalmeNo.Objects.ModelIntegrityReport report)
        {
            if (this.CircleRule == null)
            {
                report.AddLog(true, this, " : Missing CircleRule." );
            }
        }

        /// <summary>
        /// Wraps the base call so it can be reached from inside the iterator below.
        /// </summary>
        private IEnumerable<GeometricEntity> GetBaseReferencedGeometricEntities()
        {
            return base.GetReferencedGeometricEntities();
        }

        /// <summary>
        /// Returns the list of geometric entities on which this PlaceCurveRule depends.
        /// </summary>
        /// <returns>the list of referenced GeometricEntity implementation object.</returns>
        protected override IEnumerable<GeometricEntity> GetReferencedGeometricEntities()
        {
            // First add all the referenced entities of the entity rule object itself by asking the object.
            foreach (Bentley.RalmeNo.Model.Entity entity in this.CircleRule.ReferencedEntities)
            {
                GeometricEntity geo = entity as GeometricEntity;
                if (geo != null)
                {
                    yield return geo;
                }
            }
            foreach (GeometricEntity geo in this.GetBaseReferencedGeometricEntities())
            {
                yield return geo;
            }
        }

        /// <summary>
        /// ConstructTarget callback called by the PlaceCurveRuleExec during update flow.
        /// </summary>
        /// <returns>The line to draw or NULL if not constructible.</returns>
        protected override LinearElement ConstructTarget()
        {
            // A null result tells the update flow the circle cannot be built from the current
            // inputs.
            if (!CircleRule.IsValid)
            {
                return null;
            }
            double boundaryRadius = CircleRule.TargetRadius.Distance;
            // A zero radius would give a degenerate circle, so it is treated as not constructible;
            // only an exact zero is caught here.
            if (boundaryRadius == 0)
            {
                return null;
            }

            return Circle.Create1(CircleRule.TargetCenterPoint.Coordinates, boundaryRadius);
        }

        // Business Model tags - used for searching the graph components milestones
        private enum ReferenceTag
        {
            /// <summary>
            /// The tag values are the keys used to add and replace the mandatory references, so
            /// changing them would break lookups of existing rules.
            /// </summary>
            CircleCenter = 0x00000002,
            CircleRadius = 0x00000001,
        };
        #endregion
    }
}
