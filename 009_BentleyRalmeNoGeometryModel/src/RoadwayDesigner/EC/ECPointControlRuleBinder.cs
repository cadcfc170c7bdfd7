/*
 * Supplies the EC lightweight class for point control rules, built on the first read of Class and
 * cached in m_class. It adds no properties or delegates beyond what the base corridor element rule
 * class provides.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XML;

using Bentley.DgnPlatformNET;
using Bentley.TerrainModelNET;

using Bentley.Exceptions;
using Bentley.RalmeNo;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
    public class ECPointControlRuleBinder
    {
        #region Private Constants
        private const string CLASS_PointControlRule = "PointControlRule";
        #endregion

        /// <summary>
        /// The ECSchema class
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// The lightweight class describing point control rules, created on first use.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Reading ECBaseCorridorElementRuleBinder.Class here builds that class first
                    // if needed; PointControlRule.Create is the instance factory.
                    m_class = ModelLightweightClass.Create(CLASS_PointControlRule, ECBaseCorridorElementRuleBinder.Class, true, PointControlRule.Create);
                }

                return m_class;

            }
        }
    }
}
