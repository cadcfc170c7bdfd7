/*
 * Binds the concrete SpiralFromElementRule to the lightweight EC layer as a subclass of the back
 * element rule class. It adds two option properties, the back transition definition method and the
 * hand, and one boolean property, IsForward. The options share one type and delegate pair that
 * exchange OptionEntryHandle values with the rule, while IsForward uses an entry struct type whose
 * delegates pass BoolEntry values. Every delegate switches on the PropertyIndex stored with the
 * property, so a new property needs an enum value, a registration and cases in the delegates of
 * its type.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that binds <see cref="SpiralFromElementRule"/> to ECClass implementation.
    /// </summary>
    public class ECSpiralFromElementRuleBinder
    {
        private const string CLASS_SpiralFromElementRule = "SpiralFromElementRule";

        /////////////////////////////////////////////////////////////////////////////////////
        // SpiralFromElementRule Properties
        /////////////////////////////////////////////////////////////////////////////////////
        private enum PropertyIndex
        {
            /// <summary>
            /// Hand and IsForward get 2 and 3 implicitly.
            /// </summary>
            BackTransitionDefinitionMethod = 1,
            Hand,
            IsForward,
        }

        private const string PROP_SpiralFromElementRule_BackTransitionDefinitionMethod = "BackTransitionDefinitionMethod";
        private const string PROP_SpiralFromElementRule_Hand = "Hand";
        private const string PROP_SpiralFromElementRule_IsForward = "IsForward";

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// The ECClass Binder that defines the Element Rule class.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // ECBackElementRuleBinder.Class is read first so the parent exists before this
                    // class derives from it. SpiralFromElementRule.Create is given as the factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<SpiralFromElementRule>(CLASS_SpiralFromElementRule, ECBackElementRuleBinder.Class, SpiralFromElementRule.Create);

                    LightweightOptionType.ValueDelegate optValueDelegate = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                    LightweightOptionType.SetDelegate optSetDelegate = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                    LightweightOptionType optType = new LightweightOptionType(optValueDelegate, optSetDelegate);
                    LightweightProperty distLOptProp = new LightweightProperty(PROP_SpiralFromElementRule_BackTransitionDefinitionMethod, optType, PropertyIndex.BackTransitionDefinitionMethod);
                    m_class.Add(distLOptProp);

                    // Hand reuses the option type registered for the transition method, and the
                    // shared delegates tell the two apart by index.
                    distLOptProp = new LightweightProperty(PROP_SpiralFromElementRule_Hand, optType, PropertyIndex.Hand);
                    m_class.Add(distLOptProp);

                    // IsForward uses an entry struct type over BoolEntry rather than a plain
                    // boolean type, so its delegates pass the whole entry.
                    LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry>.ValueDelegate boolValueDelegate = new LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry>.ValueDelegate(GetBoolDelegate);
                    LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry>.SetDelegate boolSetDelegate = new LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry>.SetDelegate(SetBoolDelegate);
                    LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry> boolType = new LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry>(boolValueDelegate, boolSetDelegate);

                    distLOptProp = new LightweightProperty(PROP_SpiralFromElementRule_IsForward, boolType, PropertyIndex.IsForward);
                    m_class.Add(distLOptProp);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Reads the rule's entry for the index and returns its handle. The entry's enum type is
        /// TransitionDefinitionMethod for the transition method and Hand for Hand.
        /// </summary>
        public static void GetOptionDelegate(out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    {
                        Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod> value = (instanceData as SpiralFromElementRule).BackTransitionDefinitionMethod;
                        optionEntryHandle = value.OptionEntryHandle;
                    }
                    break;

                case PropertyIndex.Hand:
                    {
                        Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand> value = (instanceData as SpiralFromElementRule).Hand;
                        optionEntryHandle = value.OptionEntryHandle;
                    }
                    break;

                default:
                    // Any other index, including IsForward, yields a null handle.
                    optionEntryHandle = null;
                    break;
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, Bentley.RalmeNo.Objects.OptionEntryHandle value)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    (instanceData as SpiralFromElementRule).BackTransitionDefinitionMethod = new Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod>(value);
                    break;
                // Hand is replaced by a new OptionEntry over the handle, just as the transition
                // method is above; IsForward never reaches this delegate's cases.
                case PropertyIndex.Hand:
                    (instanceData as SpiralFromElementRule).Hand = new Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand>(value);
                    break;
            }
        }


        /// <summary>
        /// Returns the rule's IsForward entry as it is. instanceData must be a
        /// SpiralFromElementRule, since the as-cast gives null otherwise and the member access
        /// throws.
        /// </summary>
        private static void GetBoolDelegate(out Bentley.RalmeNo.Objects.BoolEntry entry, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            SpiralFromElementRule rltr = instanceData as SpiralFromElementRule;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.IsForward:
                    entry = rltr.IsForward;
                    break;

                default:
                    // Unknown indices get a fresh BoolEntry holding false.
                    entry = new Bentley.RalmeNo.Objects.BoolEntry(false);
                    break;
            }
        }

        /// <summary>
        /// Copies only Value from the incoming entry into the rule's existing IsForward entry
        /// rather than replacing the entry, unlike the option setter, which assigns new entries.
        /// </summary>
        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, Bentley.RalmeNo.Objects.BoolEntry value)
        {
            SpiralFromElementRule rltr = instanceData as SpiralFromElementRule;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.IsForward:
                    rltr.IsForward.Value = value.Value;
                    break;
            }
        }
    }
}
