/*
 * Exposes three option-valued properties of Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule to the EC
 * schema through one lightweight class. The Class getter builds that class on first access,
 * derives it from the two-constraints base class, and registers the properties. Each property
 * carries a PropertyIndex value as its property data. The get and set delegates switch on that
 * value to pick which option entry on the rule to read or replace.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule"/> instances.
    /// </summary>
    public class ECPnt2dToOneLinElemOnePnt2dTwoConstraintsRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule = "Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule";

        /// <summary>
        /// Property names for the class and its sub-classes.
        /// </summary>
        private const string PROP_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule_EntryTypeLinElem = "EntryTypeLinElem";
        private const string PROP_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule_EntryTypeRefPnt = "EntryTypeRefPnt";
        private const string PROP_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule_PositionType = "PositionType";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the LogicalPoint2DToOneLinearElementOnePoint2DTwoConstraintsRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built and populated only on the first call and cached in m_class.
                // Later calls return the same object, so the three properties are added only once.
                if (m_class == null)
                {
                    // Reading ECBaseTwoConstraintsRuleBinder.Class here makes the parent class
                    // exist before this one is created from it. The Create delegate lets the
                    // framework make new rule instances for this class.
                    m_class = ModelLightweightClass.Create<Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule>
                        (CLASS_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule,
                        ECBaseTwoConstraintsRuleBinder.Class,
                        Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule.Create);

                    // Enable the extraction of data from the native object.
                    LightweightOptionType.ValueDelegate valueDelegate = GetOptionDelegate;
                    LightweightOptionType.SetDelegate setDelegate = SetOptionDelegate;
                    // All three properties share one option type, so the shared delegates can tell
                    // them apart only by the PropertyIndex passed as property data.
                    LightweightOptionType type = new LightweightOptionType(valueDelegate, setDelegate);

                    LightweightProperty prop = null;
                    // The third argument is what reaches the delegates as propertyData, for
                    // example PropertyIndex.EntryTypeLinElem for this property.
                    prop = new LightweightProperty(PROP_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule_EntryTypeLinElem, type, PropertyIndex.EntryTypeLinElem);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule_EntryTypeRefPnt, type, PropertyIndex.EntryTypeRefPnt);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule_PositionType, type, PropertyIndex.PositionType);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        /// <summary>
        /// EC Property indexes for this class.
        /// </summary>
        private enum PropertyIndex
        {
            /// <summary>
            /// Values start at 0, unlike the other binders. Only their match with the switch cases
            /// in the delegates matters.
            /// </summary>
            EntryTypeLinElem,
            EntryTypeRefPnt,
            PositionType,
        }

        private static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            LWIsNullReturnValue returnValue = LWIsNullReturnValue.yes;
            return returnValue;
        }

        // Gets the requested property data from the LogicalPoint2DToOneLinearElementOnePoint2DTwoConstraintsRule.
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            // The framework passes the rule instance that owns the property as instanceData.
            Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule rule = instanceData as Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule;
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.EntryTypeLinElem:
                    // Returns the handle of the rule's current option entry, not a copy of the
                    // chosen value.
                    optionEntryHandle = rule.EntryTypeLinElem.OptionEntryHandle;
                    break;
                case PropertyIndex.EntryTypeRefPnt:
                    optionEntryHandle = rule.EntryTypeRefPnt.OptionEntryHandle;
                    break;
                case PropertyIndex.PositionType:
                    optionEntryHandle = rule.PositionTypeOption.OptionEntryHandle;
                    break;
                // Any index outside the three cases yields a null handle.
                default:
                    optionEntryHandle = null;
                    break;
            }
        }

        // Sets (replace) the requested property data in the LogicalPoint2DToOneLinearElementOnePoint2DTwoConstraintsRule.
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule rule = instanceData as Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule;
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.EntryTypeLinElem:
                    // The incoming handle is wrapped in a new OrdinateType entry that replaces the
                    // rule's existing one. An unmatched index leaves the rule unchanged, because
                    // there is no default case.
                    rule.EntryTypeLinElem = new OptionEntry<OrdinateType>(value);
                    break;
                case PropertyIndex.EntryTypeRefPnt:
                    rule.EntryTypeRefPnt = new OptionEntry<OrdinateType>(value);
                    break;
                case PropertyIndex.PositionType:
                    // The position option is typed as SnapPositionType, unlike the two entry
                    // types, which use OrdinateType.
                    rule.PositionTypeOption = new OptionEntry<SnapPositionType>(value);
                    break;
            }
        }
    }
}
