/*
 * Describes the abstract lightweight EC class "ProfileCurveBaseRule", built on
 * ECBaseGeometricRuleBinder.Class, which the two-point and high/low-point curve binders use as
 * their parent. It registers one option property, CurveGeometry, whose reads and writes the option
 * type sends to GetOptionDelegate and SetOptionDelegate. The class is built on the first read of
 * Class and cached in a static field.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileCurveBaseRuleBinder
        {
        static ModelLightweightClass m_class;
        const string CLASS_ProfileCurveBaseRule = "ProfileCurveBaseRule";
        const string PROP_ProfileCurveRule_CurveGeometry = "CurveGeometry";


        public static ModelLightweightClass Class
            {
            get 
                {
                // Unlike the concrete binders, no Create factory is passed here.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.CreateAbstract<ProfileCurveBaseRule>
                                                (
                                                CLASS_ProfileCurveBaseRule,
                                                ECBaseGeometricRuleBinder.Class
                                                );
                    LightweightOptionType.ValueDelegate ValueDelegate = new LightweightOptionType.ValueDelegate (GetOptionDelegate);
                    LightweightOptionType.SetDelegate SetDelegate = new LightweightOptionType.SetDelegate (SetOptionDelegate);
                    
                    var lwOptionType = new LightweightOptionType (ValueDelegate, SetDelegate);
                    LightweightProperty property = new LightweightProperty (PROP_ProfileCurveRule_CurveGeometry, lwOptionType, PropertyIndex.CurveGeometry);
                    m_class.Add (property);
 
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Gives the handle of the rule's CurveGeometry entry; any index other than CurveGeometry
        /// gives null. A non-ProfileCurveBaseRule instance makes the as cast null, and the access
        /// then throws.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            if ((PropertyIndex)propertyData == PropertyIndex.CurveGeometry)
                optionEntryHandle = (instanceData as ProfileCurveBaseRule).CurveGeometry.OptionEntryHandle;
            else
                optionEntryHandle = null;
            }

        /// <summary>
        /// Wraps the handle in a new OptionEntry&lt;ProfileCurveGeometry&gt; and assigns it. Any
        /// other index is ignored.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            if ((PropertyIndex)propertyData == PropertyIndex.CurveGeometry)
                (instanceData as ProfileCurveBaseRule).CurveGeometry = new OptionEntry<ProfileCurveGeometry>(value);
            }

        /// <summary>
        /// CurveGeometry = 1 is stored as the property data and compared in both delegates.
        /// </summary>
        enum PropertyIndex
            {
            CurveGeometry = 1,
            }
        }
    }
