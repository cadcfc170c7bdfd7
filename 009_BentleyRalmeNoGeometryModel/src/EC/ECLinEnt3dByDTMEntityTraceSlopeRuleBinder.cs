/*
 * Builds and caches the lightweight class description for the concrete trace-slope rule, whose
 * parent is the 3D linear entity rule class from ECBaseLinEnt3dRuleBinder.Class, and passes the
 * rule's Create as the instance factory. It exposes two properties: an option-valued trace slope
 * direction and a boolean SlopeLocked, each with its own type and its own pair of accessor
 * delegates. The delegates cast the boxed property data back to PropertyIndex to decide which rule
 * member to read or write. Indexes that match nothing read as null or false, and writes to them
 * are dropped.
 */
using Bentley.RalmeNo.Objects;
using ECLinEnt3dByDTMEntityTraceSlopeRule = Bentley.RalmeNo.GeometryModel.LinEnt3dByDTMEntityTraceSlopeRule;
using ModelLightweightClass = Bentley.RalmeNo.Objects.ModelLightweightClass;

namespace Bentley.RalmeNo.GeometryModel.EC
{   
    public class ECLinEnt3dByDTMEntityTraceSlopeRuleBinder
    {
        const string CLASS_LinEnt3dByDTMEntityTraceSlopeRule = "LinEnt3dByDTMEntityTraceSlopeRule";
        /// <summary>
        /// Unlike the short names in the other binders, these property names carry the class name
        /// as a prefix.
        /// </summary>
        const string PROP_LinEnt3dByDTMEntityTraceSlopeRule_TraceSlopeDirection = "LinEnt3dByDTMEntityTraceSlopeRule_TraceSlopeDirection";
        const string PROP_LinEnt3dByDTMEntityTraceSlopeRule_SlopeLocked = "LinEnt3dByDTMEntityTraceSlopeRule_SlopeLocked";

        enum PropertyIndex
        {
            TraceSlopeDirection,
            SlopeLocked,
        }

        /// <summary>
        /// Filled on the first read of Class and returned unchanged afterwards.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The third argument is the factory the class uses to create new rule
                    // instances.
                    m_class = ModelLightweightClass.Create<ECLinEnt3dByDTMEntityTraceSlopeRule>(
                        CLASS_LinEnt3dByDTMEntityTraceSlopeRule, ECBaseLinEnt3dRuleBinder.Class,
                        ECLinEnt3dByDTMEntityTraceSlopeRule.Create);

                    // Option and boolean values need different type objects, so each type is bound
                    // to its own getter and setter pair.
                    var optionEntryType = new Bentley.RalmeNo.Objects.LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    var boolType = new Bentley.ECObjects.Lightweight.LightweightBooleanType(GetBoolDelegate, SetBoolDelegate);
                    

                    var directionProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dByDTMEntityTraceSlopeRule_TraceSlopeDirection, optionEntryType, PropertyIndex.TraceSlopeDirection);
                    m_class.Add(directionProperty);

                    // The variable is reused here; from this point on it holds the SlopeLocked
                    // property, not the direction property.
                    directionProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dByDTMEntityTraceSlopeRule_SlopeLocked, boolType, PropertyIndex.SlopeLocked);
                    m_class.Add(directionProperty);
                }

                return m_class;
            }
        }


        /// <summary>
        /// The unboxing cast needs propertyData to be a boxed PropertyIndex. For the direction
        /// index, this returns the handle inside the rule's TraceSlopeDirectionValue entry.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.TraceSlopeDirection)
            {
                var Option = (instanceData as ECLinEnt3dByDTMEntityTraceSlopeRule).TraceSlopeDirectionValue;
                optionEntryHandle = Option.OptionEntryHandle;
            }
            else
            {
                // The only other index, SlopeLocked, has no option value, so the handle comes back
                // null.
                optionEntryHandle = null;
            }
        }

        /// <summary>
        /// Each write swaps in a new OptionEntry of the rule's TraceSlopeDirection enum built from
        /// the incoming handle. Writes for any other index are ignored.
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.TraceSlopeDirection)
            {
                (instanceData as ECLinEnt3dByDTMEntityTraceSlopeRule).TraceSlopeDirectionValue = new OptionEntry<ECLinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection>(value);
            }
        }

        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex,
            Bentley.ECObjects.Instance.IECPropertyValue propVal,
            bool value)
        {
            // Only SlopeLocked is stored; boolean writes for other indexes have no effect.
            if ((PropertyIndex)propertyData == PropertyIndex.SlopeLocked)
            {
                (instanceData as ECLinEnt3dByDTMEntityTraceSlopeRule).SlopeLocked = value;
            }
        }

        private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex,
            Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.SlopeLocked)
            {
                return (instanceData as ECLinEnt3dByDTMEntityTraceSlopeRule).SlopeLocked;
            }
            // Any index other than SlopeLocked reads as false.
            return false;
        }
    }
}
