/*
 * Declares three lightweight EC class descriptions that add no properties of their own. Two are
 * distance-parameter rules derived from the DistanceParameterRule description, and one is a
 * direction-parameter rule derived from the DirectionParameterRule description. Each description
 * is built on the first read of its Class property and then cached in its own static field. Each
 * passes a static Create method as the factory for new instances, and any properties it exposes
 * come from its parent.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.GeometryNET;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Internal cif schema element that stores information about DistanceParameterToPointElement2dLinearEntity2dPositionRule.
    /// </summary>
    public class ECDistanceParameterToPointElement2dLinearEntity2dPositionRuleBinder
    {
        private const string CLASS_DistanceParameterToPointElement2dLinearEntity2dPositionRule = "DistanceParameterToPointElement2dLinearEntity2dPositionRule";

        /// <summary>
        /// Cached description; null until Class is first read.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECDistanceParameterToPointElement2dLinearEntity2dPositionRuleBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // No properties are added, so this description holds only the class name, the link
                // to its parent and the factory method.
                if (null == m_class)
                    m_class = ModelLightweightClass.Create<DistanceParameterToPointElement2dLinearEntity2dPositionRule>(CLASS_DistanceParameterToPointElement2dLinearEntity2dPositionRule, ECDistanceParameterRuleBinder.Class, DistanceParameterToPointElement2dLinearEntity2dPositionRule.Create);

                return m_class;
            }
        }
    }

    /// <summary>
    /// Internal cif schema element that stores information about DistanceParameterToPointElement2dLinearEntity2dOffsetRule.
    /// </summary>
    public class ECDistanceParameterToPointElement2dLinearEntity2dOffsetRuleBinder
    {
        /// <summary>
        /// EC class name for the offset variant, registered exactly as written.
        /// </summary>
        private const string CLASS_DistanceParameterToPointElement2dLinearEntity2dOffsetRule = "DistanceParameterToPointElement2dLinearEntity2dOffsetRule";

        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECDistanceParameterToPointElement2dLinearEntity2dOffsetRuleBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Same pattern as the position rule: the offset rule also uses
                // ECDistanceParameterRuleBinder.Class as its parent, and its own Create method as
                // the factory.
                if (null == m_class)
                    m_class = ModelLightweightClass.Create<DistanceParameterToPointElement2dLinearEntity2dOffsetRule>(CLASS_DistanceParameterToPointElement2dLinearEntity2dOffsetRule, ECDistanceParameterRuleBinder.Class, DistanceParameterToPointElement2dLinearEntity2dOffsetRule.Create);

                return m_class;
            }
        }
    }

    /// <summary>
    /// Internal cif schema element that stores information about DirectionParameterFromLinearEntity2dRule.
    /// </summary>
    public class ECDirectionParameterFromLinearEntity2dRuleBinder
    {
        private const string CLASS_DirectionParameterFromLinearEntity2dRule = "DirectionParameterFromLinearEntity2dRule";

        /// <summary>
        /// Cached description for the direction rule, filled on first read of Class.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECDirectionParameterFromLinearEntity2dRuleBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // The direction rule derives from ECDirectionParameterRuleBinder.Class instead,
                // with DirectionParameterFromLinearEntity2dRule.Create as its factory.
                if (null == m_class)
                    m_class = ModelLightweightClass.Create<DirectionParameterFromLinearEntity2dRule>(CLASS_DirectionParameterFromLinearEntity2dRule, ECDirectionParameterRuleBinder.Class, DirectionParameterFromLinearEntity2dRule.Create);

                return m_class;
            }
        }
    }
}
