/*
 * Registers the lightweight EC class named ProfilePointByPointProjectionRule. It derives from the
 * class held by ECBasePnt2dHorizontalRuleBinder and uses ProfilePointByPointProjectionRule.Create
 * as its factory. On creation the class is passed to
 * ECHelpers.SetRuleShouldBePersistedInMasterModel, and no properties are added.
 */
namespace Bentley.RalmeNo.GeometryModel.EC
    {
    using Bentley.RalmeNo.Formatting;
    using Bentley.RalmeNo.Geometry;
    using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
    using Bentley.RalmeNo.Objects;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Lightweight;
    using Bentley.ECObjects.Schema;

    public class ECProfilePointByPointProjectionRuleBinder
        {
        #region constants
        private const string CLASS_ProfilePointbyIntersectionRule = "ProfilePointByPointProjectionRule";
        #endregion

        #region Binder Properties
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Exposed as LightweightClass although the cached field is a ModelLightweightClass. The
        /// first read creates and configures the class, and later reads return the cached instance.
        /// </summary>
        public static LightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create(CLASS_ProfilePointbyIntersectionRule, ECBasePnt2dHorizontalRuleBinder.Class, () => { return ProfilePointByPointProjectionRule.Create(); });
                    ECHelpers.SetRuleShouldBePersistedInMasterModel(m_class);
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
