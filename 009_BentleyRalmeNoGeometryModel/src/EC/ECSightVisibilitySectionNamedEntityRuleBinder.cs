/*
 * Exposes SightVisibilitySectionNamedEntityRule objects to ECObjects as a lightweight EC class
 * whose property values are read from and written to the rule itself through static delegates. The
 * Class getter builds that class on first access. It derives the class from the enhanced-rule
 * class and registers each property with a delegate pair for its value type plus a PropertyIndex
 * tag. When a property is read or written, the matching delegate gets the rule as instanceData. It
 * picks the rule member by that tag or, for the two Int32 properties, by the property's name. No
 * property values are held here; the one cached class object in m_class is the only shared state.
 */
using System;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Objects;

using Bentley.RalmeNo.Model.EC;

using Bentley.RalmeNo.GeometryModel.SightVisibility;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Has only static members; the private constructor keeps it from being instantiated, so all
    /// use goes through the Class property.
    /// </summary>
    public class ECSightVisibilitySectionNamedEntityRuleBinder
        {
        /// <summary>
        /// Name given to the lightweight EC class when the Class getter creates it.
        /// </summary>
        const string CLASS_SightVisibilitySectionNamedEntityRule = "SightVisibilitySectionNamedEntityRule";

        const string PROP_SightVisibilitySectionNamedEntityRule_EyeInterval = "SightVisibilitySectionNamedEntityRule_EyeInterval";
        const string PROP_SightVisibilitySectionNamedEntityRule_EyeOffset = "SightVisibilitySectionNamedEntityRule_EyeOffset";
        const string PROP_SightVisibilitySectionNamedEntityRule_EyeHeight = "SightVisibilitySectionNamedEntityRule_EyeHeight";

        const string PROP_SightVisibilitySectionNamedEntityRule_ObjectInterval = "SightVisibilitySectionNamedEntityRule_ObjectInterval";
        const string PROP_SightVisibilitySectionNamedEntityRule_ObjectOffset = "SightVisibilitySectionNamedEntityRule_ObjectOffset";
        const string PROP_SightVisibilitySectionNamedEntityRule_ObjectHeight = "SightVisibilitySectionNamedEntityRule_ObjectHeight";

        const string PROP_SightVisibilitySectionNamedEntityRule_SightDistanceRequired = "SightVisibilitySectionNamedEntityRule_SectionSightDistanceRequired";
        const string PROP_SightVisibilitySectionNamedEntityRule_SightDistanceRelaxed = "SightVisibilitySectionNamedEntityRule_SectionSightDistanceRelaxed";
        const string PROP_SightVisibilitySectionNamedEntityRule_SightDistanceType = "SightVisibilitySectionNamedEntityRule_SightDistanceType";

        const string PROP_SightVisibilitySectionNamedEntityRule_SettingsFile = "SightVisibilitySectionNamedEntityRule_SettingsFile";
        const string PROP_SightVisibilitySectionNamedEntityRule_EquationSettingsName = "SightVisibilitySectionNamedEntityRule_EquationSettingsName";

        const string PROP_SightVisibilitySectionNamedEntityRule_MoveTarget = "SightVisibilitySectionNamedEntityRule_MoveTarget";
        const string PROP_SightVisibilitySectionNamedEntityRule_CalculationMethod = "SightVisibilitySectionNamedEntityRule_CalculationMethod";

        /// <summary>
        /// These strings become the names of the registered EC properties, and the Int32 delegates
        /// also compare against the property-name constants, so renaming one changes both the
        /// registered name and that lookup.
        /// </summary>
        const string PROP_AirMass_Ro = "AirMass_Ro";
        const string PROP_AerodynamicCoefficient_Cx = "AerodynamicCoefficient_Cx";
        const string PROP_SurfaceResistance_S = "SurfaceResistance_S";
        const string PROP_VehicleMass_M = "VehicleMass_M";
        const string PROP_RollingResistance_Res = "RollingResistance_Res";
        const string PROP_AdditionalReactionTime_T = "AdditionalReactionTime_T";
        const string PROP_VelocityInterval = "VelocityInterval";
        const string PROP_GradeThreshold = "GradeThreshold";
        const string PROP_GravityConstant = "GravityConstant";
        const string PROP_CoefficientOfDeceleration = "CoefficientOfDeceleration";
        const string PROP_MaxCoefficientOfDeceleration = "MaxCoefficientOfDeceleration";
        const string PROP_ReactionTime = "ReactionTime";
        const string PROP_RoadCategorySetting = "RoadCategorySetting";
        const string PROP_RoundingMultiple = "RoundingMultiple";

        /// <summary>
        /// Tags passed as the third argument at registration and compared against propertyData by
        /// the Double, Boolean, String, IsNull and Option delegates. Values follow declaration
        /// order, so SettingsFile is 9, CalculationMethod 11 and RoundingMultiple 26. Registration
        /// and delegates both refer to the member names, so reordering members keeps them in step.
        /// </summary>
        enum PropertyIndex
            {
            EyeInterval,
            EyeOffset,
            EyeHeight,

            ObjectInterval,
            ObjectOffset,
            ObjectHeight,

            SectionSightDistanceRequired,
            SectionSightDistanceRelaxed,
            SectionSightDistanceType,

            SettingsFile,
            MoveTarget,
            CalculationMethod,
            EquationSettingsName,
            AirMass_Ro,
            AerodynamicCoefficient_Cx,
            SurfaceResistance_S,
            VehicleMass_M,
            RollingResistance_Res,
            AdditionalReactionTime_T,
            VelocityInterval,
            GradeThreshold,
            GravityConstant,
            CoefficientOfDeceleration,
            MaxCoefficientOfDeceleration,
            ReactionTime,
            RoadCategorySetting,
            RoundingMultiple
            };

        /// <summary>
        /// Private so the type is used only through its static members.
        /// </summary>
        private ECSightVisibilitySectionNamedEntityRuleBinder ()
            {
            }

        /// <summary>
        /// Cached class built by the first Class call; it is null until then, and every later call
        /// returns this same object.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // Builds and fills the class only when nothing is cached yet, so the property list
                // below is added to a class object just once.
                if (m_class == null)
                    {
                    // Creates the class with the enhanced-rule class as its base and
                    // SightVisibilitySectionNamedEntityRule.Create as its creation delegate.
                    m_class = ModelLightweightClass.Create (CLASS_SightVisibilitySectionNamedEntityRule,
                                                            ECClassBinder<ECEnhancedRuleBinder>.Class, 
                                                            SightVisibilitySectionNamedEntityRule.Create);

                    // Flags the class as a graphic attribute before any property is added.
                    m_class.SetClassIsGraphicAttribute ();

                    // Add the single-valued properties.

                    LightweightOptionType optType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);

                    //CalculationMethod
                    {
                    // Both option properties share one optType, so GetOptionDelegate and
                    // SetOptionDelegate can tell them apart only by the PropertyIndex passed here.
                    LightweightProperty prop = new LightweightProperty (PROP_SightVisibilitySectionNamedEntityRule_CalculationMethod, optType, PropertyIndex.CalculationMethod);
                    m_class.Add (prop);
                    }

                    //RoadCategorySetting
                    {
                    LightweightProperty prop = new LightweightProperty (PROP_RoadCategorySetting, optType, PropertyIndex.RoadCategorySetting);
                    m_class.Add (prop);
                    }

                    // Int32 type shared by the sight distance type and rounding multiple; its
                    // delegates choose between them by property name, not by the PropertyIndex
                    // also passed here.
                    LightweightInt32Type intType = new LightweightInt32Type (GetInt32Delegate, SetInt32Delegate);  

                    {
                    // Registered under the SightDistanceType constant, which is the exact string
                    // that GetInt32Delegate and SetInt32Delegate switch on.
                    LightweightProperty prop = new LightweightProperty (PROP_SightVisibilitySectionNamedEntityRule_SightDistanceType, intType, PropertyIndex.SectionSightDistanceType);
                    m_class.Add (prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty (PROP_RoundingMultiple, intType, PropertyIndex.RoundingMultiple);
                    m_class.Add (prop);
                    }

                    LightweightStringType sType = new LightweightStringType (GetStringDelegate, SetStringDelegate);
                    // Only the string type gets an IsNull delegate, so in this class
                    // GetDescriptionIsNullDelegate is consulted just for SettingsFile and
                    // EquationSettingsName.
                    sType.IsNullDelegate = GetDescriptionIsNullDelegate;

                    {
                    LightweightProperty prop = new LightweightProperty (PROP_SightVisibilitySectionNamedEntityRule_SettingsFile, sType, PropertyIndex.SettingsFile);
                    m_class.Add (prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty (PROP_SightVisibilitySectionNamedEntityRule_EquationSettingsName, sType, PropertyIndex.EquationSettingsName);
                    m_class.Add (prop);
                    }

                    // Boolean type carrying a single property, MoveTarget, backed by the rule's
                    // MoveTargetBackToAchieveVisibility member.
                    LightweightBooleanType bType = new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate);

                    {
                    LightweightProperty prop = new LightweightProperty (PROP_SightVisibilitySectionNamedEntityRule_MoveTarget, bType, PropertyIndex.MoveTarget);
                    m_class.Add (prop);
                    }

                    // One double type serves all twelve numeric properties below;
                    // GetDoubleDelegate and SetDoubleDelegate each have a case for every one of
                    // these indices, so a property added here also needs a case in both switches.
                    LightweightDoubleType dType = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_AirMass_Ro, dType, PropertyIndex.AirMass_Ro);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_AerodynamicCoefficient_Cx, dType, PropertyIndex.AerodynamicCoefficient_Cx);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_SurfaceResistance_S, dType, PropertyIndex.SurfaceResistance_S);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_VehicleMass_M, dType, PropertyIndex.VehicleMass_M);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_RollingResistance_Res, dType, PropertyIndex.RollingResistance_Res);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_AdditionalReactionTime_T, dType, PropertyIndex.AdditionalReactionTime_T);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_VelocityInterval, dType, PropertyIndex.VelocityInterval);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_GradeThreshold, dType, PropertyIndex.GradeThreshold);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_GravityConstant, dType, PropertyIndex.GravityConstant);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_CoefficientOfDeceleration, dType, PropertyIndex.CoefficientOfDeceleration);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_MaxCoefficientOfDeceleration, dType, PropertyIndex.MaxCoefficientOfDeceleration);
                    m_class.Add(prop);
                    }

                    {
                    LightweightProperty prop = new LightweightProperty(PROP_ReactionTime, dType, PropertyIndex.ReactionTime);
                    m_class.Add(prop);
                    }
                    }

                // Returns the cached class whether it was built just now or on an earlier call.
                return m_class;
                }
            }

        #region GetInt32Delegate and SetInt32Delegate
        /// <summary>
        /// Reads an Int32 property by matching the property's EC name to the two constants
        /// registered with intType; propertyData is not consulted here.
        /// </summary>
        private static Int32 GetInt32Delegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            switch (propVal.Property.Name)
                {
                case PROP_SightVisibilitySectionNamedEntityRule_SightDistanceType:
                    {
                    // The SightDistanceType enum value is returned as its underlying integer.
                    return (Int32) (instanceData as SightVisibilitySectionNamedEntityRule).ReferenceSightDistanceType;
                    }

                case PROP_RoundingMultiple:
                    {
                    return (instanceData as SightVisibilitySectionNamedEntityRule).RoundingMultiple;
                    }
                }
            // Reached for any name other than the two handled, which reads as 0.
            return 0;
            }

        /// <summary>
        /// Writes an Int32 property, again choosing the target by property name; an unmatched name
        /// leaves the rule unchanged.
        /// </summary>
        private static void SetInt32Delegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
            {
            switch (propVal.Property.Name)
                {
                // The cast does not check that value names a defined SightDistanceType member, so
                // any integer is stored as given, e.g. 7 becomes (SightDistanceType)7.
                case PROP_SightVisibilitySectionNamedEntityRule_SightDistanceType:
                    {
                    (instanceData as SightVisibilitySectionNamedEntityRule).ReferenceSightDistanceType = (SightDistanceType)value;
                    }
                    break;

                case PROP_RoundingMultiple:
                    {
                    (instanceData as SightVisibilitySectionNamedEntityRule).RoundingMultiple = value;
                    }
                    return;
                }
            return;
            }
        #endregion GetInt32Delegate and SetInt32Delegate

        #region GetDescriptionIsNullDelegate
        /// <summary>
        /// Tells the string type whether a property should be reported as null. For SettingsFile
        /// and EquationSettingsName it answers yes exactly when the rule's member is null. For any
        /// other index it answers yes. Because GetStringDelegate returns those same members, a null
        /// SettingsFile is reported null here and also returned as null there.
        /// </summary>
        public static LWIsNullReturnValue GetDescriptionIsNullDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            // propertyData is compared with PropertyIndex values, matching the tags the string
            // properties were registered with.
            Int32 prop = (Int32) propertyData;

            switch (prop)
                {
                case (Int32) PropertyIndex.SettingsFile:
                    {
                    if ((instanceData as SightVisibilitySectionNamedEntityRule).SettingsFile == null)
                        return LWIsNullReturnValue.yes;
                    else
                        return LWIsNullReturnValue.no;
                    }

                case (Int32) PropertyIndex.EquationSettingsName:
                    {
                    if ((instanceData as SightVisibilitySectionNamedEntityRule).EquationSettingsName == null)
                        return LWIsNullReturnValue.yes;
                    else
                        return LWIsNullReturnValue.no;
                    }
                // Any index other than the two string properties is reported as null.
                default:
                    return LWIsNullReturnValue.yes;
                }
            }
        #endregion GetDescriptionIsNullDelegate

        #region GetBooleanDelegate and SetBooleanDelegate
        /// <summary>
        /// Reads MoveTarget; a non-rule instanceData, or any index other than MoveTarget, reads as
        /// false.
        /// </summary>
        private static Boolean GetBooleanDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            // The as-cast yields null for any other object type, and the next check turns that
            // into the false default.
            SightVisibilitySectionNamedEntityRule hRule = instanceData as SightVisibilitySectionNamedEntityRule;
            if (hRule == null)
                return false;

            Int32 prop = (Int32) propertyData;

            if (prop == (Int32) PropertyIndex.MoveTarget)
                return hRule.MoveTargetBackToAchieveVisibility;

            return false;
            }

        /// <summary>
        /// Writes MoveTarget; a non-rule instanceData or a different index is ignored, so the call
        /// then has no effect.
        /// </summary>
        private static void SetBooleanDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Boolean value)
            {
            SightVisibilitySectionNamedEntityRule hRule = instanceData as SightVisibilitySectionNamedEntityRule;
            if (hRule == null)
                return;

            Int32 prop = (Int32) propertyData;

            if (prop == (Int32) PropertyIndex.MoveTarget)
                hRule.MoveTargetBackToAchieveVisibility = value;
            }
        #endregion GetBooleanDelegate and SetBooleanDelegate

        #region GetDoubleDelegate and SetDoubleDelegate
        /// <summary>
        /// Maps each of the twelve double indices to the rule member with the same name; e.g.
        /// propertyData tagged GravityConstant (value 21) returns hRule.GravityConstant. The cases
        /// are in a different order from registration, but that does not matter because each case
        /// is selected by value.
        /// </summary>
        private static Double GetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            SightVisibilitySectionNamedEntityRule hRule = instanceData as SightVisibilitySectionNamedEntityRule;
            if (hRule == null)
                return 0.0;

            Int32 prop = (Int32)propertyData;

            switch (prop)
            {
                case (Int32)PropertyIndex.AerodynamicCoefficient_Cx:
                    return hRule.AerodynamicCoefficient_Cx;

                case (Int32)PropertyIndex.AirMass_Ro:
                    return hRule.AirMass_Ro;

                case (Int32)PropertyIndex.CoefficientOfDeceleration:
                    return hRule.CoefficientOfDeceleration;

                case (Int32)PropertyIndex.GradeThreshold:
                    return hRule.GradeThreshold;

                case (Int32)PropertyIndex.GravityConstant:
                    return hRule.GravityConstant;

                case (Int32)PropertyIndex.MaxCoefficientOfDeceleration:
                    return hRule.MaxCoefficientOfDeceleration;

                case (Int32)PropertyIndex.ReactionTime:
                    return hRule.ReactionTime;

                case (Int32)PropertyIndex.RollingResistance_Res:
                    return hRule.RollingResistance_Res;

                case (Int32)PropertyIndex.SurfaceResistance_S:
                    return hRule.SurfaceResistance_S;

                case (Int32)PropertyIndex.AdditionalReactionTime_T:
                    return hRule.AdditionalReactionTime_T;

                case (Int32)PropertyIndex.VehicleMass_M:
                    return hRule.VehicleMass_M;

                case (Int32)PropertyIndex.VelocityInterval:
                    return hRule.VelocityInterval;
            }

            // Returned for an index that is not one of the double properties; a non-rule
            // instanceData has already returned 0.0 above.
            return 0.0;
        }

        /// <summary>
        /// Stores value into the rule member that matches the index, with each case returning at
        /// once. An unknown index or a non-rule instanceData changes nothing. No range or NaN check
        /// is made here, so the value goes straight to the rule.
        /// </summary>
        private static void SetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Double value)
        {
            SightVisibilitySectionNamedEntityRule hRule = instanceData as SightVisibilitySectionNamedEntityRule;
            if (hRule == null)
                return;

            Int32 prop = (Int32)propertyData;

            switch (prop)
            {
                case (Int32)PropertyIndex.AerodynamicCoefficient_Cx:
                    hRule.AerodynamicCoefficient_Cx = value;
                    return;

                case (Int32)PropertyIndex.AirMass_Ro:
                    hRule.AirMass_Ro = value;
                    return;

                case (Int32)PropertyIndex.CoefficientOfDeceleration:
                    hRule.CoefficientOfDeceleration = value;
                    return;

                case (Int32)PropertyIndex.GradeThreshold:
                    hRule.GradeThreshold = value;
                    return;

                case (Int32)PropertyIndex.GravityConstant:
                    hRule.GravityConstant = value;
                    return;

                case (Int32)PropertyIndex.MaxCoefficientOfDeceleration:
                    hRule.MaxCoefficientOfDeceleration = value;
                    return;

                case (Int32)PropertyIndex.ReactionTime:
                    hRule.ReactionTime = value;
                    return;

                case (Int32)PropertyIndex.RollingResistance_Res:
                    hRule.RollingResistance_Res = value;
                    return;

                case (Int32)PropertyIndex.SurfaceResistance_S:
                    hRule.SurfaceResistance_S = value;
                    return;

                case (Int32)PropertyIndex.AdditionalReactionTime_T:
                    hRule.AdditionalReactionTime_T = value;
                    return;

                case (Int32)PropertyIndex.VehicleMass_M:
                    hRule.VehicleMass_M = value;
                    return;

                case (Int32)PropertyIndex.VelocityInterval:
                    hRule.VelocityInterval = value;
                    return;
            }

            return;
        }
        #endregion GetDoubleDelegate and SetDoubleDelegate

        #region GetStringDelegate and SetStringDelegate
        /// <summary>
        /// Returns SettingsFile or EquationSettingsName by index; either may be null, which
        /// GetDescriptionIsNullDelegate reports separately. Any other index gets an empty string
        /// rather than null.
        /// </summary>
        private static String GetStringDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            Int32 prop = (Int32) propertyData;

            switch (prop)
                {
                case (Int32) PropertyIndex.SettingsFile:
                    return (instanceData as SightVisibilitySectionNamedEntityRule).SettingsFile;

                case (Int32) PropertyIndex.EquationSettingsName:
                    return (instanceData as SightVisibilitySectionNamedEntityRule).EquationSettingsName;
                default:
                    return String.Empty;
                }
            }

        /// <summary>
        /// Writes one of the two string members, passing null through unchanged, after which
        /// GetDescriptionIsNullDelegate reports that property as null; other indices are ignored.
        /// </summary>
        private static void SetStringDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, String value)
            {
            Int32 prop = (Int32) propertyData;

            switch (prop)
                {
                case (Int32) PropertyIndex.SettingsFile:
                    (instanceData as SightVisibilitySectionNamedEntityRule).SettingsFile = value;
                    return;

                case (Int32) PropertyIndex.EquationSettingsName:
                    (instanceData as SightVisibilitySectionNamedEntityRule).EquationSettingsName = value;
                    return;
                }
            return;
            }
        #endregion GetStringDelegate and SetStringDelegate

        #region GetOptionDelegate and SetOptionDelegate
        /// <summary>
        /// Hands out the OptionEntryHandle of the rule's current CalculationMethod or
        /// RoadCategorySetting. A non-rule instanceData or any other index yields a null handle, so
        /// the out parameter is assigned on every path.
        /// </summary>
        private static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
            {
            SightVisibilitySectionNamedEntityRule hRule = instanceData as SightVisibilitySectionNamedEntityRule;
            if (hRule == null)
                {
                optionEntryHandle = null;       
                return;
                }

            Int32 prop = (Int32) propertyData;

            switch (prop)
                {
                case (Int32) PropertyIndex.CalculationMethod:
                    {
                    OptionEntry<SightDistanceMethod> curOpt = hRule.CalculationMethod;
                    // Only the untyped handle leaves the binder; the typed
                    // OptionEntry<SightDistanceMethod> stays on the rule.
                    optionEntryHandle = curOpt.OptionEntryHandle;
                    return;
                    }

                case (Int32)PropertyIndex.RoadCategorySetting:
                {
                    OptionEntry<RoadCategory> curOpt = hRule.RoadCategorySetting;
                    optionEntryHandle = curOpt.OptionEntryHandle;
                    return;
                }
            }

            // Covers indices registered with other types, since the out parameter must be assigned
            // before returning.
            optionEntryHandle = null;
            return;
            }

        /// <summary>
        /// Wraps the incoming handle in a new typed OptionEntry and assigns it, so each call gives
        /// the rule a fresh OptionEntry object instead of changing the old one; other indices leave
        /// the rule untouched.
        /// </summary>
        private static void SetOptionDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            Int32 prop = (Int32) propertyData;

            switch (prop)
                {
                case (Int32) PropertyIndex.CalculationMethod:
                    (instanceData as SightVisibilitySectionNamedEntityRule).CalculationMethod = new OptionEntry<SightDistanceMethod> (value);
                    return;

                // The index alone decides which generic type the same handle is wrapped in:
                // SightDistanceMethod for CalculationMethod, RoadCategory here.
                case (Int32)PropertyIndex.RoadCategorySetting:
                    (instanceData as SightVisibilitySectionNamedEntityRule).RoadCategorySetting = new OptionEntry<RoadCategory>(value);
                    return;
                }
            return;
            }
        #endregion GetOptionDelegate and SetOptionDelegate
        }
    }
