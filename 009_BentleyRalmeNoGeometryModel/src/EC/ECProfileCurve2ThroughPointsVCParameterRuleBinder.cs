/*
 * Describes the concrete lightweight EC class "ProfileCurve2ThroughPointsVCParameterRule", derived
 * from ECProfileCurve2ThroughPointsRuleBinder.Class and created through
 * ProfileCurve2ThroughPointsVCParameterRule.Create. It adds one option property,
 * SolutionSelection, backed by the rule's SolutionSelect member. The Class getter builds and
 * caches the class once. Reads and writes of the property go through GetOptionDelegate and
 * SetOptionDelegate, which check the PropertyIndex stored with it.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Binder for ProfileCurve2ThroughPointsVCParameterRule
    /// </summary>
    public class ECProfileCurve2ThroughPointsVCParameterRuleBinder
        {
        static ModelLightweightClass m_class;
        const string CLASS_ProfileCurve2ThroughPointsVCParameterRule = "ProfileCurve2ThroughPointsVCParameterRule";
        const string PROP_ProfileCurve2ThroughPointsVCParameterRule_SolutionSelection = "SolutionSelection";

        public static ModelLightweightClass Class
            {
            get 
                {
                // Built once. The parent class is fetched first, which in turn builds the curve
                // base class chain if needed.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<ProfileCurve2ThroughPointsVCParameterRule>
                                                    ( 
                                                    CLASS_ProfileCurve2ThroughPointsVCParameterRule,
                                                    ECProfileCurve2ThroughPointsRuleBinder.Class,
                                                    ProfileCurve2ThroughPointsVCParameterRule.Create
                                                    );

                    LightweightOptionType.ValueDelegate ValueDelegate = new LightweightOptionType.ValueDelegate (GetOptionDelegate);
                    LightweightOptionType.SetDelegate SetDelegate = new LightweightOptionType.SetDelegate (SetOptionDelegate);
                    
                    var lwOptionType = new LightweightOptionType (ValueDelegate, SetDelegate);
                    // The EC property is named SolutionSelection while the rule member is
                    // SolutionSelect; the delegates connect the two.
                    LightweightProperty property = new LightweightProperty (PROP_ProfileCurve2ThroughPointsVCParameterRule_SolutionSelection, lwOptionType, PropertyIndex.SolutionSelection);
                    m_class.Add (property);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Returns the handle of the rule's current SolutionSelect entry, or null for any other
        /// index. instanceData must be a ProfileCurve2ThroughPointsVCParameterRule, otherwise the
        /// as cast gives null and the access throws.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            if ((PropertyIndex)propertyData == PropertyIndex.SolutionSelection)
                optionEntryHandle = (instanceData as ProfileCurve2ThroughPointsVCParameterRule).SolutionSelect.OptionEntryHandle;
            else
                optionEntryHandle = null;
            }

        /// <summary>
        /// Replaces SolutionSelect with a new
        /// OptionEntry&lt;ProfileCurve2ThroughPointsRule.SolutionSelection&gt; built from the
        /// handle. Any other index leaves the rule unchanged.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            if ((PropertyIndex)propertyData == PropertyIndex.SolutionSelection)
                (instanceData as ProfileCurve2ThroughPointsVCParameterRule).SolutionSelect = new OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>(value);
            }

        /// <summary>
        /// SolutionSelection = 1 is the tag stored with the property and compared in both
        /// delegates.
        /// </summary>
        enum PropertyIndex
            {
            SolutionSelection = 1,
            }
        }
    }
