/*
 * Registers the lightweight EC class named ProfileLineByConstantElevationRule. It derives from the
 * class held by ECProfileLineRuleBinder and uses a factory that calls
 * ProfileLineByConstantElevationRule.Create. No properties are added here, so every exposed
 * property comes from that parent.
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

    public class ECProfileLineByConstantElevationRuleBinder
        {
        #region constants
        private const string CLASS_ProfileLineByConstantElevationRule = "ProfileLineByConstantElevationRule";
        #endregion

        #region Binder Properties
        /// <summary>
        /// Null until the first read of Class, which creates the class and caches it for later
        /// reads.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create(CLASS_ProfileLineByConstantElevationRule, ECProfileLineRuleBinder.Class, () => { return ProfileLineByConstantElevationRule.Create(); });
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
