/*
 * Registers the OffsetParameterByLinearEntity2dRule schema class under the offset parameter rule
 * class, with OffsetParameterByLinearEntity2dRule.Create as its factory and no delegates of its
 * own.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Supplies EC binding, discovery and persistence capabilities for the <see cref="OffsetParameterByLinearEntity2dRule"/> class.
    /// </summary>
    public class ECOffsetParameterByLinearEntity2dRuleBinder
        {
        #region STATIC

        private const string CLASS_OffsetParameterToLinearEntity2dOffsetRule = "OffsetParameterByLinearEntity2dRule"; // EC Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is built only on the first read and then reused. It adds no delegates
                // beyond those its parent class supplies.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<OffsetParameterByLinearEntity2dRule>(CLASS_OffsetParameterToLinearEntity2dOffsetRule, ECOffsetParameterRuleBinder.Class, OffsetParameterByLinearEntity2dRule.Create);
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
