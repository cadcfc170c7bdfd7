using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Adds the point-selection and profile-adjustment options to the range-offset rule.
    /// </summary>
    public abstract class BaseProfileByPointsRangeOffsetRule : BaseProfileByRangeOffsetRule
    {
        /// <summary>
        /// Defaults used by the parameterless constructor; the full constructor overwrites both
        /// with its arguments, which may be null.
        /// </summary>
        private OptionEntry<PointSelectionOption> m_pointSelection = new OptionEntry<PointSelectionOption>(PointSelectionOption.CurveVertex);

        private OptionEntry<ProfileAdjustment> m_profileAdjustment = new OptionEntry<ProfileAdjustment>(ProfileAdjustment.None);

        /// <summary>
        /// Constructor for IPersist.CreateObject()
        /// </summary>
        internal BaseProfileByPointsRangeOffsetRule()
        {
        }

        /// <summary>
        /// Construct a new rule that evaluates to a project of a referenced linear entity either along a horizontal plane, or along a plane inclined by following the given vertical profile.<br />
        /// This rule will convert the radii and spirals to LinearPointCollection geometry to project the linear geometry
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity"></param>
        /// <param name="pointSelection"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="deltaz">The delta height of the projected element from the referenced entity</param>
        /// <param name="distanceDefinition">An option for define start and end distance for this rule. This option is not for vertical rule because the crossfall rule has the start and end crossfall values</param>
        public BaseProfileByPointsRangeOffsetRule(CivilModel civilModel, LinearEntity2d referenceLinearEntity, OptionEntry<PointSelectionOption> pointSelection, OptionEntry<ProfileAdjustment> profileAdjustment, DeltaZEntry deltaz, DistanceDefinition distanceDefinition)
            : base(civilModel, referenceLinearEntity, deltaz, distanceDefinition)
        {
            // The option objects are stored by reference, so later changes made through the
            // caller's entries show up in this rule.
            m_pointSelection = pointSelection;
            m_profileAdjustment = profileAdjustment;
        }

        public OptionEntry<ProfileAdjustment> ProfileAdjustmentOption
        {
            get
            {
                return m_profileAdjustment;
            }
            set
            {
                m_profileAdjustment = value;
            }
        }

        public OptionEntry<PointSelectionOption> ElementPointSelectionOption
        {
            get
            {
                return m_pointSelection;
            }
            set
            {
                m_pointSelection = value;
            }
        }
    }
}
