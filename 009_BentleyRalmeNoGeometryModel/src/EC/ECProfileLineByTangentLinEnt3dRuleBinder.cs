/*
 * Registers the lightweight EC class named ProfileLineByTangentLinEnt3dRule. It derives from the
 * class held by ECBaseProfileEntityRuleBinder and uses a factory that calls
 * ProfileLineByTangentLinEnt3dRule.Create. No properties are added here, so every exposed property
 * comes from that parent.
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

    public class ECProfileLineByTangentLinEnt3dRuleBinder
        {
        #region constants
        private const string CLASS_ProfileLineByTangentLinEnt3dRule = "ProfileLineByTangentLinEnt3dRule";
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
                    m_class = ModelLightweightClass.Create(CLASS_ProfileLineByTangentLinEnt3dRule, ECBaseProfileEntityRuleBinder.Class, () => { return ProfileLineByTangentLinEnt3dRule.Create(); });
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
