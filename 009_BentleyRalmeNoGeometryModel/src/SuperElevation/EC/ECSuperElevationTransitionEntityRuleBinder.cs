/*
 * Describes SuperElevationTransitionEntityRule objects to the lightweight EC layer so their values
 * can be read and written as named EC properties. The Class property builds a
 * ModelLightweightClass once and registers fourteen properties, each tagged with a PropertyIndex
 * value. Each property is bound to the boolean, double, option or string delegate pair for its
 * value type. Those delegates read propertyData as the tag and switch on it to reach the matching
 * member of the rule. ConvertUnits rescales the rule's length values, and the object-holder
 * delegates link a rule to its target transition through one named relationship.
 */
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
    {
    /// <summary>
    /// Class used to bind ECSuperElevationTransitionEntityRule to our generalized EC structure
    /// </summary>
    internal class ECSuperElevationTransitionEntityRuleBinder
        {
        /// <summary>
        /// The class
        /// </summary>
        private static ModelLightweightClass m_class = null;

        #region constants
        /// <summary>
        /// The class name is given to ModelLightweightClass.Create and each property name to one
        /// LightweightProperty below, so editing a string changes the EC name while the C# member
        /// it maps to stays the same.
        /// </summary>
        private const string CLASS_SuperTransitionEntityRule = "SuperTransitionEntityRule";
        private const string PROP_SuperTransitionEntity_TransitionType = "SuperTransitionEntity_TransitionType";
        private const string PROP_SuperTransitionEntity_PivotEdge = "SuperTransitionEntity_PivotEdge";
        private const string PROP_SuperTransitionEntity_NonLinearCurveLength = "SuperTransitionEntity_NonLinearCurveLength";
        private const string PROP_SuperTransitionEntity_PointType = "SuperTransitionEntity_PointType";
        private const string PROP_SuperTransitionEntity_DistanceConstriantType = "SuperTransitionEntity_DistanceConstriantType";
        private const string PROP_SuperTransitionEntity_SlopeConstriantType = "SuperTransitionEntity_SlopeConstriantType";
        private const string PROP_SuperTransitionEntity_Ignore = "SuperTransitionEntity_Ignore";
        private const string PROP_SuperTransitionEntity_Rule_CrossSlope = "SuperTransitionEntity_Rule_CrossSlope";
        private const string PROP_SuperTransitionEntity_Rule_Distance = "SuperTransitionEntity_Rule_Distance";
        private const string PROP_SuperTransitionEntity_Rule_Ignore = "SuperTransitionEntity_Rule_Ignore";
        private const string PROP_SuperTransitionEntity_Rule_IsLeftPivot = "SuperTransitionEntity_Rule_IsLeftPivot";
        private const string PROP_SuperTransitionEntity_Rule_NonLinearCurveLength = "SuperTransitionEntity_Rule_NonLinearCurveLength";
        private const string PROP_SuperTransitionEntity_Rule_PointType = "SuperTransitionEntity_Rule_PointType";
        private const string PROP_SuperTransitionEntity_Rule_TransitionType = "SuperTransitionEntity_Rule_TransitionType";
        #endregion constants

        /// <summary>
        /// Initializes a new instance of the <see cref="ECSuperElevationTransitionEntityRuleBinder"/> class.
        /// </summary>
        private ECSuperElevationTransitionEntityRuleBinder()
            {
            }

        /// <summary>
        /// Gets the class.
        /// </summary>
        /// <value>
        /// The class.
        /// </value>
        public static ModelLightweightClass Class
            {
            // Builds the class on first access only, while m_class is still null; later calls skip
            // the registration and return the cached instance.
            get
                {
                if (null == m_class)
                    {
                    // The generic argument and the Create factory tie this EC class to
                    // SuperElevationTransitionEntityRule, the type every delegate below casts
                    // instanceData to.
                    m_class = ModelLightweightClass.Create<SuperElevationTransitionEntityRule>(
                                                                                               CLASS_SuperTransitionEntityRule,
                                                                                               ECBaseConstrainedPointOwnerRuleBinder.Class,
                                                                                               SuperElevationTransitionEntityRule.Create);

                    // One type object serves all three boolean properties. The PropertyIndex given
                    // as the third argument is what the shared delegates switch on, so each index
                    // here needs a case in GetBooleanDelegate and SetBooleanDelegate; without one,
                    // reads return false and writes are dropped.
                    LightweightBooleanType booleanType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Ignore,  booleanType, PropertyIndex.Ignore));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Rule_Ignore,  booleanType, PropertyIndex.RuleIgnoreFlag));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Rule_IsLeftPivot,  booleanType, PropertyIndex.RuleIsLeftEdgePivotFlag));

                    // The four double properties share one delegate pair; ConvertUnits scales
                    // three of them and leaves RuleCrossSlope alone.
                    LightweightDoubleType doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_NonLinearCurveLength,  doubleType, PropertyIndex.NonLinearCurveLength));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Rule_CrossSlope,  doubleType, PropertyIndex.RuleCrossSlope));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Rule_Distance,  doubleType, PropertyIndex.RuleDistance));
    
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Rule_NonLinearCurveLength,  doubleType, PropertyIndex.RuleNonLinearCurveLength));

                    // The option properties hold enum choices as OptionEntry values, which are
                    // exchanged with EC as OptionEntryHandle.
                    LightweightOptionType optionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_TransitionType, optionType, PropertyIndex.TransitionType));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_PivotEdge, optionType, PropertyIndex.PivotEdge));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_PointType, optionType, PropertyIndex.PointType));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_DistanceConstriantType, optionType, PropertyIndex.DistanceConstriantType));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_SlopeConstriantType, optionType, PropertyIndex.SlopeConstriantType));

                    // RulePointType and RuleTransitionType are plain strings, separate from the
                    // option-typed PointType and TransitionType registered above, and no code here
                    // keeps the two in step.
                    LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Rule_PointType,  stringType, PropertyIndex.RulePointType));
                    m_class.Add(new LightweightProperty(PROP_SuperTransitionEntity_Rule_TransitionType,  stringType, PropertyIndex.RuleTransitionType));

                    // Note the argument order, setter first and getter second; both delegates
                    // filter on the same relationship name and direction.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Multiplies the three length values in place by the coordinate scale factor, e.g. a
        /// factor of 1000 turns a RuleDistance of 2.5 into 2500, and a second call would scale
        /// again. instanceData must be a SuperElevationTransitionEntityRule, otherwise the as-cast
        /// gives null and the first statement throws NullReferenceException.
        /// </summary>
        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
            {
            (instanceData as SuperElevationTransitionEntityRule).NonLinearCurveLength *= conversionInfo.CoordinateScaleFactor;
            (instanceData as SuperElevationTransitionEntityRule).RuleDistance *= conversionInfo.CoordinateScaleFactor;
            (instanceData as SuperElevationTransitionEntityRule).RuleNonLinearCurveLength *= conversionInfo.CoordinateScaleFactor;
            // Changed is reported on every call, even when the factor is 1.
            return ConversionResult.Changed;
            }

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            // propertyData is the PropertyIndex attached to the property at registration;
            // instanceData is expected to be a SuperElevationTransitionEntityRule, as in every
            // delegate here.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Ignore:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).Ignore;
                    }

                case PropertyIndex.RuleIgnoreFlag:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).RuleIgnoreFlag;
                    }

                case PropertyIndex.RuleIsLeftEdgePivotFlag:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).RuleIsLeftEdgePivotFlag;
                    }
                }
            // default(bool) is false, so an index without a boolean case reads as false rather
            // than raising an error.
            return default(bool);
            }

        /// <summary>
        /// Sets the item.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        /// <param name="value">The value.</param>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
            {
            // Any index outside the three boolean cases leaves the rule unchanged without any
            // error.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Ignore:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).Ignore = value;
                    break;
                    }

                case PropertyIndex.RuleIgnoreFlag:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).RuleIgnoreFlag = value;
                    break;
                    }

                case PropertyIndex.RuleIsLeftEdgePivotFlag:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).RuleIsLeftEdgePivotFlag = value;
                    break;
                    }
                }
            }
        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            // Returns the stored value as it is, with no unit conversion; an index without a
            // double case reads as 0.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.NonLinearCurveLength:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).NonLinearCurveLength;
                    }

                case PropertyIndex.RuleCrossSlope:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).RuleCrossSlope;
                    }

                case PropertyIndex.RuleDistance:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).RuleDistance;
                    }

                case PropertyIndex.RuleNonLinearCurveLength:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).RuleNonLinearCurveLength;
                    }
                }
            return default(double);
            }

        /// <summary>
        /// Sets the item.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        /// <param name="value">The value.</param>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, double value)
            {
            // Stores the value with no range check or unit conversion; indexes other than the four
            // double cases are ignored.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.NonLinearCurveLength:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).NonLinearCurveLength = value;
                    break;
                    }

                case PropertyIndex.RuleCrossSlope:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).RuleCrossSlope = value;
                    break;
                    }

                case PropertyIndex.RuleDistance:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).RuleDistance = value;
                    break;
                    }

                case PropertyIndex.RuleNonLinearCurveLength:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).RuleNonLinearCurveLength = value;
                    break;
                    }
                }
            }


        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="outHandle">The out handle.</param>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        private static void GetOptionDelegate(out OptionEntryHandle outHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            // The out parameter must be assigned on every path, so the default case sets null for
            // any index that is not an option property.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TransitionType:
                    {
                    // Each case returns the OptionEntryHandle carried by the matching OptionEntry
                    // member of the rule.
                    outHandle = (instanceData as SuperElevationTransitionEntityRule).TransitionType.OptionEntryHandle;
                    break;
                    }

                case PropertyIndex.PivotEdge:
                    {
                    outHandle = (instanceData as SuperElevationTransitionEntityRule).PivotEdge.OptionEntryHandle;
                    break;
                    }

                case PropertyIndex.PointType:
                    {
                    outHandle = (instanceData as SuperElevationTransitionEntityRule).PointType.OptionEntryHandle;
                    break;
                    }

                case PropertyIndex.DistanceConstriantType:
                    {
                    outHandle = (instanceData as SuperElevationTransitionEntityRule).DistanceConstraintTypeEntry.OptionEntryHandle;
                    break;
                    }

                case PropertyIndex.SlopeConstriantType:
                    {
                    outHandle = (instanceData as SuperElevationTransitionEntityRule).SlopeConstraintTypeEntry.OptionEntryHandle;
                    break;
                    }

               default:
                    {
                    outHandle = null;
                    break;
                    }

                }

            }

        /// <summary>
        /// Sets the item.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        /// <param name="value">The value.</param>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, OptionEntryHandle value)
            {
            // Each case wraps the incoming handle in a new OptionEntry of the member's own enum
            // type and replaces the previous entry object rather than changing it; an index
            // without a case is ignored.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TransitionType:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).TransitionType = new OptionEntry<SuperElevationTransitionType>(value);
                    break;
                    }
                case PropertyIndex.PivotEdge:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).PivotEdge = new OptionEntry<PivotEdgeType>(value);
                    break;
                    }

                case PropertyIndex.PointType:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).PointType = new OptionEntry<RDSuperPointType>(value);
                    break;
                    }

                case PropertyIndex.DistanceConstriantType:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).DistanceConstraintTypeEntry = new OptionEntry<SuperElevationDistanceConstraintType>(value);
                    break;
                    }

                case PropertyIndex.SlopeConstriantType:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).SlopeConstraintTypeEntry = new OptionEntry<SuperElevationSlopeConstraintType>(value);
                    break;
                    }


                }
            }

        /// <summary>
        /// Tags passed as propertyData to each LightweightProperty. The delegates only compare
        /// tags, so a new property needs both a value here and a case in the delegate pair for its
        /// value type.
        /// </summary>
        private enum PropertyIndex
            {
            TransitionType,
            PivotEdge,
            NonLinearCurveLength,
            PointType,
            DistanceConstriantType,
            SlopeConstriantType,
            Ignore,
            RuleCrossSlope,
            RuleDistance,
            RuleIgnoreFlag,
            RuleIsLeftEdgePivotFlag,
            RuleNonLinearCurveLength,
            RulePointType,
            RuleTransitionType

            }


        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            // A null held by the rule is passed through unchanged; string.Empty is returned only
            // for an index without a string case.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.RulePointType:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).RulePointType;
                    }

                case PropertyIndex.RuleTransitionType:
                    {
                    return (instanceData as SuperElevationTransitionEntityRule).RuleTransitionType;
                    }
                }
            return string.Empty;
            }

        /// <summary>
        /// Sets the item.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        /// <param name="value">The value.</param>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
            {
            // Stores the string unchanged, including null or empty, and does not check it against
            // the option-typed PointType or TransitionType.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.RulePointType:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).RulePointType = value;
                    break;
                    }

                case PropertyIndex.RuleTransitionType:
                    {
                    (instanceData as SuperElevationTransitionEntityRule).RuleTransitionType = value;
                    break;
                    }
                }
            }

        /// <summary>
        /// Gets the object holder.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            // Only the relationship class named
            // SuperElevationTransition__SuperElevationTransitionRule, followed in the Backward
            // direction, maps to the rule's TargetSuperElevationTransitionEntityHolder; any other
            // relationship, direction or instance type yields null.
            if (null != (instance as SuperElevationTransitionEntityRule)
                && relation.RelationshipClass.Name == "SuperElevationTransition__SuperElevationTransitionRule"
                && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward
                )
                {
                return (instance as SuperElevationTransitionEntityRule).TargetSuperElevationTransitionEntityHolder;
                }
            return null;
            }

        /// <summary>
        /// Sets the object holder.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        /// <param name="holder">The holder.</param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            // Applies the same three checks as GetObjectHolder, so a holder stored here is the one
            // GetObjectHolder returns for that relationship; in every other case the holder is
            // discarded.
            if (null != (instance as SuperElevationTransitionEntityRule)
                && relation.RelationshipClass.Name == "SuperElevationTransition__SuperElevationTransitionRule"
                && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward
                )
                {
                (instance as SuperElevationTransitionEntityRule).TargetSuperElevationTransitionEntityHolder = holder;
                }
            }
        }
    }
