/*
 * Builds, on first use, the lightweight EC class for SuperElevationControlLineNamedEntityRule,
 * derived from the class returned by ECSuperElevationNamedEntityRuleBinder.Class, and adds three
 * boolean properties for copying values, mirroring all and excluding normal crown. One
 * LightweightBooleanType holds a getter and a setter that serve all three properties. Each
 * property carries a PropertyIndex value as its property data, and both delegates switch on that
 * value to reach the matching member of the rule. Adding a flag therefore takes a name constant,
 * an enum member, an Add call and a case in each delegate.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;


namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    class ECSuperElevationControlLineNamedEntityRuleBinder
        {
        const string CLASS_SuperElevationControlLineEntityRule = "SuperElevationControlLineNamedEntityRule";
        const string PROP_SuperElevationControlLineNamedEntity_CopyValues = "SuperElevationControlLineNamedEntity_CopyValues";
        const string PROP_SuperElevationControlLineNamedEntity_MirrorAll = "SuperElevationControlLineNamedEntity_MirrorAll";
        const string PROP_SuperElevationControlLineNamedEntity_ExcludeNormalCrown = "SuperElevationControlLineNamedEntity_ExcludeNormalCrown";

        /// <summary>
        /// These values are stored as each property's data and cast back in the delegates, so the
        /// matching is done by enum member, not by the order of the Add calls.
        /// </summary>
        enum PropertyIndex
            {
            CopyValues,
            MirrorAll,
            ExcludeNormalCrown,
            }

        static ModelLightweightClass m_class;
        private ECSuperElevationControlLineNamedEntityRuleBinder() { }
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<SuperElevationControlLineNamedEntityRule>(CLASS_SuperElevationControlLineEntityRule, ECSuperElevationNamedEntityRuleBinder.Class,
                        new System.Func<SuperElevationControlLineNamedEntityRule>(SuperElevationControlLineNamedEntityRule.CreateControlLine));

                    // A single type instance is shared by all three properties; the property data
                    // passed to its delegates is what tells them apart.
                    LightweightBooleanType boolType = new LightweightBooleanType(GetBoolDelegate, SetBoolType);
                    
                    m_class.Add(new LightweightProperty(PROP_SuperElevationControlLineNamedEntity_CopyValues, boolType, PropertyIndex.CopyValues));
                    m_class.Add(new LightweightProperty(PROP_SuperElevationControlLineNamedEntity_MirrorAll, boolType, PropertyIndex.MirrorAll));
                    m_class.Add(new LightweightProperty(PROP_SuperElevationControlLineNamedEntity_ExcludeNormalCrown, boolType, PropertyIndex.ExcludeNormalCrown));
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Casts propertyData back to PropertyIndex and reads the matching flag; an index with no
        /// case reads as false. The rule is reached through "as", so a non-rule instance gives null
        /// and the member access then throws NullReferenceException.
        /// </summary>
        static private bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.CopyValues:
                    return (instanceData as SuperElevationControlLineNamedEntityRule).CopyValues;
                case PropertyIndex.MirrorAll:
                    return (instanceData as SuperElevationControlLineNamedEntityRule).MirrorAll;
                case PropertyIndex.ExcludeNormalCrown:
                    return (instanceData as SuperElevationControlLineNamedEntityRule).ExcludeNormalCrown;
                default:
                    return false;
                }
            }

        /// <summary>
        /// Mirror of the getter: the matching flag receives the value, and an index with no case is
        /// ignored without error.
        /// </summary>
        static private void SetBoolType(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.CopyValues:
                    (instanceData as SuperElevationControlLineNamedEntityRule).CopyValues = value;
                    break;
                case PropertyIndex.MirrorAll:
                    (instanceData as SuperElevationControlLineNamedEntityRule).MirrorAll = value;
                    break;
                case PropertyIndex.ExcludeNormalCrown:
                    (instanceData as SuperElevationControlLineNamedEntityRule).ExcludeNormalCrown = value;
                    break;
                }
            }
        }
      }
