/*
 * Registers the concrete EC class LinEnt3dByVolumeRule on the class from ECBaseLinEnt3dRuleBinder,
 * with a factory that creates new rules, and binds one option property to the rule's
 * PondDesignMethod. The option's value type, DTMPondDesignMethodEnum, comes from the statically
 * imported DTMPondDesignCriteria. Class builds and caches the lightweight class on first access.
 * The option delegates then read and write the pond design method by switching on the registered
 * index.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using static Bentley.TerrainModelNET.DTMPondDesignCriteria;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// The Pond by Volume rule.
    /// EC Definition:
    /// <![CDATA[
    /// <Class typeName="LinEnt3dByVolumeRule" isAbstract="false" description="The LinEnt3dByVolumeRule defines a LinEnt3d by specifying the start and end elevations and a volume. The GUID for objects of this class type is F03E3CA3-70F8-4463-8C9C-61BAF099753C.
    /// 	">
    ///	<BaseClass>BaseLinEnt3dRule</BaseClass>
    ///	<ECProperty propertyName="PondDesignMethod" typeName="PondDesignMethodOptionType" isReadOnly="false" priority="0" displayLabel="Pond Design Method" description="The pond design method. Setting the method causes the EnumerationTableAttribute of this ECProperty to change."/>
    ///</Class>
    /// ]]>
    /// </summary>
    public class ECLinEnt3dByVolumeRuleBinder
        {
        /// <summary>
        /// Public, unlike the class name constants in the other binders, so code outside this
        /// binder can refer to the class name.
        /// </summary>
        public const string CLASS_LinEnt3dByVolumeRule = "LinEnt3dByVolumeRule";

        private enum PropertyIndex
            {
            /// <summary>
            /// The only registered index; the delegates cast propertyData back to this enum and
            /// treat every other value as no match.
            /// </summary>
            PondDesignMethod = 0,
            };

        private const string PROP_LinEnt3dByVolumeRule_DesignMethod = "DesignMethod";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Concrete class, so the lambda supplies new LinEnt3dByVolumeRule instances.
                    m_class = ModelLightweightClass.Create<LinEnt3dByVolumeRule>(CLASS_LinEnt3dByVolumeRule, ECBaseLinEnt3dRuleBinder.Class, () => LinEnt3dByVolumeRule.Create());

                    var vertDirEnumType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);

                    LightweightProperty prop;

                    prop = new LightweightProperty(PROP_LinEnt3dByVolumeRule_DesignMethod, vertDirEnumType, (int)PropertyIndex.PondDesignMethod);
                    m_class.Add(prop);
                    }

                return m_class;
                }
            }

        #region Property GetSet Delegates

        /// <summary>
        /// Returns the handle of the rule's PondDesignMethod entry; any other index gives a null
        /// handle. instanceData must be a LinEnt3dByVolumeRule, or the member read throws.
        /// </summary>
        public static void GetOptionDelegate
        (
        out OptionEntryHandle optionEntryHandle,
        object          instanceData,
        object          propertyData,
        int             arrayIndex,
        IECPropertyValue propValue
        )
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.PondDesignMethod:
                    OptionEntry<DTMPondDesignMethodEnum> por = (instanceData as LinEnt3dByVolumeRule).PondDesignMethod;
                    optionEntryHandle = por.OptionEntryHandle;
                    break;

                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// Wraps the handle in a new OptionEntry&lt;DTMPondDesignMethodEnum&gt; and replaces the
        /// rule's entry; other indices leave the rule as it is.
        /// </summary>
        public static void SetOptionDelegate
        (
        object          instanceData,
        object          propertyData,
        int             arrayIndex,
        IECPropertyValue propValue,
        OptionEntryHandle value
        )
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.PondDesignMethod:
                    OptionEntry<DTMPondDesignMethodEnum> por = new OptionEntry<DTMPondDesignMethodEnum>(value);
                    (instanceData as LinEnt3dByVolumeRule).PondDesignMethod = por;
                    break;
                }
            }
        #endregion
        }
    }
