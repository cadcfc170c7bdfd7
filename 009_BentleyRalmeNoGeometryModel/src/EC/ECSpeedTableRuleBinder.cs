/*
 * Builds the lightweight class for SpeedTableRule on first read and caches it. Its base is the
 * constrained-point-owner rule class and its factory is SpeedTableRule.Create. The getter adds no
 * properties or relationship delegates.
 */
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Formatting.Dgn;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    class ECSpeedTableRuleBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_SpeedTableRule = "SpeedTableRule";
        /// <summary>
        /// The constructor is private, so the binder is reached only through its static Class
        /// property.
        /// </summary>
        private ECSpeedTableRuleBinder() { }

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<SpeedTableRule>(CLASS_SpeedTableRule, ECBaseConstrainedPointOwnerRuleBinder.Class, SpeedTableRule.Create);
                }
                return m_class;
            }
        }
    }
}
