/*
 * Describes ProfileByProjectingLinEnt3dSlopeRule to the lightweight EC layer. The Class getter
 * builds the class once, on top of the class held by ECBaseProfileByProjectingLineEnt3dRuleBinder,
 * wires the relationship-holder delegates and adds two option properties and one boolean property.
 * Each property carries a PropertyIndex value as its property data, and the getter and setter
 * delegates cast that value back to decide which rule member to read or write. The option
 * delegates move OptionEntryHandle values by wrapping or unwrapping OptionEntry<T>, while the
 * boolean delegates read and write the Value of IsSlopeDefinedForTarget.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public static class ECProfileByProjectingLinEnt3dSlopeRuleBinder
        {
        #region constants
        private const string CLASS_ProfileByProjectingLinEnt3dSlopeRule = "ProfileByProjectingLinEnt3dSlopeRule";
        private const string PROP_ProfileByProjectingLinEnt3dSlopeRule_SlopeDefinitionMethod = "SlopeDefinitionMethod";
        private const string PROP_ProfileByProjectingLinEnt3dSlopeRule_SlopeStyle = "SlopeStyle";
        private const string PROP_ProfileByProjectingLinEnt3dSlopeRule_SlopeDefinedForTarget = "SlopeDefinedForTarget";

        #endregion

        #region Binder Properties
        /// <summary>
        /// These values are stored as property data on each LightweightProperty and cast back in
        /// the delegates, so each value selects one rule member; a value with no matching case in a
        /// delegate falls to that delegate's default branch.
        /// </summary>
        private enum PropertyIndex
            {
            SlopeStyle = 6,
            SlopeDefinitionMethod = 7,
            SlopeDefinedForTarget = 8
            }

        /// <summary>
        /// Built lazily on the first read of Class and reused afterwards.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The lambda is the factory the class calls to get a new rule instance, and
                    // the second argument makes this class derive from the one
                    // ECBaseProfileByProjectingLineEnt3dRuleBinder holds.
                    m_class = ModelLightweightClass.Create(CLASS_ProfileByProjectingLinEnt3dSlopeRule, ECBaseProfileByProjectingLineEnt3dRuleBinder.Class, () => { return ProfileByProjectingLinEnt3dSlopeRule.Create(); });
                    // Routes relationship navigation to GetObjectHolder and SetObjectHolder below,
                    // which act only on the VariableSlopeDefinitionEntity relationship.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    ECHelpers.SetRuleShouldBePersistedInMasterModel(m_class);

                    // One option type, and so one pair of delegates, serves both option
                    // properties; the PropertyIndex given to each property is what tells them
                    // apart inside the delegates.
                    LightweightOptionType.ValueDelegate valDel = GetOptionDelegate;
                    LightweightOptionType.SetDelegate setDel = SetOptionDelegate;
                    var optionType = new LightweightOptionType(valDel, setDel);

                    LightweightProperty prop = new LightweightProperty(PROP_ProfileByProjectingLinEnt3dSlopeRule_SlopeDefinitionMethod, optionType, PropertyIndex.SlopeDefinitionMethod);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_ProfileByProjectingLinEnt3dSlopeRule_SlopeStyle, optionType, PropertyIndex.SlopeStyle);
                    m_class.Add(prop);

                    // Boolean type backed by GetBoolDelegate and SetBoolDelegate, used only for
                    // SlopeDefinedForTarget.
                    LightweightBooleanType.ValueDelegate valDelB = GetBoolDelegate;
                    LightweightBooleanType.SetDelegate setDelB = SetBoolDelegate;
                    var boolType = new LightweightBooleanType(valDelB, setDelB);

                    prop = new LightweightProperty(PROP_ProfileByProjectingLinEnt3dSlopeRule_SlopeDefinedForTarget, boolType, PropertyIndex.SlopeDefinedForTarget);
                    m_class.Add(prop);

                    }

                return m_class;
                }
            }
        #endregion

        #region PlainECObject
        /// <summary>
        /// Returns the rule's VariableSlopeDefinitionEntityHolder when the relationship class name
        /// matches exactly; for any other relationship it returns null, because holder is never
        /// assigned.
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
            {
            ProfileByProjectingLinEnt3dSlopeRule profileRule = instance as ProfileByProjectingLinEnt3dSlopeRule;
            IObjectHolder holder = null;

            if (relation.RelationshipClass.Name == "ProfileByProjectingLinEnt3dSlopeRule__VariableSlopeDefinitionEntity")
                {
                return profileRule.VariableSlopeDefinitionEntityHolder;
                }

            return holder;
            }

        /// <summary>
        /// Stores the given holder on the rule for the matching relationship; any other
        /// relationship name is ignored and the rule is left unchanged.
        /// </summary>
        static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder)
            {
            ProfileByProjectingLinEnt3dSlopeRule profileRule = instance as ProfileByProjectingLinEnt3dSlopeRule;

            if (relation.RelationshipClass.Name == "ProfileByProjectingLinEnt3dSlopeRule__VariableSlopeDefinitionEntity")
                {
                profileRule.VariableSlopeDefinitionEntityHolder = holder;
                }

            }

        /// <summary>
        /// Hands back the OptionEntryHandle of the rule member chosen by the PropertyIndex in
        /// propertyData. SlopeStyle reads SlopeStyleForPersist and SlopeDefinitionMethod reads
        /// SlopeDefnitionMethod; any other index, including SlopeDefinedForTarget, gets a null
        /// handle. arrayIndex and propVal are not used.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            ProfileByProjectingLinEnt3dSlopeRule profileByModelLinearEntityToProjectRule = instanceData as ProfileByProjectingLinEnt3dSlopeRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.SlopeStyle:
                  {
                OptionEntry<ComplexSlopeStyle> option = profileByModelLinearEntityToProjectRule.SlopeStyleForPersist;
                optionEntryHandle = option.OptionEntryHandle;
                return;
                  }
                case PropertyIndex.SlopeDefinitionMethod:
                    {
                OptionEntry<SlopeDefinitionMethod> option = profileByModelLinearEntityToProjectRule.SlopeDefnitionMethod;
                optionEntryHandle = option.OptionEntryHandle;
                return;
                    }
                default:
                    // The out parameter must be assigned on every path, so an unknown index yields
                    // null.
                    optionEntryHandle = null;
                    return;

                }
            }



        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry of the matching enum type and assigns it
        /// to the rule member; an index without an option member is ignored.
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, OptionEntryHandle value)
            {
            ProfileByProjectingLinEnt3dSlopeRule profileByModelLinearEntityToProjectRule = instanceData as ProfileByProjectingLinEnt3dSlopeRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.SlopeStyle:
                    {
                    profileByModelLinearEntityToProjectRule.SlopeStyleForPersist = new OptionEntry<ComplexSlopeStyle>(value);
                    return;
                    }

                case PropertyIndex.SlopeDefinitionMethod:
                    {
                    profileByModelLinearEntityToProjectRule.SlopeDefnitionMethod = new OptionEntry<SlopeDefinitionMethod>(value);
                    return;
                    }

                    default:
                    return;
                }
            }
        #endregion

        #region BooleanBindings
        /// <summary>
        /// Returns the current Value of IsSlopeDefinedForTarget for the SlopeDefinedForTarget index
        /// and false for any other index.
        /// </summary>
        private static Boolean GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            ProfileByProjectingLinEnt3dSlopeRule profileByModelLinearEntityToProjectRule = instanceData as ProfileByProjectingLinEnt3dSlopeRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.SlopeDefinedForTarget:
                    {
                bool IsDefinedForTarget = profileByModelLinearEntityToProjectRule.IsSlopeDefinedForTarget.Value;
                return IsDefinedForTarget;
                    }
                default:
                    {
                return false;
                    }
                }
            }

        /// <summary>
        /// Writes the value into IsSlopeDefinedForTarget.Value on the object the rule already holds
        /// instead of assigning a new object; other indices do nothing.
        /// </summary>
        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, bool value)
            {
            ProfileByProjectingLinEnt3dSlopeRule profileByModelLinearEntityToProjectRule = instanceData as ProfileByProjectingLinEnt3dSlopeRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.SlopeDefinedForTarget:
                    {
                    profileByModelLinearEntityToProjectRule.IsSlopeDefinedForTarget.Value = value;
                    return;
                    }
                default:
                    {
                    return;
                    }
                }
            }

        #endregion BoolBindings
        }
    }
