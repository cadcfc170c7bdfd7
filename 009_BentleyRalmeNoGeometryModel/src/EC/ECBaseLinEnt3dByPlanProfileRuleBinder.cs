/*
 * Describes the abstract BaseLinEnt3dByPlanProfileRule to the lightweight EC layer: a lazily built
 * class object declares five properties, and static delegates read and write the matching members
 * of the rule instance. Each delegate receives the untyped instance and the PropertyIndex value
 * given when the property was registered, and switches on that value to pick the member. A new
 * property therefore needs an enum entry, a registration in Class and a case in each delegate of
 * its type. ConvertUnits also rescales the three distance values when coordinates change unit.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that binds <see cref="BaseLinEnt3dByPlanProfileRule"/> to ECClass implementation.
    /// </summary>
    public class ECBaseLinEnt3dByPlanProfileRuleBinder
    {
        private const string CLASS_BaseLinEnt3dByPlanProfileRule = "BaseLinEnt3dByPlanProfileRule";

        /////////////////////////////////////////////////////////////////////////////////////
        // BaseLinEnt3dByPlanProfileRule Properties
        /////////////////////////////////////////////////////////////////////////////////////
        private enum PropertyIndex
        {
            /// <summary>
            /// Implicit numbering gives LinearStroking 2, CurveStroking 3, ProfileStroking 4 and
            /// UseReferenceStroking 5. The delegates switch on these values, so they must stay
            /// distinct within this enum.
            /// </summary>
            StrokingStepMethod = 1,
            LinearStroking,
            CurveStroking,
            ProfileStroking,
            UseReferenceStroking,
        }

        private const string PROP_BaseLinEnt3dByPlanProfileRule_StrokingStepMethod = "StrokingStepMethod";
        private const string PROP_BaseLinEnt3dByPlanProfileRule_CurveStroking = "CurveStroking";
        private const string PROP_BaseLinEnt3dByPlanProfileRule_LinearStroking = "LinearStroking";
        private const string PROP_BaseLinEnt3dByPlanProfileRule_ProfileStroking = "ProfileStroking";
        private const string PROP_BaseLinEnt3dByPlanProfileRule_UseReferenceStroking = "UseReferenceStroking";

        /// <summary>
        /// Cached class object. It is null until the first read of Class fills it, and later reads
        /// return the same object.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// The ECClass Binder that defines the Element Rule class.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                // Only the first access builds and registers the class, so the properties below
                // are added once.
                if (m_class == null)
                {
                    // Reading ECBaseLinEnt3dRuleBinder.Class here builds the parent chain first,
                    // so the base class exists before this abstract class is derived from it. This
                    // class is given no factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<BaseLinEnt3dByPlanProfileRule>(CLASS_BaseLinEnt3dByPlanProfileRule, ECBaseLinEnt3dRuleBinder.Class);

                    // One double type and one boolean type serve several properties. Their shared
                    // get/set delegates tell the properties apart by the PropertyIndex carried
                    // with each.
                    LightweightDoubleType distLType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    LightweightBooleanType boolLType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);

                    LightweightOptionType.ValueDelegate optValueDelegate = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                    LightweightOptionType.SetDelegate optSetDelegate = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                    LightweightOptionType optType = new LightweightOptionType(optValueDelegate, optSetDelegate);


                    // The variable is reused for every property, and each Add takes the property
                    // just built before the variable is reassigned.
                    LightweightProperty distLOptProp = new LightweightProperty(PROP_BaseLinEnt3dByPlanProfileRule_StrokingStepMethod, optType, PropertyIndex.StrokingStepMethod);                    
                    m_class.Add(distLOptProp);
                    
                    distLOptProp = new LightweightProperty(PROP_BaseLinEnt3dByPlanProfileRule_CurveStroking, distLType, PropertyIndex.CurveStroking);
                    m_class.Add(distLOptProp);
                    
                    distLOptProp = new LightweightProperty(PROP_BaseLinEnt3dByPlanProfileRule_LinearStroking, distLType, PropertyIndex.LinearStroking);
                    m_class.Add(distLOptProp);
                    
                    distLOptProp = new LightweightProperty(PROP_BaseLinEnt3dByPlanProfileRule_ProfileStroking, distLType, PropertyIndex.ProfileStroking);
                    m_class.Add(distLOptProp);
                    
                    // UseReferenceStroking is the only boolean property, so GetBooleanDelegate and
                    // SetBooleanDelegate handle just this index.
                    distLOptProp = new LightweightProperty(PROP_BaseLinEnt3dByPlanProfileRule_UseReferenceStroking, boolLType, PropertyIndex.UseReferenceStroking);
                    m_class.Add(distLOptProp);

                    // ConvertUnits touches only the three distance properties; the option and
                    // boolean values carry no unit.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Multiplies each stroking distance by the coordinate scale factor: CurveStroking 10 with
        /// a factor of 0.001 becomes 0.01. StrokingStepMethod and UseReferenceStroking are left as
        /// they are. instanceData must be a BaseLinEnt3dByPlanProfileRule, since the as-cast gives
        /// null otherwise and the member access throws.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ConversionResult ConvertUnits(object instanceData, Bentley.RalmeNo.Objects.ConvertUnitsInfo conversionInfo)
        {
            (instanceData as BaseLinEnt3dByPlanProfileRule).CurveStroking = (instanceData as BaseLinEnt3dByPlanProfileRule).CurveStroking * conversionInfo.CoordinateScaleFactor;
            (instanceData as BaseLinEnt3dByPlanProfileRule).LinearStroking = (instanceData as BaseLinEnt3dByPlanProfileRule).LinearStroking * conversionInfo.CoordinateScaleFactor;
            (instanceData as BaseLinEnt3dByPlanProfileRule).ProfileStroking = (instanceData as BaseLinEnt3dByPlanProfileRule).ProfileStroking * conversionInfo.CoordinateScaleFactor;
            // Reports Changed on every call, whatever the factor, even 1.
            return Bentley.RalmeNo.Objects.ConversionResult.Changed;
        }

        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            // Unboxing needs propertyData to be this file's PropertyIndex. Any index other than
            // UseReferenceStroking is ignored and nothing is written.
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.UseReferenceStroking:
                    (instanceData as BaseLinEnt3dByPlanProfileRule).UseReferenceStroking = value;
                    break;
            }
        }

        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.UseReferenceStroking:
                    bool ret= (instanceData as BaseLinEnt3dByPlanProfileRule).UseReferenceStroking;
                    return ret;
            }
            // Indices other than UseReferenceStroking read as false.
            return false;
        }

        /// <summary>
        /// Hands back the handle of the rule's StrokingByStepMethodOption entry rather than the
        /// entry itself. Other indices yield a null handle, because the out parameter must be
        /// assigned on every path.
        /// </summary>
        public static void GetOptionDelegate(out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.StrokingStepMethod:
                    {
                        OptionEntry<StrokingByStepMethod> value = (instanceData as BaseLinEnt3dByPlanProfileRule).StrokingByStepMethodOption;
                        optionEntryHandle = value.OptionEntryHandle;
                    }
                    break;

                default:
                    optionEntryHandle = null;
                    break;
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                // A fresh OptionEntry wraps the incoming handle and replaces the rule's entry,
                // instead of changing the old one.
                case PropertyIndex.StrokingStepMethod:
                    (instanceData as BaseLinEnt3dByPlanProfileRule).StrokingByStepMethodOption = new OptionEntry<StrokingByStepMethod>(value);
                    break;
            }
        }

        /// <summary>
        /// Maps each distance index to its rule member; this is the getter shared by all three
        /// double properties.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.CurveStroking:
                    return (instanceData as BaseLinEnt3dByPlanProfileRule).CurveStroking;

                case PropertyIndex.LinearStroking:
                    return (instanceData as BaseLinEnt3dByPlanProfileRule).LinearStroking;

                case PropertyIndex.ProfileStroking:
                    return (instanceData as BaseLinEnt3dByPlanProfileRule).ProfileStroking;
            }

            // Any index not handled above, including the option and boolean ones, reads as 0.
            return 0;
        }

        /// <summary>
        /// Stores the value unchanged; any rescaling happens only in ConvertUnits.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.CurveStroking:
                    (instanceData as BaseLinEnt3dByPlanProfileRule).CurveStroking = value;
                    break;

                case PropertyIndex.LinearStroking:
                    (instanceData as BaseLinEnt3dByPlanProfileRule).LinearStroking = value;
                    break;

                case PropertyIndex.ProfileStroking:
                    (instanceData as BaseLinEnt3dByPlanProfileRule).ProfileStroking = value;
                    break;
            }
        }
    }
}
