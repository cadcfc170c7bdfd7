/*
 * Builds the lightweight EC class for the superelevation section rule the first time Class is
 * read, and caches it in a static field. The class derives from the enhanced-rule binder's class.
 * It adds string properties whose property data is a PropertyIndex value, and it registers holder
 * delegates. At run time the EC layer calls the shared string delegates with that data, and they
 * cast it back to the enum to choose which field of the rule to read or write. The holder
 * delegates map a relationship class name and direction to one of the rule's holder fields.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    /// <summary>
    /// Binds the section rule, exposing six string properties and holders for three relationships.
    /// </summary>
    internal class ECSuperElevationSectionNamedEntityRuleBinder
    {
        /// <summary>
        /// These indices are shared by every property through one string type, so the get and set
        /// switches must cover each value.
        /// </summary>
        enum PropertyIndex
        {
            RuleFile = 0,
            DesignSpeed = 1,
            PivotMethod = 2,
            ESelection = 3,
            LSelection = 4,
            /// <summary>
            /// UserVariables is the highest index. A new property also needs its own name constant
            /// and its own Add call in Class.
            /// </summary>
            UserVariables = 5
        };
        /// <summary>
        /// Null until Class is first read; from then on every read returns this same instance.
        /// </summary>
        static ModelLightweightClass m_class = null;

        /// <summary>
        /// Name given to the created class. The property names below all carry the
        /// SuperElevationSectionNamedEntity_ prefix, while the fields they reach on the rule do
        /// not.
        /// </summary>
        const string CLASS_SuperSectionEntityRule = "SuperElevationSectionNamedEntityRule";
        const string PROP_SuperElevationSectionNamedEntity_RuleFile = "SuperElevationSectionNamedEntity_RuleFile";
        const string PROP_SuperElevationSectionNamedEntity_DesignSpeed = "SuperElevationSectionNamedEntity_DesignSpeed";
        const string PROP_SuperElevationSectionNamedEntity_PivotMethod = "SuperElevationSectionNamedEntity_PivotMethod";
        const string PROP_SuperElevationSectionNamedEntity_ESelection = "SuperElevationSectionNamedEntity_ESelection";
        const string PROP_SuperElevationSectionNamedEntity_LSelection = "SuperElevationSectionNamedEntity_LSelection";
        const string PROP_SuperElevationSectionNamedEntity_UserVariables = "SuperElevationSectionNamedEntity_UserVariables";

        /// <summary>
        /// Private, so the binder is used only through its static Class property.
        /// </summary>
        private ECSuperElevationSectionNamedEntityRuleBinder ()
        {
        }

        public static Objects.ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Reading ECClassBinder<ECEnhancedRuleBinder>.Class here makes sure the base
                    // class exists before this one is created, and Create is handed over as the
                    // factory for new instances.
                    m_class = ModelLightweightClass.Create<SuperElevationSectionNamedEntityRule> (CLASS_SuperSectionEntityRule,
                                                ECClassBinder<ECEnhancedRuleBinder>.Class, SuperElevationSectionNamedEntityRule.Create);

                    // One LightweightStringType instance serves all six properties, and the
                    // property index tells them apart inside the delegates.
                    LightweightStringType txtType = new LightweightStringType (GetStringDelegate, SetStringDelegate);
                    // One variable is reused: each property is added to the class before the next
                    // one replaces it.
                    LightweightProperty txtProp = null;

                    // Worked case: RuleFile gets property data 0. A later read of this property
                    // reaches GetStringDelegate with propertyData 0, which becomes
                    // PropertyIndex.RuleFile and returns the rule's RuleFile field.
                    txtProp = new LightweightProperty (PROP_SuperElevationSectionNamedEntity_RuleFile, txtType, (int)PropertyIndex.RuleFile);
                    m_class.Add (txtProp);

                    txtProp = new LightweightProperty (PROP_SuperElevationSectionNamedEntity_DesignSpeed, txtType, (int)PropertyIndex.DesignSpeed);
                    m_class.Add (txtProp);

                    txtProp = new LightweightProperty (PROP_SuperElevationSectionNamedEntity_PivotMethod, txtType, (int)PropertyIndex.PivotMethod);
                    m_class.Add (txtProp);

                    txtProp = new LightweightProperty (PROP_SuperElevationSectionNamedEntity_ESelection, txtType, (int)PropertyIndex.ESelection);
                    m_class.Add (txtProp);

                    txtProp = new LightweightProperty (PROP_SuperElevationSectionNamedEntity_LSelection, txtType, (int)PropertyIndex.LSelection);
                    m_class.Add (txtProp);
                    
                    txtProp = new LightweightProperty (PROP_SuperElevationSectionNamedEntity_UserVariables, txtType, (int)PropertyIndex.UserVariables);
                    m_class.Add (txtProp);

                    // Holders are registered after the properties, and the same two delegates
                    // answer for every relationship of this class.
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }
        /// <summary>
        /// Returns the field selected by propertyData. arrayIndex and propVal are not used, since
        /// every property is a single string.
        /// </summary>
        static string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // propertyData holds the boxed int from registration, which unboxes directly to
            // PropertyIndex because the enum's underlying type is int.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.RuleFile:
                    {
                        return (instanceData as SuperElevationSectionNamedEntityRule).RuleFile;
                    }
                case PropertyIndex.DesignSpeed:
                    {
                        return (instanceData as SuperElevationSectionNamedEntityRule).DesignSpeed;
                    }
                case PropertyIndex.PivotMethod:
                    {
                        return (instanceData as SuperElevationSectionNamedEntityRule).PivotMethod;
                    }
                case PropertyIndex.ESelection:
                    {
                        return (instanceData as SuperElevationSectionNamedEntityRule).ESelection;
                    }
                case PropertyIndex.LSelection:
                    {
                        return (instanceData as SuperElevationSectionNamedEntityRule).LSelection;
                    }
                case PropertyIndex.UserVariables:
                    {
                        // The EC property UserVariables maps to RuntimeVariables on the rule.
                        return (instanceData as SuperElevationSectionNamedEntityRule).RuntimeVariables;
                    }
            }
            // Unknown indices read as an empty string, while known ones may return null.
            return string.Empty;
        }

        /// <summary>
        /// Writes value to the selected field as given, with no parsing or checking, so DesignSpeed
        /// and the other fields keep whatever text arrives. An index with no case changes nothing.
        /// </summary>
        static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.RuleFile:
                    {
                        (instanceData as SuperElevationSectionNamedEntityRule).RuleFile = value;
                    }
                    break;


                case PropertyIndex.DesignSpeed:
                    {
                        (instanceData as SuperElevationSectionNamedEntityRule).DesignSpeed = value;
                    }
                    break;
                case PropertyIndex.PivotMethod:
                    {
                        (instanceData as SuperElevationSectionNamedEntityRule).PivotMethod = value;
                    }
                    break;
                case PropertyIndex.ESelection:
                    {
                        (instanceData as SuperElevationSectionNamedEntityRule).ESelection = value;
                    }
                    break;
                case PropertyIndex.LSelection:
                    {
                        (instanceData as SuperElevationSectionNamedEntityRule).LSelection = value;
                    }
                    break;
                case PropertyIndex.UserVariables:
                    {
                        (instanceData as SuperElevationSectionNamedEntityRule).RuntimeVariables = value;
                    }
                    break;
            }
        }

        /// <summary>
        /// Returns the holder for the given relationship end. It returns null when the instance is
        /// not a section rule, when the relationship name is not listed, or when the direction does
        /// not match.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
        {
            SuperElevationSectionNamedEntityRule targetObj = instance as SuperElevationSectionNamedEntityRule;
            if (null != targetObj)
            {
                // The rule links backward to its section, forward to its name set, and to a
                // partial horizontal rule.
                switch (relation.RelationshipClass.Name)
                {
                    case "SuperElevationSection__SuperElevationSectionRule":
                        // Only the backward end belongs to the rule, while the section entity's
                        // binder answers the forward end of this same relationship.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            return targetObj.TargetSuperElevationSectionNamedEntityHolder;
                        break;
                    case "SuperElevationSectionRule__SuperElevationNameSet":
                        // The rule is the source of the name-set relationship, so only the forward
                        // end gets a holder.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            return targetObj.SuperElevationNamedEntitySetHolder;
                        break;
                    // The partial horizontal rule holder is returned for both directions, unlike
                    // the other two relationships.
                    case "SuperElevationSectionRule__LinElemToLinElemStartEndDistanceRule_Partial":
                        return targetObj.PartialHorizontalRuleHolder;
                }
            }
            return null;
        }

        /// <summary>
        /// Mirrors GetObjectHolder: each name and direction that returns a holder there is the one
        /// that stores it here, and any other combination leaves the rule unchanged.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            SuperElevationSectionNamedEntityRule targetObj = instance as SuperElevationSectionNamedEntityRule;
            if (null != targetObj)
            {
                switch (relation.RelationshipClass.Name)
                {
                    case "SuperElevationSection__SuperElevationSectionRule":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            targetObj.TargetSuperElevationSectionNamedEntityHolder = holder;
                        break;
                    case "SuperElevationSectionRule__SuperElevationNameSet":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            targetObj.SuperElevationNamedEntitySetHolder = holder;
                        break;
                    // As in GetObjectHolder, this holder is set for both directions.
                    case "SuperElevationSectionRule__LinElemToLinElemStartEndDistanceRule_Partial":
                        targetObj.PartialHorizontalRuleHolder = holder;
                        break;
                }
            }
        }
    }
}
