/*
 * Describes the abstract ComplexRuleEntry EC class, derived from the time-stamped rule-interest
 * class, with four integer properties: Direction, Index, NumberOfLinearElements and ElementTag.
 * One LightweightInt32Type pair of delegates serves all four. These delegates pick the field by
 * the property's name, read from the IECPropertyValue, rather than by a tag. The names they
 * compare against are the same string constants that named the properties at registration, so
 * renaming a constant changes registration and dispatch together.
 */
using System;
using System.Linq;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.GeometryNET;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Internal cif schema element that stores abstract information about ComplexRuleEntry.
    /// </summary>
    internal class ECComplexRuleEntryBinder
    {
        private const string CLASS_ComplexRuleEntry = "ComplexRuleEntry";

        private const string PROP_ComplexRuleEntry_Direction = "Direction";
        private const string PROP_ComplexRuleEntry_Index = "Index";
        private const string PROP_ComplexRuleEntry_NumberOfLinearElements = "NumberOfLinearElements";
        private const string PROP_ComplexRuleEntry_ElementTag = "ElementTag";


        /// <summary>
        /// Cached description, created by the first read of Class and reused afterwards.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECComplexRuleEntryBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Abstract, so no factory is passed. Reading
                    // ECTimeStampedRuleInterestBinder.Class builds the parent description first if
                    // it does not exist yet.
                    m_class = ModelLightweightClass.CreateAbstract<ComplexRuleEntry>(CLASS_ComplexRuleEntry, ECTimeStampedRuleInterestBinder.Class);

                    LightweightProperty lightweightProperty_Int32Delegate = null;
                    // Both delegates are shared by the four properties below, and the local
                    // property variable is simply reused for each registration.
                    LightweightInt32Type intType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);

                    lightweightProperty_Int32Delegate = new LightweightProperty(PROP_ComplexRuleEntry_Direction, intType, PropertyIndex.Direction);
                    m_class.Add(lightweightProperty_Int32Delegate);

                    lightweightProperty_Int32Delegate = new LightweightProperty(PROP_ComplexRuleEntry_Index, intType, PropertyIndex.Index);
                    m_class.Add(lightweightProperty_Int32Delegate);

                    lightweightProperty_Int32Delegate = new LightweightProperty(PROP_ComplexRuleEntry_NumberOfLinearElements, intType, PropertyIndex.NumberOfLinearElements);
                    m_class.Add(lightweightProperty_Int32Delegate);

                    lightweightProperty_Int32Delegate = new LightweightProperty(PROP_ComplexRuleEntry_ElementTag, intType, PropertyIndex.ElementTag);
                    m_class.Add(lightweightProperty_Int32Delegate);
                }

                return m_class;
            }
        }

        private static Int32 GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Dispatch reads propVal.Property.Name, so propVal and its Property must be present.
            // The PropertyIndex passed as propertyData is not consulted here.
            switch (propVal.Property.Name)
            {
                case PROP_ComplexRuleEntry_Direction:
                    // Direction is exposed as the integer value of ComplexRuleEntry.DirectionEnum.
                    return (Int32)(instanceData as ComplexRuleEntry).Direction;
                case PROP_ComplexRuleEntry_Index:
                    // The EC property named Index is backed by the entry's StoredIndex member.
                    return (instanceData as ComplexRuleEntry).StoredIndex;
                case PROP_ComplexRuleEntry_NumberOfLinearElements:
                    return (instanceData as ComplexRuleEntry).NumberOfLinearElements;
                case PROP_ComplexRuleEntry_ElementTag:
                    return (instanceData as ComplexRuleEntry).ElementTag;
                default:
                    // Any property name outside the four known ones reads as 0.
                    return 0;
            }
        }

        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, Int32 value)
        {
            // Mirrors the getter by name; an unknown name leaves the entry unchanged.
            switch (propVal.Property.Name)
            {
                // The integer is cast straight back to DirectionEnum, and a C# enum cast does no
                // range check, so a number with no named member is stored as given.
                case PROP_ComplexRuleEntry_Direction:
                    (instanceData as ComplexRuleEntry).Direction = (ComplexRuleEntry.DirectionEnum)value;
                    break;
                case PROP_ComplexRuleEntry_Index:
                    (instanceData as ComplexRuleEntry).StoredIndex = value;
                    break;
                case PROP_ComplexRuleEntry_NumberOfLinearElements:
                    (instanceData as ComplexRuleEntry).NumberOfLinearElements = value;
                    break;
                case PROP_ComplexRuleEntry_ElementTag:
                    (instanceData as ComplexRuleEntry).ElementTag = value;
                    break;
            }
        }

        /// <summary>
        /// Tags registered as property data. The delegates in this class dispatch by name and do
        /// not read them.
        /// </summary>
        private enum PropertyIndex : int
        {
            Direction = 1,
            Index = 2,
            NumberOfLinearElements = 3,
            ElementTag = 4,
        }
    }
}
