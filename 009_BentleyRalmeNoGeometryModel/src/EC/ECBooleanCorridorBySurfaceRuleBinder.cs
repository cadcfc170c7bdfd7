/*
 * Builds the concrete lightweight class for BooleanCorridorBySurfaceRule on first read and caches
 * it, with the abstract BooleanBySurfaceRule class from ECBooleanBySurfaceRuleBinder as its base.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting.Dgn;
using Bentley.RalmeNo.Formatting;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    class ECBooleanCorridorBySurfaceRuleBinder
    {
        private const string CLASS_BooleanCorridorBySurfaceRule = "BooleanCorridorBySurfaceRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Passes the factory BooleanCorridorBySurfaceRule.Create. The abstract base
                    // registration made through CreateAbstract does not supply one.
                    m_class = ModelLightweightClass.Create<BooleanCorridorBySurfaceRule>(CLASS_BooleanCorridorBySurfaceRule, ECBooleanBySurfaceRuleBinder.Class, BooleanCorridorBySurfaceRule.Create);
                }
                return m_class;
            }
        }

    }
}
