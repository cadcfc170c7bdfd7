/*
 * Binds the concrete LinEnt3dByPlanProfileRangeRule to the lightweight EC layer, deriving it from
 * the LinEnt3dByPlanProfileRule class and adding two option properties, the start and end distance
 * methods. Both properties share one option type, whose get and set delegates switch on the
 * PropertyIndex stored with each property. The first read of Class builds the whole parent chain,
 * down to the stroking properties of BaseLinEnt3dByPlanProfileRule, before adding these two.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that binds <see cref="LinEnt3dByPlanProfileRangeRule"/> to ECClass implementation.
    /// </summary>
    public class ECLinEnt3dByPlanProfileRangeRuleBinder
    {
        private const string CLASS_LinEnt3dByPlanProfileRangeRule = "LinEnt3dByPlanProfileRangeRule";

        /////////////////////////////////////////////////////////////////////////////////////
        // LinEnt3dByPlanProfileRangeRule Properties
        /////////////////////////////////////////////////////////////////////////////////////
        private enum PropertyIndex
        {
            /// <summary>
            /// Numbering starts at 5 rather than 1. The delegates compare only against these two
            /// values, so any new entry needs a distinct value and matching cases.
            /// </summary>
            StartDistanceMethod = 5,
            EndDistanceMethod = 6,
        }

        private const string PROP_LinEnt3dByPlanProfileRangeRule_StartDistanceMethod = "StartDistanceMethod";
        private const string PROP_LinEnt3dByPlanProfileRangeRule_EndDistanceMethod = "EndDistanceMethod";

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
                    // The parent binder's Class is read before anything is added here, so
                    // inherited properties are registered first.
                    // LinEnt3dByPlanProfileRangeRule.Create is given as the factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<LinEnt3dByPlanProfileRangeRule>(CLASS_LinEnt3dByPlanProfileRangeRule, ECLinEnt3dByPlanProfileRuleBinder.Class, LinEnt3dByPlanProfileRangeRule.Create);

                    LightweightOptionType.ValueDelegate optValueDelegate = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                    LightweightOptionType.SetDelegate optSetDelegate = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                    LightweightOptionType optType = new LightweightOptionType(optValueDelegate, optSetDelegate);
                    // Both properties use the same optType, so one pair of delegates serves start
                    // and end, told apart only by index.
                    LightweightProperty distLOptProp = new LightweightProperty(PROP_LinEnt3dByPlanProfileRangeRule_StartDistanceMethod, optType, PropertyIndex.StartDistanceMethod);
                    m_class.Add(distLOptProp);

                    distLOptProp = new LightweightProperty(PROP_LinEnt3dByPlanProfileRangeRule_EndDistanceMethod, optType, PropertyIndex.EndDistanceMethod);
                    m_class.Add(distLOptProp);
                }
                return m_class;
            }
        }

        public static void GetOptionDelegate(out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.StartDistanceMethod:
                    {
                        OptionEntry<DistanceDefinitionMethod> value = (instanceData as LinEnt3dByPlanProfileRangeRule).StartDistanceMethod;
                        // The getter returns the entry's handle, and the setter below builds a new
                        // entry from a handle, so values cross the EC boundary as handles in both
                        // directions.
                        optionEntryHandle = value.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.EndDistanceMethod:
                    {
                        OptionEntry<DistanceDefinitionMethod> value = (instanceData as LinEnt3dByPlanProfileRangeRule).EndDistanceMethod;
                        optionEntryHandle = value.OptionEntryHandle;
                    }
                    break;

                default:
                    // An unknown index yields a null handle.
                    optionEntryHandle = null;
                    break;
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, Bentley.RalmeNo.Objects.OptionEntryHandle value)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                // Each case replaces the whole entry with a new OptionEntry over the given handle;
                // an unknown index leaves the rule untouched.
                case PropertyIndex.StartDistanceMethod:
                    (instanceData as LinEnt3dByPlanProfileRangeRule).StartDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(value);
                    break;

                case PropertyIndex.EndDistanceMethod:
                    (instanceData as LinEnt3dByPlanProfileRangeRule).EndDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(value);
                    break;
            }
        }
    }
}
