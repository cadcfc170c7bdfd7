/*
 * Registers the concrete lightweight EC class Pnt2dToTwoLinElemTwoConstraintsRule, derived from
 * the class built by ECBaseTwoConstraintsRuleBinder, with
 * Pnt2dToTwoLinElemTwoConstraintsRule.Create as factory. It adds the option properties EntryType1
 * and EntryType2, which hold OrdinateType values, and PositionType, which holds a SnapPositionType
 * value. One LightweightOptionType routes every read and write of them through GetOptionDelegate
 * and SetOptionDelegate. Those delegates choose the member by the PropertyIndex attached to each
 * property. The class is built once, on the first read of Class.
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
    /// Class ECBinder of Pnt2dToTwoLinElemTwoConstraintsRule.
    /// </summary>
    public class ECPnt2dToTwoLinElemTwoConstraintsRuleBinder
    {
        #region Property Name Constants

        /// <summary>
        /// The EC names under which the class and its three properties appear.
        /// </summary>
        private const string CLASS_Pnt2dToTwoLinElemTwoConstraintsRule = "Pnt2dToTwoLinElemTwoConstraintsRule";
        private const string PROP_Pnt2dToTwoLinElemTwoConstraintsRule_EntryType1 = "EntryType1";
        private const string PROP_Pnt2dToTwoLinElemTwoConstraintsRule_EntryType2 = "EntryType2";
        private const string PROP_Pnt2dToTwoLinElemTwoConstraintsRule_PositionType = "PositionType";

        #endregion

        #region Property Index Type
        
        /// <summary>
        /// The delegates handle EntryType1, EntryType2 and PositionType; any other value takes the
        /// getter's default branch, which gives null, and is ignored by the setter.
        /// </summary>
        private enum PropertyIndex
        {
            EntryType1,
            EntryType2,
            PositionType,
            IntersectionProductSign,
        }

        #endregion

        #region ECClass creation

        /// <summary>
        /// Null until the first read of Class and shared afterwards.
        /// </summary>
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
                    // Reading ECBaseTwoConstraintsRuleBinder.Class here makes sure the parent
                    // class exists before it is referenced.
                    m_class = ModelLightweightClass.Create<Pnt2dToTwoLinElemTwoConstraintsRule>(CLASS_Pnt2dToTwoLinElemTwoConstraintsRule, ECBaseTwoConstraintsRuleBinder.Class, Pnt2dToTwoLinElemTwoConstraintsRule.Create);
                    // The same option type backs all three registrations, because propertyData
                    // tells the delegates which one is meant.
                    LightweightOptionType optionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    m_class.Add(new LightweightProperty(PROP_Pnt2dToTwoLinElemTwoConstraintsRule_EntryType1, optionType, PropertyIndex.EntryType1));
                    m_class.Add(new LightweightProperty(PROP_Pnt2dToTwoLinElemTwoConstraintsRule_EntryType2, optionType, PropertyIndex.EntryType2));
                    m_class.Add(new LightweightProperty(PROP_Pnt2dToTwoLinElemTwoConstraintsRule_PositionType, optionType, PropertyIndex.PositionType));
                }

                return m_class;
            }
        }
        #endregion

        #region Call backs

        /// <summary>
        /// Use this to over ride the default properties null behavior.
        /// </summary>
        private static LWIsNullReturnValue PropertyNullDelegate(object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Returns the enum's default value and reads none of its arguments.
            return default(LWIsNullReturnValue);
        }

        /// <summary>
        /// Get a custom enum value
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            // The as cast gives null for an instance of another type, and the member reads below
            // would then throw.
            Pnt2dToTwoLinElemTwoConstraintsRule item = instanceData as Pnt2dToTwoLinElemTwoConstraintsRule;
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.EntryType1:
                optionEntryHandle = item.EntryType1.OptionEntryHandle;
                return;

                case PropertyIndex.EntryType2:
                optionEntryHandle = item.EntryType2.OptionEntryHandle;
                return;

                case PropertyIndex.PositionType:
                optionEntryHandle = item.PositionTypeOption.OptionEntryHandle;
                return;

                default:
                break;
            }
            // Only an index without a case reaches this point; the out parameter must be assigned,
            // so it is set to null.
            optionEntryHandle = null;
        }

        /// <summary>
        /// Set a custom enum value
        /// </summary>
        public static void SetOptionDelegate(object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            // Every handled index replaces the rule's entry with a new OptionEntry built from the
            // handle, so no existing entry object needs to be present.
            Pnt2dToTwoLinElemTwoConstraintsRule item = instanceData as Pnt2dToTwoLinElemTwoConstraintsRule;
            switch ((PropertyIndex)propertyData)
            {                    
                case PropertyIndex.EntryType1:
                // For example, writing EntryType1 stores new OptionEntry<OrdinateType>(value) in
                // place of the old entry.
                item.EntryType1 = new OptionEntry<OrdinateType>(value);
                break;

                case PropertyIndex.EntryType2:
                item.EntryType2 = new OptionEntry<OrdinateType>(value);
                break;

                case PropertyIndex.PositionType:
                // The position option is rebuilt in the same way, with SnapPositionType as its
                // type.
                item.PositionTypeOption = new OptionEntry<SnapPositionType>(value);
                break;
            }
        }
        #endregion

    }
}
