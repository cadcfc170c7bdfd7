/*
 * Binds two more rule types to lightweight EC classes, each built lazily on the first read of its
 * Class property. DTMEntityRule is registered as an abstract class and carries a boolean IsDirty
 * property through get and set delegates. LinEnt3dByDTMEntityTraceRule is a concrete class with a
 * factory and carries an option-valued slope direction property. Both sets of delegates select the
 * property by the PropertyIndex tag passed in as propertyData.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.RoadWay;
using Bentley.RalmeNo.Rules.EC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeoServices;


namespace Bentley.RalmeNo.GeometryModel.EC
    {
    #region DTMEntityRule class

    /// <summary>
    /// Abstract Base Class for DTMEntity Rules
    /// </summary>
    public class ECDTMEntityRuleBinder
        {
        #region CLASS_DTMEntityRule Definition

        /// <summary>
        /// EC class name for the abstract rule base.
        /// </summary>
        const string CLASS_DTMEntityRule = "DTMEntityRule";

        private static ModelLightweightClass m_class = null;

        /// <summary>
        /// ECClass for DTMEntityRule
        /// </summary>
        public static ModelLightweightClass Class
            {
            get {
                if (null == m_class)
                    {
                    // CreateAbstract takes no factory, so this class cannot make rule objects
                    // itself. It derives from ECBaseGeometricRuleBinder.Class.
                    m_class = ModelLightweightClass.CreateAbstract<DTMEntityRule>(CLASS_DTMEntityRule, ECBaseGeometricRuleBinder.Class);
                    LightweightBooleanType.SetDelegate setBoolean = SetBoolean;
                    LightweightBooleanType.ValueDelegate getBoolean = GetBoolean;
                    LightweightBooleanType lightweightBooleanType = new LightweightBooleanType(getBoolean, setBoolean);
                    // The property is tagged with PropertyIndex.IsDirty, which is 0, and the
                    // boolean delegates switch on that tag.
                    LightweightProperty isDirtyProperty = new LightweightProperty(PROP_IsDirty, lightweightBooleanType, PropertyIndex.IsDirty);
                    m_class.Add(isDirtyProperty);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Sets IsDirty on the rule. If instanceData is not a DTMEntityRule, or the tag is not
        /// IsDirty, the call does nothing.
        /// </summary>
        private static void SetBoolean(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            DTMEntityRule dtmEntityRule = instanceData as DTMEntityRule;
            if (null != dtmEntityRule)
                {
                PropertyIndex propertyIndex = (PropertyIndex)propertyData;
                switch (propertyIndex)
                    {
                    case ECDTMEntityRuleBinder.PropertyIndex.IsDirty:
                        {
                        DTMEntityRule dtmEntityRule2 = instanceData as DTMEntityRule;
                        dtmEntityRule2.IsDirty = value;
                        return;
                        }
                    default:
                        return;
                    }
                }
            }

        /// <summary>
        /// Returns the rule's IsDirty flag. It returns false both for an instance that is not a
        /// DTMEntityRule and for any other tag, so a false result cannot tell these cases apart
        /// from a clean rule.
        /// </summary>
        private static bool GetBoolean(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            DTMEntityRule dtmEntityRule = instanceData as DTMEntityRule;
            if (null == dtmEntityRule)
                {
                return false;
                }
            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            PropertyIndex propertyIndex2 = propertyIndex;
            if (propertyIndex2 == ECDTMEntityRuleBinder.PropertyIndex.IsDirty)
                {
                DTMEntityRule dtmEntityRule2 = instanceData as DTMEntityRule;
                return dtmEntityRule2.IsDirty;
                }
            return false;
            }

        /// <summary>
        /// EC property name. It is prefixed with the class name, unlike the EdgeOption and Index
        /// names in the sibling binders.
        /// </summary>
        const string PROP_IsDirty = "DTMEntityRule_IsDirty";

        private enum PropertyIndex
            {
            IsDirty
            }


        #endregion

        #region From ECInstance

        #endregion

        #region To ECInstance

        #endregion

        #region Relations

        #endregion
        }
    #endregion

    #region LinEnt3dByDTMEntityTraceRule class

    /// <summary>
    /// Binder for LinEnt3dByDTMEntityTraceRule. It derives from the 3d linear entity rule base and
    /// adds the slope direction option.
    /// </summary>
    public class ECLinEnt3dByDTMEntityTraceRuleBinder
        {
        #region CLASS_LinEnt3dByDTMEntityTraceRule Definition

        const string CLASS_LinEnt3dByDTMEntityTraceRule = "LinEnt3dByDTMEntityTraceRule";

        private static ModelLightweightClass m_class = null;

        /// <summary>
        /// ECClass for LinEnt3dByDTMEntityTraceRule
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<LinEnt3dByDTMEntityTraceRule>(CLASS_LinEnt3dByDTMEntityTraceRule, ECBaseLinEnt3dRuleBinder.Class, LinEnt3dByDTMEntityTraceRule.Create);
                    LightweightOptionType lightweightOptionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    LightweightProperty slopeDirectionOption = new LightweightProperty(PROP_LinEnt3dByDTMEntityTraceRule_SlopeDirection, lightweightOptionType, PropertyIndex.SlopeDirection);
                    m_class.Add(slopeDirectionOption);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// EC name of the slope direction property. The delegates match on
        /// PropertyIndex.SlopeDirection (value 0), not on this name.
        /// </summary>
        const string PROP_LinEnt3dByDTMEntityTraceRule_SlopeDirection = "LinEnt3dByDTMEntityTraceRule_SlopeDirection";

        private enum PropertyIndex
            {
            SlopeDirection
            }

        /// <summary>
        /// Returns the handle of the rule's current SlopeDirectionValue entry, or null for any
        /// other tag. instanceData must be a LinEnt3dByDTMEntityTraceRule, or reading the entry
        /// throws NullReferenceException.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            PropertyIndex propertyIndex2 = propertyIndex;
            if (propertyIndex2 == ECLinEnt3dByDTMEntityTraceRuleBinder.PropertyIndex.SlopeDirection)
                {
                LinEnt3dByDTMEntityTraceRule linEnt3dByDTMEntityTraceRule = instanceData as LinEnt3dByDTMEntityTraceRule;
                OptionEntry<LinEnt3dByDTMEntityTraceRule.SlopeDirection> slopeDirectionValue = linEnt3dByDTMEntityTraceRule.SlopeDirectionValue;
                optionEntryHandle = slopeDirectionValue.OptionEntryHandle;
                }
            else optionEntryHandle = null;
            }


        /// <summary>
        /// Replaces the rule's SlopeDirectionValue with a new OptionEntry built from the given
        /// handle. Any other tag is ignored.
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            PropertyIndex propertyIndex2 = propertyIndex;
            if (propertyIndex2 == ECLinEnt3dByDTMEntityTraceRuleBinder.PropertyIndex.SlopeDirection)
                {
                LinEnt3dByDTMEntityTraceRule linEnt3dByDTMEntityTraceRule = instanceData as LinEnt3dByDTMEntityTraceRule;
                linEnt3dByDTMEntityTraceRule.SlopeDirectionValue = new OptionEntry<LinEnt3dByDTMEntityTraceRule.SlopeDirection>(value);
                }
            }
        #endregion
        }
    #endregion
    }
