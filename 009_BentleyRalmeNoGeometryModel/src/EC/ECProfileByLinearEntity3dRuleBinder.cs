/*
 * Registers the lightweight EC class named ProfileByLinearEntity3dRule. It derives from the class
 * held by ECBaseProfileEntityRuleBinder and uses a factory that calls
 * ProfileByLinearEntity3dRule.Create. It adds no properties of its own, so every property it
 * exposes comes from that parent class.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;


namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public static class ECProfileByLinearEntity3dRuleBinder
        {
        #region constants
        private const string CLASS_ProfileByLinearEntity3dRule = "ProfileByLinearEntity3dRule";

        #endregion


        #region Binder Properties
        /// <summary>
        /// Cached class, null until the first read of Class creates it; later reads return the same
        /// instance.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create(CLASS_ProfileByLinearEntity3dRule, ECBaseProfileEntityRuleBinder.Class, () => { return ProfileByLinearEntity3dRule.Create(); });
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
