/*
 * Registers the lightweight EC class for ProfileBy2LinearEnt3dTransitionRule on top of the base
 * profile entity rule class, and gives it one boolean property, QuickTransitionMethod. The Class
 * getter builds the class once and keeps it in a static field. Reads and writes of the property go
 * through GetBoolDelegate and SetBoolDelegate. Both find the rule from the instance object and
 * choose the field by the PropertyIndex tag bound to the property.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The ProfileBy2LinearEnt3dTransitionRule CIF custom class
    /// </summary>
    public class ECProfileBy2LinearEnt3dTransitionRuleBinder
    {
        const string CLASS_ProfileBy2LinearEnt3dTransitionRule = "ProfileBy2LinearEnt3dTransitionRule";

        /// <summary>
        /// Cached class. It stays null until Class is first read, which fills it; every later read
        /// returns that same object.
        /// </summary>
        static private ModelLightweightClass m_class;

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // ECBaseProfileEntityRuleBinder.Class is evaluated as an argument, so the
                    // parent class is built before this derived class is created. The rule's
                    // Create method is handed over as the factory for new instances.
                    m_class = ModelLightweightClass.Create<ProfileBy2LinearEnt3dTransitionRule>(CLASS_ProfileBy2LinearEnt3dTransitionRule, ECBaseProfileEntityRuleBinder.Class, ProfileBy2LinearEnt3dTransitionRule.Create);

                    // Flags the class so its rules are persisted in the master model; this happens
                    // once, together with the class creation.
                    ECHelpers.SetRuleShouldBePersistedInMasterModel(m_class);

#pragma warning disable CS0612 // Type or member is obsolete
                    LightweightEntryStructType<BoolEntry>.ValueDelegate valueDel = new LightweightEntryStructType<BoolEntry>.ValueDelegate(ECProfileBy2LinearEnt3dTransitionRuleBinder.GetBoolDelegate);
                    LightweightEntryStructType<BoolEntry>.SetDelegate setDel = new LightweightEntryStructType<BoolEntry>.SetDelegate(ECProfileBy2LinearEnt3dTransitionRuleBinder.SetBoolDelegate);


                    LightweightEntryStructType<BoolEntry> boolType = new LightweightEntryStructType<BoolEntry>(valueDel, setDel);
#pragma warning restore CS0612 // Type or member is obsolete

                    const string PROP_ProfileBy2LinearEnt3dTransitionRule_QuickTransitionMethod = "QuickTransitionMethod";
                    // PropertyIndex.QuickTransitionMethod is the tag both delegates compare the
                    // cast propertyData against. With any other tag, the getter reports false and
                    // the setter does nothing.
                    LightweightProperty prop = new LightweightProperty(PROP_ProfileBy2LinearEnt3dTransitionRule_QuickTransitionMethod, boolType, PropertyIndex.QuickTransitionMethod);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

#pragma warning disable CS0612 // Type or member is obsolete
        private static void GetBoolDelegate(out BoolEntry entry, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
#pragma warning restore CS0612 // Type or member is obsolete
        {
            ProfileBy2LinearEnt3dTransitionRule profileBy2LinearEnt3dTransitionRule = instanceData as ProfileBy2LinearEnt3dTransitionRule;
            if (PropertyIndex.QuickTransitionMethod == (PropertyIndex)propertyData)
            {
                // Returns the rule's own stored entry for the flag.
                entry = profileBy2LinearEnt3dTransitionRule.QuickTransitionMethod;
            }
            else
            {
                entry = new BoolEntry(false);
            }
        }

        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, BoolEntry value)
        {
            ProfileBy2LinearEnt3dTransitionRule profileBy2LinearEnt3dTransitionRule = (instanceData as ProfileBy2LinearEnt3dTransitionRule);
            if (PropertyIndex.QuickTransitionMethod == (PropertyIndex)propertyData)
            {
                // Copies only the boolean into the rule's existing entry rather than replacing the
                // entry, so the rule keeps its BoolEntry object.
                profileBy2LinearEnt3dTransitionRule.QuickTransitionMethod.Value = value.Value;
            }
        }

        //------------------------- PropertyIndices -------------------------
        enum PropertyIndex
        {
            /// <summary>
            /// Sole tag, value 1; both delegates cast propertyData back to this enum before
            /// comparing.
            /// </summary>
            QuickTransitionMethod = 1
        }
    }
}
