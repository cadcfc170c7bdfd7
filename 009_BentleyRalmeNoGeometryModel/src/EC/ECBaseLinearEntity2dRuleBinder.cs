/*
 * Lazily builds and caches the abstract lightweight EC class for BaseLinearEntity2dRule, derived
 * from the BaseEntity2dRule class, and adds one boolean property, ReverseStatus. The property's
 * boolean type carries a getter delegate and a setter delegate. The PropertyIndex value stored
 * with the property is handed back to them as propertyData, so each delegate can tell which member
 * to read or write.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECBaseLinearEntity2dRuleBinder
    {
        const string CLASS_BaseLinearEntity2dRule = "BaseLinearEntity2dRule";
        const string PROP_BaseLinearEntity2dRule_ReverseStatus = "ReverseStatus";
 
        /// <summary>
        /// The enum values are the property-data keys that the delegates cast back and compare
        /// against. ReverseStatus is 0.
        /// </summary>
        private enum PropertyIndex
        {
            ReverseStatus,
        }

        static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent is taken from ECBaseEntity2dRuleBinder.Class, so that class is
                    // built and cached first if it does not exist yet.
                    m_class = ModelLightweightClass.CreateAbstract<BaseLinearEntity2dRule>(CLASS_BaseLinearEntity2dRule, ECBaseEntity2dRuleBinder.Class);

                    LightweightBooleanType lwBoolType = new LightweightBooleanType(new LightweightBooleanType.ValueDelegate(GetBooleanDelegate), new LightweightBooleanType.SetDelegate(SetBooleanDelegate));
                    LightweightProperty prop = new LightweightProperty(PROP_BaseLinearEntity2dRule_ReverseStatus, lwBoolType, ECBaseLinearEntity2dRuleBinder.PropertyIndex.ReverseStatus);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        #region Lightweight Delegates
        /// <summary>
        /// Reads ReverseStatus from the rule instance. Any other property index returns false.
        /// </summary>
        static private bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PropertyIndex propertyType = (PropertyIndex)propertyData;

            if (propertyType == PropertyIndex.ReverseStatus)
            {
                return (instanceData as BaseLinearEntity2dRule).ReverseStatus;
            }

            return false;
        }

        /// <summary>
        /// Writes value into ReverseStatus. Any other property index leaves the instance unchanged.
        /// </summary>
        static private void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            PropertyIndex propertyType = (PropertyIndex)propertyData;

            if (propertyType == PropertyIndex.ReverseStatus)
            {
                (instanceData as BaseLinearEntity2dRule).ReverseStatus = value;
            }
        }
        #endregion
    }
}
