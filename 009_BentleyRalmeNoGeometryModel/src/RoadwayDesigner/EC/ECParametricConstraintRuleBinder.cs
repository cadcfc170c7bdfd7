/*
 * Supplies the EC lightweight class for parametric constraint rules, built on the first read of
 * Class and cached in m_class for later reads. It adds no properties or delegates of its own
 * beyond what the base corridor element rule class provides.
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
    public class ECParametricConstraintRuleBinder
    {
        #region Private Constants
        private const string CLASS_ParametricConstraintRule = "ParametricConstraintRule";
        #endregion

        /// <summary>
        /// The ECSchema class
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// The lightweight class describing parametric constraint rules, created on first use.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Reading ECBaseCorridorElementRuleBinder.Class here builds that class first
                    // if needed; ParametricConstraintRule.Create is the instance factory.
                    m_class = ModelLightweightClass.Create(CLASS_ParametricConstraintRule, ECBaseCorridorElementRuleBinder.Class, true, ParametricConstraintRule.Create);
                }

                return m_class;

            }
        }
    }
}
