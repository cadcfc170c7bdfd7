/*
 * Defines the abstract lightweight EC class BasePnt2dHorizontalRule on top of the class from
 * ECBaseEntity2dRuleBinder, with one boolean property, ReverseStatus, stored on
 * BasePointEntity2dRule objects. The Class getter builds the class once and caches it. Every read
 * or write of the property goes through GetBooleanDelegate or SetBooleanDelegate, which use the
 * PropertyIndex stored as property data to pick the member.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// ECBinder base class of Pnt2dHorizontalRule.
    /// </summary>
    public class ECBasePnt2dHorizontalRuleBinder
    {
        #region Property Name Constants

        private const string CLASS_BasePnt2dHorizontalRule = "BasePnt2dHorizontalRule";
        private const string PROP_BasePnt2dHorizontalRule_ReverseStatus = "ReverseStatus";

        #endregion

        #region Property Index Type
        
        /// <summary>
        /// Each value is attached to its property as property data, and the callbacks cast it back
        /// to choose the member to touch.
        /// </summary>
        private enum PropertyIndex
        {
            ReverseStatus,
        }

        #endregion

        #region ECClass creation

        private static ModelLightweightClass m_class;
        
        /// <summary>
        /// Gets the light weight class.
        /// </summary>
        /// <value>
        /// The class.
        /// </value>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // The class is abstract, so no factory is passed; reading
                    // ECBaseEntity2dRuleBinder.Class here builds the base class first.
                    m_class = ModelLightweightClass.CreateAbstract<BasePointEntity2dRule>(CLASS_BasePnt2dHorizontalRule, ECBaseEntity2dRuleBinder.Class);
                    m_class.Add(new LightweightProperty(PROP_BasePnt2dHorizontalRule_ReverseStatus, new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate), PropertyIndex.ReverseStatus));
                }

                return m_class;
            }
        }
        #endregion

        #region Call backs

        /// <summary>
        /// Returns ReverseStatus for its index and false for any other index; an instance that is
        /// not a BasePointEntity2dRule becomes null under the as cast and throws.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.ReverseStatus:
                return (instanceData as BasePointEntity2dRule).ReverseStatus;

                default:
                return false;
            }
        }

        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            // Only the ReverseStatus index writes; any other index leaves the instance unchanged.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.ReverseStatus:
                (instanceData as BasePointEntity2dRule).ReverseStatus = value;
                break;
            }
        }
        #endregion

    }
}
