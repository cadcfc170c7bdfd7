/*
 * Describes the abstract MonitorRuleBase to the lightweight EC layer as a subclass of the base
 * geometric rule class, with a string Message property and an option MonitorState property. The
 * DistanceMonitorRule and SlopeMonitorRule binders derive from this class, so both properties
 * reach those rules through it. Each property type has its own delegate pair. Each delegate casts
 * the incoming instance to MonitorRuleBase and switches on the PropertyIndex stored with the
 * property.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    ///<summary>Class representing ECClass implementation of native <see cref="MonitorRuleBase"/>.</summary>
    public sealed class ECMonitorRuleBaseBinder
    {
        private const string CLASS_ECMonitorRuleBase = "MonitorRuleBase";

        /// <summary>
        /// These property names carry a MonitorRuleBase_ prefix, unlike the plain names in the
        /// other binders. They are internal, so other code in the assembly can refer to them.
        /// </summary>
        internal const string PROP_MonitorRuleBase_MonitorState = "MonitorRuleBase_MonitorState";
        internal const string PROP_MonitorRuleBase_Message = "MonitorRuleBase_Message";

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;


        /// <summary>
        /// Message gets 2 implicitly. The string delegates handle only Message, and the option
        /// delegates handle only MonitorState.
        /// </summary>
        private enum PropertyIndex
        {
            MonitorState = 1,
            Message,
        }

        ///<summary>Private constructor, cannot create this object.</summary>
        private ECMonitorRuleBaseBinder()
        {}

        ///<summary>Returns the ECClass binder used to de/serialize this EC class.</summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Registered as abstract with no factory. ECBaseGeometricRuleBinder.Class is
                    // read first, so the parent is built before this class.
                    m_class = ModelLightweightClass.CreateAbstract<MonitorRuleBase>(CLASS_ECMonitorRuleBase, ECBaseGeometricRuleBinder.Class);

                    LightweightStringType.ValueDelegate strValueDelegate = new LightweightStringType.ValueDelegate(GetStringDelegate);
                    LightweightStringType.SetDelegate strSetDelegate = new LightweightStringType.SetDelegate(SetStringDelegate);
                    LightweightStringType strType = new LightweightStringType(strValueDelegate, strSetDelegate);
                    // Message is added before MonitorState, so the two are registered in that
                    // order.
                    LightweightProperty methodLOptProp = new LightweightProperty(PROP_MonitorRuleBase_Message, strType, PropertyIndex.Message);
                    m_class.Add(methodLOptProp);

                    LightweightOptionType.ValueDelegate optValueDelegate = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                    LightweightOptionType.SetDelegate optSetDelegate = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                    LightweightOptionType optType = new LightweightOptionType(optValueDelegate, optSetDelegate);
                    methodLOptProp = new LightweightProperty(PROP_MonitorRuleBase_MonitorState, optType, PropertyIndex.MonitorState);
                    m_class.Add(methodLOptProp);
                }
                return m_class;
            }
        }

        #region Property Delegates
        /// <summary>
        /// instanceData must be a MonitorRuleBase; the as-cast gives null otherwise and reading
        /// Message throws.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            MonitorRuleBase rltr = instanceData as MonitorRuleBase;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.Message:
                    return rltr.Message;
            }
            // Indices other than Message read as an empty string rather than null.
            return "";
        }

        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, string value)
        {
            MonitorRuleBase rltr = instanceData as MonitorRuleBase;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.Message:
                    rltr.Message = value;
                    break;
            }
        }

        /// <summary>
        /// Returns the handle held by the rule's State entry; any other index yields null.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle value, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.MonitorState:
                    value = (instanceData as MonitorRuleBase).State.OptionEntryHandle;
                    break;

                default:
                    value = null;
                    break;
            }
        }

        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                // Unlike the other binders, this writes the handle into the rule's existing State
                // entry instead of assigning a new OptionEntry, so the State object itself stays
                // the same.
                case PropertyIndex.MonitorState:
                    (instanceData as MonitorRuleBase).State.OptionEntryHandle = value;
                    break;

            }
        }
    #endregion

    }
}
